/*
 * Route-domain exception built on ASException: each constructor with arguments fixes severity at
 * ERROR and passes null as the last base argument, while the parameterless one uses the base
 * defaults.
 */
#region

using System;
using SelnoTix.Utility.ASErrorHandling;
using NavLookup;

#endregion

namespace SelnoTix.Domain.ASRoute
{
  public class ASRouteException : ASException
  {
    public ASRouteException(string msg)
      : base(SeverityLevel.ERROR, msg, null, null) { }

    public ASRouteException(Exception innerException)
      : base(SeverityLevel.ERROR, null, innerException, null) { }

    public ASRouteException(Exception innerException, string msg)
      : base(SeverityLevel.ERROR, msg, innerException, null) { }

    public ASRouteException()
      : base()
    {}
  }
}
