using System;

namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// Explicit values keep each state's number fixed if members are reordered.
    /// </summary>
    public enum CompanyRoutesEditorLockStates
    {
        Idle = 0,
        Locked = 1,
        Updated = 2,
        None = 3,
        Read = 4,
        Write = 5,
        LastModified = 6
    }

    public enum CompanyRoutesEditorProgramAccessTypes
    {
        MenuOrHistory = 0,
        CompanyRoutesEditorInWindow = 1,
        PPS8 = 2,
        Administration = 3,
        RouteEditor = 4,
        // the planning program under the names the route data controllers give it
        PlanningClient = PPS8,
        SpaceAppsClient = PPS8
    }

    public class CompanyRoutesEditorLock : IEquatable<CompanyRoutesEditorLock>
    {
        public string UserName { get; set; }
        public Guid CompanyRoutesEditorManagerId { get; set; }
        public CompanyRoutesEditorProgramAccessTypes ProgramAccessType { get; set; }
        public CompanyRoutesEditorLockStates LockState { get; set; }

        public bool Equals(CompanyRoutesEditorLock other)
        {
            // All four fields must match, lock state included. UserName is compared
            // case-sensitively, and a null other returns false.
            if (other != null && string.Equals(this.UserName, other.UserName) &&
                this.CompanyRoutesEditorManagerId == other.CompanyRoutesEditorManagerId &&
                this.ProgramAccessType == other.ProgramAccessType &&
                this.LockState == other.LockState)
                return true;
            else
                return false;

        }
    }
}
