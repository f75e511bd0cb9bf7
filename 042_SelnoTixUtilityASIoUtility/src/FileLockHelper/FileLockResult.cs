namespace SelnoTix.Utility.ASIoUtility.FileLockHelper
{
    public class FileLockResult
    {
        public EFileLockStatus FileLockStatus { get; set; }
        public string Message { get; internal set; }
    }

    /// <summary>
    /// NoLock is zero, so a new FileLockResult reports NoLock until its status is set. The other
    /// names are the ones callers test: a lock is always held by another user or program.
    /// </summary>
    public enum EFileLockStatus
    {
        NoLock = 0,
        Locked = 1,
        FileIsNotLocked = NoLock,
        FileIsLocked = Locked,
        LockedByOtherProcess = Locked
    }
}
