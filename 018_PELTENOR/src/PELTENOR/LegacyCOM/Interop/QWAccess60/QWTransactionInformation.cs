/*
 * Holds user and view details that SaveChanges maps into each transaction file entry's extra
 * string.
 */
namespace PELTENOR.LegacyCOM.Interop.QWAccess60
{
    public class QWTransactionInformation
    {
        public string UserName { get; set; }
        public string AdminOverrideUserName { get; set; }

        public string ViewName { get; set; }
        public int ViewNo { get; set; }
    }
}
