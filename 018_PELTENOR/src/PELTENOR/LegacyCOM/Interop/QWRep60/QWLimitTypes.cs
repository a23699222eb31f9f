namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    /// <summary>
    /// Determines the behavior of control limits in a chart.
    /// </summary>
    public enum QWLimitTypes
    {
        /// <summary>
        /// Keep these values fixed, since they map to stored codes.
        /// </summary>
        Blank = 0,
        Calculated = 1,
        Fixed = 2,
    }
}
