/*
 * Turns a filter name picked in the route list into a Telerik filter descriptor for the route
 * grid. CreateRouteFilterDescriptorKeys supplies the three names that are offered.
 * GetFilterDescriptor maps the chosen name and the selected nav cycle name to a descriptor, built
 * fresh on each call. The valid filter keeps routes marked valid and last validated with the
 * selected nav cycle. The invalid filter keeps every other route that has a validity value. Any
 * other name gives a filter that keeps each route with a non-empty departure airport.
 */
using System.Collections.Generic;
using Telerik.Windows.Data;

namespace SelnoTix.RouteEditor.View
{
    public class RouteFilterDescriptorFactory
    {
        private const string IsValidFilterDescriptorName = "Valid routes";
        private const string IsInvalidFilterDescriptorName = "Routes to validate";
        private const string AllRoutesFilterDescriptorName = "All routes";

        /// <summary>
        /// Property paths read from each row. IsValid.Value is compared as a bool, so the string
        /// values below are read as bool values through MemberType.
        /// </summary>
        private const string IsValidFilterDescriptorMember = "IsValid.Value";
        private const string AllRoutesFilterDescriptorMember = "DepartureAirport";
        private const string NavCycleFilterDescriptorMember = "LastValidatedWithNavCycle";

        /// <summary>
        /// These strings are turned into bool values through MemberType typeof(bool) on the
        /// descriptors that use them.
        /// </summary>
        private const string IsValidFilterDescriptorValue = "True";
        private const string IsInvalidFilterDescriptorValue = "False";

        /// <summary>
        /// A route passes if it is marked invalid or if it was last validated with a different nav
        /// cycle. For example, with cycle "B", a valid route last validated with "A" passes, and so
        /// does an invalid route last validated with "B".
        /// </summary>
        private IFilterDescriptor GetInValidForCurrentNavCycleDescriptor(string selectedNavCycleName)
        {


            var routeValidityFilterDescriptor = new FilterDescriptor()
                                                {
                                                    Member = IsValidFilterDescriptorMember,
                                                    Operator = FilterOperator.IsEqualTo,
                                                    Value = IsInvalidFilterDescriptorValue,
                                                    MemberType = typeof(bool)
                                                };

            var navCycleFilterDescriptor = new FilterDescriptor()
                                           {
                                               Member = NavCycleFilterDescriptorMember, 
                                               Operator = FilterOperator.IsNotEqualTo,
                                               Value = selectedNavCycleName,
                                               IsCaseSensitive = false,
                                               MemberType = typeof(string)
                                           };

            var compositeFilterDescriptor = new CompositeFilterDescriptor();
            compositeFilterDescriptor.FilterDescriptors.Add(routeValidityFilterDescriptor);
            compositeFilterDescriptor.FilterDescriptors.Add(navCycleFilterDescriptor);
            // Or makes either failed condition enough for a route to need validating.
            compositeFilterDescriptor.LogicalOperator = FilterCompositionLogicalOperator.Or;

            return compositeFilterDescriptor;
        }

        /// <summary>
        /// The And filter is the logical opposite of the Or filter above for any route whose
        /// IsValid has a value. Each such route therefore passes exactly one of the two filters for
        /// the same cycle name.
        /// </summary>
        private IFilterDescriptor GetValidForCurrentNavCycleDescriptor(string selectedNavCycleName)
        {
            var routeValidityFilterDescriptor = new FilterDescriptor()
            {
                Member = IsValidFilterDescriptorMember,
                Operator = FilterOperator.IsEqualTo,
                Value = IsValidFilterDescriptorValue,
                MemberType = typeof(bool)
            };

            var navCycleFilterDescriptor = new FilterDescriptor()
            {
                Member = NavCycleFilterDescriptorMember,
                Operator = FilterOperator.IsEqualTo,
                Value = selectedNavCycleName,
                IsCaseSensitive = false,
                MemberType = typeof(string)
            };

            var compositeFilterDescriptor = new CompositeFilterDescriptor();
            compositeFilterDescriptor.FilterDescriptors.Add(routeValidityFilterDescriptor);
            compositeFilterDescriptor.FilterDescriptors.Add(navCycleFilterDescriptor);
            compositeFilterDescriptor.LogicalOperator = FilterCompositionLogicalOperator.And;

            return compositeFilterDescriptor;
        }

        /// <summary>
        /// Keeps every row whose DepartureAirport is not empty. It acts as the "show everything"
        /// filter and ignores the nav cycle.
        /// </summary>
        private IFilterDescriptor GetAllRoutesDescriptor()
        {
            var filterDescriptor = new FilterDescriptor()
            {
                Member = AllRoutesFilterDescriptorMember,
                Operator = FilterOperator.IsNotEmpty
            };

            return filterDescriptor;
        }

        /// <summary>
        /// The returned names are the same constants that GetFilterDescriptor switches on. Passing
        /// one back unchanged selects its descriptor.
        /// </summary>
        public List<string> CreateRouteFilterDescriptorKeys()
        {
            return new List<string>
                   {
                       IsValidFilterDescriptorName,
                       IsInvalidFilterDescriptorName,
                       AllRoutesFilterDescriptorName
                   };
        }

        public IFilterDescriptor GetFilterDescriptor(string selectedRouteFilterKey, string selectedNavCycleName)
        {
            // Matching is exact and case-sensitive. Any other string, including null, falls to
            // default and yields the all-routes filter.
            switch(selectedRouteFilterKey)
            {
                case IsValidFilterDescriptorName:
                    return GetValidForCurrentNavCycleDescriptor(selectedNavCycleName);
                case IsInvalidFilterDescriptorName:
                    return GetInValidForCurrentNavCycleDescriptor(selectedNavCycleName);
                default:
                    return GetAllRoutesDescriptor();
            }
        }
    }
}
