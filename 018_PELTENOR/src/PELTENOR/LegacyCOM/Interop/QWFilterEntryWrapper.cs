/*
 * Holds one filter entry as settable properties with no validation or behaviour: a logical
 * operator, a field number, condition and value strings, and flags for a group's start and end.
 */
namespace PELTENOR.LegacyCOM.Interop
{
    public class QWFilterEntryWrapper
    {
        public QWFilterEntryWrapper() { }

        public QWFilterLogicalOperators AndOr
        {
            get; set;
        }
        public int FieldNo
        {
            get;set;
        }
        public string Condition
        {
            get;set;
        }
        public string Value
        {
            get;set;
        }
        public bool GroupStart
        {
            get;set;
        }
        public bool GroupEnd
        {
            get;set;
        }
    }
}
