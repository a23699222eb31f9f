/*
 * Enumerates the filter logical operators None, And and Or as 0, 1 and 2.
 */
namespace PELTENOR.LegacyCOM.Interop
{
    public enum QWFilterLogicalOperators
    {
        None = 0,
        And = 1,
        Or = 2,
    }
}
