/*
 * Maps each item of a COM sequence into a new managed list, releasing each item's wrapper once it
 * has been mapped, even when the mapping throws.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace PELTENOR.LegacyCOM.Interop
{
    public static class ComInteropHelpers
    {
        public static List<TOut> MapComCollection<TCom, TOut>(IEnumerable<TCom> comCollection, Func<TCom, TOut> mapFunc)
        {
            var result = new List<TOut>();

            foreach (var item in comCollection)
            {
                try
                {
                    // The mapped value must not keep the item itself, because the item's wrapper
                    // is released right after.
                    result.Add(mapFunc(item));
                }
                finally
                {
                    ReleaseComObject(item);
                }
            }

            return result;
        }
        public static void ReleaseComObject(object obj)
        {
            // Null and non-COM objects are skipped, so any object may be passed.
            if (obj != null && Marshal.IsComObject(obj))
            {
                Marshal.ReleaseComObject(obj);
            }
        }
    }
}
