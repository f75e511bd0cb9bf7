/*
 * Adds a number of passengers of one type and reports the outcome as a bool.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEPaxAutoLoadStrategy
    {
        bool AddPax(int numberOfPax, PaxTypes type);
    }
}
