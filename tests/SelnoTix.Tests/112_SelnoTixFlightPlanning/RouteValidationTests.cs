using System.Collections.Generic;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>The NM validation result that the route validation window of 112 shows.</summary>
    public class RouteValidationTests
    {
        // A reply without an IFPS error list and with no input errors holds no error at all, so it is a success.
        [Fact]
        public void AResultWithoutAnyErrorIsValid()
        {
            var result = new NMValidationResult { ValidationErrors = null, InputErrors = new List<InputValidationError>() };
            Assert.True(result.IsValid);
            Assert.Equal("FPL validation succeeded", result.ValidationMessage);
        }
    }
}
