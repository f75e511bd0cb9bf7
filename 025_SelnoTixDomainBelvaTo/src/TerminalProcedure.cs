/*
 * Terminal procedure entry: a type string and its text lines as a string array.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct TerminalProcedure
    {
        public string ProcedureType;
        public string[] Text;
    }
}
