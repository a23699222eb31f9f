/*
 * Enumerates data field kinds with explicit values, from DateTime at 0 through Calculated at 7.
 */
namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    public enum QWDataFieldTypes
    {
        DateTime = 0,
        Text = 1,
        Popup = 2,
        Lookup = 3,
        Numeric = 4,
        Average = 5,
        Range = 6,
        Calculated = 7,
    }
}
