namespace SelnoTix.Utility.ASErrorHandling
{
    /// <summary>
    /// An error a service reports in its answer: its code and text.
    /// </summary>
    public class ASError
    {
        public int ErrorCode { get; set; }
        public string ErrorText { get; set; }
    }
}
