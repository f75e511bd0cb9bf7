// Stand-in back-end (see Program.cs): the web configurations API (JSON over HTTP). It answers
// GET .../api/updated-since?contractName=..&since=.. from data/webconfigurations.txt, which holds
// each contract's last change.
using System;
using System.Globalization;
using System.Net;
using System.Text;
using System.Threading.Tasks;

namespace ASWebServicesStandIn
{
    public class WebConfigurationsStandIn
    {
        private readonly DataFiles m_Data;
        private readonly HttpListener m_Listener = new HttpListener();

        public WebConfigurationsStandIn(DataFiles data, string prefix)
        {
            m_Data = data;
            m_Listener.Prefixes.Add(prefix);
        }

        public void Start()
        {
            m_Listener.Start();
            Task.Run(() =>
            {
                while (true)
                {
                    HttpListenerContext context = m_Listener.GetContext();
                    Task.Run(() => Answer(context));
                }
            });
        }

        private void Answer(HttpListenerContext context)
        {
            HttpListenerResponse response = context.Response;
            string body;
            string contract = context.Request.QueryString["contractName"];
            string lastChange = contract == null ? null : m_Data.Value("webconfigurations", contract);

            if (!context.Request.Url.AbsolutePath.EndsWith("/api/updated-since"))
            {
                response.StatusCode = 404;
                body = "{\"error\":\"unknown path\"}";
            }
            else if (lastChange == null || !DateTime.TryParse(context.Request.QueryString["since"], CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, out DateTime since))
            {
                response.StatusCode = 400;
                body = "{\"error\":\"unknown contract or no since date\"}";
            }
            else
            {
                bool hasChanges = DateTime.Parse(lastChange, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal) > since;
                body = "{\"hasChanges\":" + (hasChanges ? "true" : "false") + "}";
            }

            byte[] bytes = Encoding.UTF8.GetBytes(body);
            response.ContentType = "application/json";
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.Close();
        }
    }
}
