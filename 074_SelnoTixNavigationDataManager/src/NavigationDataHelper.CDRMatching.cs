using System;
using SelnoTix.NavigationDatabase.Entity;

namespace SelnoTix.NavigationDataManager
{
    /// <summary>
    /// The CDR matching steps that SetCDRStatus calls. A CDR route string lists its points between
    /// slashes ("/ABC/DEF/"), as the other CDR checks read it.
    /// </summary>
    public partial class NavigationDataHelper
    {
        private bool DoesAirwayIdentifierMatchesCDRIdentifier(string cdrIdentifier, string airwayIdentifier)
        {
            return !string.IsNullOrEmpty(airwayIdentifier) && string.Equals(cdrIdentifier?.Trim(), airwayIdentifier.Trim(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>True when the route string holds a point at the given (zero-based) index.</summary>
        private bool DoesRouteStringContainPoint(string route, int pointIndex)
        {
            return !string.IsNullOrEmpty(route) && route.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Length > pointIndex;
        }

        /// <summary>True when the CDR entry starts at the given point id, or carries no point ids (older data sets).</summary>
        private bool DoesPointMatchesCDRFromPoint(ECDRData cdrItem, int pointId)
        {
            return cdrItem.FromId == 0 || cdrItem.FromId == pointId;
        }
    }
}
