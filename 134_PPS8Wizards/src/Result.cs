namespace PPS8Wizards {
    /// <summary>
    /// ASWizard Module conclusion type description
    /// </summary>
    public class Result {
        /// <summary>
        /// The status of success.
        /// </summary>
        public bool Status { get; set; }

        /// <summary>
        /// The corresponding message here.
        /// </summary>
        public string Message { get; set; }
    }
}
