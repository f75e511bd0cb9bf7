// Stand-in back-end (see Program.cs): APG's performance service PerfSVC (SOAP 1.1 over plain HTTP, an
// .asmx service), of which the suite calls the integrator's sign-in LoginInt. As the sign-in service,
// it signs in any named customer with a new token; a blank customer name is refused with the fault
// text that the client (050's APGSafeProxy) looks for.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace ASWebServicesStandIn
{
    public class APGPerformanceStandIn : HttpStandIn
    {
        private static readonly XNamespace s_Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace s_APG = "http://atlas.apg.aero/MobilePerform/";

        public APGPerformanceStandIn(string prefix)
            : base(prefix)
        {
        }

        protected override void Answer(HttpListenerContext context)
        {
            XElement body;
            using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                body = XDocument.Parse(reader.ReadToEnd()).Root.Element(s_Soap + "Body").Elements().First();
            string answer;
            if (body.Name != s_APG + "LoginInt")
            {
                answer = Fault("Operation " + body.Name.LocalName + " is not served.");
            }
            else if (string.IsNullOrWhiteSpace((string)body.Element(s_APG + "CustomerUser_Name")))
            {
                answer = Fault("Invalid CustomerUser_Name");
            }
            else
            {
                var profile = new XElement(s_APG + "LoginIntResult",
                    new XElement(s_APG + "User_Token", Guid.NewGuid().ToString("N")),
                    new XElement(s_APG + "User_Name", (string)body.Element(s_APG + "IntegratorUser_Name")),
                    new XElement(s_APG + "CustomerName", (string)body.Element(s_APG + "CustomerUser_Name")));
                answer = Envelope(new XElement(s_APG + "LoginIntResponse", profile));
            }
            context.Response.StatusCode = answer.Contains("Fault>") ? 500 : 200;
            context.Response.ContentType = "text/xml; charset=utf-8";
            byte[] bytes = Encoding.UTF8.GetBytes(answer);
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private static string Fault(string text)
        {
            return Envelope(new XElement(s_Soap + "Fault", new XElement("faultcode", "soap:Client"), new XElement("faultstring", text)));
        }

        private static string Envelope(XElement content)
        {
            return new XDocument(new XElement(s_Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", s_Soap), new XElement(s_Soap + "Body", content))).ToString();
        }
    }
}
