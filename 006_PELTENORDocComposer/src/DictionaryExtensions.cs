using System.Collections.Generic;

namespace PELTENOR.DocComposer
{
    /// <summary>
    /// GetValueOrDefault for read-only dictionaries, which .NET Framework lacks.
    /// </summary>
    internal static class DictionaryExtensions
    {
        public static TValue GetValueOrDefault<TKey, TValue>(this IReadOnlyDictionary<TKey, TValue> dictionary, TKey key, TValue defaultValue = default)
        {
            return dictionary.TryGetValue(key, out var value) ? value : defaultValue;
        }
    }
}
