/*
 * Joins resolver token errors into one block of text, one "Token-Message" line per error; a null
 * or empty list gives an empty string.
 */
namespace SelnoTix.Business.Logic.Aviation.Route.ATCRouteResolver
{
  using System;
  using System.Collections.Generic;  
  using System.Linq;
  using SelnoTix.Utility.AtcRouteResolver.Contract;

  public static class AtcResolverExtensionMethods
  {
    public static string ToErrorString(this IReadOnlyList<AtcTokenError> errors)
    {
      if (errors == null || !errors.Any())
      {
        return string.Empty;
      }

      return string.Join(Environment.NewLine, errors.Select(e => e.Token + "-" + e.Message));
    }
  }
}
