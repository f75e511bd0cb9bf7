/*
 * Picks a company route adapter for an address. Only MDirectoryAddress is handled, building
 * MCompanyRouteAdapter from its Path and the user. Any other address type, null included, throws
 * ASRouteException wrapping NotImplementedException.
 */
#region

using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

#endregion

namespace SelnoTix.Domain.ASRoute
{
  public class MCompanyRouteAdapterFactory
  {
    public static IMRouteFoundationAdapter GetAdapter(IAddress adress, IUser user)
    {
      if (adress is Domain.ASLocation.MDirectoryAddress)
      {
        return new MCompanyRouteAdapter(((Domain.ASLocation.MDirectoryAddress)adress).Path, user);
      }
      throw new ASRouteException(new NotImplementedException());
    }
  }
}
