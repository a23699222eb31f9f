namespace System.Collections.Generic
{
    /// <summary>
    /// CollectionExtensions.GetValueOrDefault of .NET Core 2.0+, which net48 lacks (SendAlarmsNotificationTask calls it).
    /// </summary>
    internal static class CollectionExtensions
    {
        public static TValue GetValueOrDefault<TKey, TValue>(this IReadOnlyDictionary<TKey, TValue> dictionary, TKey key) =>
            dictionary.TryGetValue(key, out var value) ? value : default;
    }
}
