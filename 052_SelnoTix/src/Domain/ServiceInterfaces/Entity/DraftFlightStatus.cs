/*
 * Fixed-value draft flight states; STATUS_WAITING is an alias holding Waiting's value 2.
 */
namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    public enum DraftFlightStatus
    {
        Ready = 0,
        InProgress = 1,
        Waiting = 2,
        NotReady = 3,
        PermitMissing = 4,
        Local = 5,
        STATUS_WAITING = Waiting
    }
}
