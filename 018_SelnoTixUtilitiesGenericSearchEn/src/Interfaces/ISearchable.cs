/*
 * Gives each searchable record an integer Id, which orders step-by-step searches.
 */
namespace SelnoTix.Utilities.GenericSearchEngine.Interfaces
{
    public interface ISearchable
    {
        int Id { get;}
    }

}
