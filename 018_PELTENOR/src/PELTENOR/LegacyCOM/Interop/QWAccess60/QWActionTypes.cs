/*
 * Numbers record action kinds, from Add at 0 through Recalculate at 5.
 */
namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    public enum QWActionTypes
    {
        Add = 0,
        Insert = 1,
        Copy = 2,
        Update = 3,
        Delete = 4,
        Recalculate = 5,
    }
}
