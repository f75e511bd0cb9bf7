/*
 * Returns a new MStandardRouteSQLAdapter for an MDirectoryAddress without reading it. Any other
 * address, null included, throws ASRouteException.
 */
#region

using System;

#endregion

namespace SelnoTix.Domain.ASRoute
{
  public class MStandardRouteAdapterFactory
  {
    public static IMRouteFoundationAdapter GetAdapter(ASInterfaces.EntityInterfaces.IAddress adress)
    {
      if (adress is Domain.ASLocation.MDirectoryAddress)
      {
        return new MStandardRouteSQLAdapter();
      }
      throw new ASRouteException(new NotImplementedException());
    }
  }
}
