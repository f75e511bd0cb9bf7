using SelnoTix.ASGeography.Entity;
using SelnoTix.ASGeography.Mediator;

namespace SelnoTix.ASGeography.Adapter
{
    public partial class AGISSetDbAdapter : IAGISSetAdapter
    {
    }
}
