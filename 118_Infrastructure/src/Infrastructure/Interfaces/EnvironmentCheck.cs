namespace Infrastructure.Interfaces
{
    public enum HandleEnviromenteCheckResult
    {
        /// <summary>
        /// Attempt to repair
        /// </summary>
        Repair = -1,
        /// <summary>
        /// Exit PPS
        /// </summary>
        Error = 0,
        /// <summary>
        /// Ignore and continue
        /// </summary>
        Success = 1,
        // the shell's names
        WantRepair = Repair,
        Failed = Error,
        Succeeded = Success
    }
    /// <summary>
    /// A check that can be run and, if it fails, attempted to be repaired.
    /// </summary>
    public interface IEnviromenteCheck
    {
        EnvoirementCheckResult CheckEnvironment();
        EnvoirementCheckResult RepairEnvironment();
    }
}
