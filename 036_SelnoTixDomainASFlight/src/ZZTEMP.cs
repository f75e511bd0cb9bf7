namespace SelnoTix.Domain.ASRoute { public class MRouteManager { public System.Collections.Generic.List<EFlightRoute> GetCompanyRoutes(params object[] a) => null; } }
namespace SelnoTix.Domain.ASFlight.Mediator { public class MMainLogStringParser { public MMainLogStringParser(string s){} } }
namespace SelnoTix.Domain.ASFlight { public class MMainLogStringParser { public MMainLogStringParser(string s){} } }
