/*
 * Enumerates calculation kinds; None is -1, so Expression implicitly takes 2.
 */
namespace PELTENOR.LegacyCOM.Interop.QWRep60
{
    public enum QWCalculationTypes
    {
        None = -1,
        Pop = 0,
        XBar = 1,
        Expression
    }
}
