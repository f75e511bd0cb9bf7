// Stand-in back-end (see Program.cs): the web configurations API (JSON over HTTP). It answers
// GET .../api/updated-since?contractName=..&since=.. from data/webconfigurations.txt, which holds
// each contract's last change. For the settings providers, which send a Bearer token of the token
// service, it answers POST .../api/updated-since (a JSON array of contract names and dates) from
// the same file, and GET .../api/pps/printer/configuration and
// .../api/pps/scheduledflightplanning/configuration from the rows of the token user's account in
// data/printer.txt and data/scheduledflightplanning.txt. The settings migration's imports and
// enveloped reads are answered below.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;

namespace ASWebServicesStandIn
{
    public class WebConfigurationsStandIn : HttpStandIn
    {
        private static readonly Dictionary<string, Tuple<string, Type>> s_Configurations = new Dictionary<string, Tuple<string, Type>>
        {
            { "/api/pps/printer/configuration", Tuple.Create("printer", typeof(PrinterSettingsContract)) },
            { "/api/pps/scheduledflightplanning/configuration", Tuple.Create("scheduledflightplanning", typeof(ScheduledFlightPlanningSettingsContract)) }
        };

        private readonly DataFiles m_Data;
        private readonly TokenStandIn m_Tokens;

        public WebConfigurationsStandIn(DataFiles data, TokenStandIn tokens, string prefix)
            : base(prefix)
        {
            m_Data = data;
            m_Tokens = tokens;
        }

        protected override void Answer(HttpListenerContext context)
        {
            HttpListenerResponse response = context.Response;
            string body;
            string contract = context.Request.QueryString["contractName"];
            string lastChange = contract == null ? null : m_Data.Value("webconfigurations", contract);
            string path = context.Request.Url.AbsolutePath;

            if (context.Request.HttpMethod == "POST" || path.Contains("/api/pps/"))
            {
                body = AnswerSignedIn(context.Request, response, path);
            }
            else if (!path.EndsWith("/api/updated-since"))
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

        /// <summary>
        /// The token names the user; the user's row in users.txt gives the account (PPS name) whose
        /// settings rows are served. A configuration without rows is answered with no content.
        /// </summary>
        private string AnswerSignedIn(HttpListenerRequest request, HttpListenerResponse response, string path)
        {
            string authorization = request.Headers["Authorization"] ?? string.Empty;
            string userName = authorization.StartsWith("Bearer ") ? m_Tokens.UserOf(authorization.Substring(7)) : null;
            string[] user = m_Data.Rows("users").FirstOrDefault(r => string.Equals(r[0], userName, StringComparison.OrdinalIgnoreCase));
            var configuration = s_Configurations.FirstOrDefault(c => path.EndsWith(c.Key)).Value;

            if (userName == null)
            {
                response.StatusCode = 401;
                return "{\"error\":\"no token of the token service\"}";
            }
            if (user == null)
            {
                response.StatusCode = 403;
                return "{\"error\":\"unknown user\"}";
            }
            if (request.HttpMethod == "POST" && path.EndsWith("/api/updated-since"))
            {
                UpdatedSinceContract[] asked;
                using (var reader = new StreamReader(request.InputStream, Encoding.UTF8))
                    asked = JsonConvert.DeserializeObject<UpdatedSinceContract[]>(reader.ReadToEnd());
                string[] lastChanges = asked.Select(a => m_Data.Value("webconfigurations", a.ContractName)).ToArray();
                if (lastChanges.Contains(null))
                {
                    response.StatusCode = 400;
                    return "{\"error\":\"unknown contract\"}";
                }
                bool changed = asked.Where((a, i) => DateTime.Parse(lastChanges[i], CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal) > a.Since.ToUniversalTime()).Any();
                m_Data.Record("updatedsince", userName, string.Join(",", asked.Select(a => a.ContractName)), changed);
                return JsonConvert.SerializeObject(changed);
            }
            // The settings migration (133): POST .../api/pps/<name>/import keeps the contract's values
            // as rows of the user's account in records/<name>import.txt; GET .../api/pps/<name>
            // answers the account's rows with those kept, in an envelope of customer specificity.
            string suffix = request.HttpMethod == "POST" ? "/import" : "";
            var migration = s_Configurations.FirstOrDefault(c => path.EndsWith(c.Key.Replace("/configuration", suffix))).Value;
            if (migration != null)
            {
                if (request.HttpMethod == "POST")
                    using (var reader = new StreamReader(request.InputStream, Encoding.UTF8))
                        foreach (JValue value in JToken.Parse(reader.ReadToEnd()).SelectTokens("..*").OfType<JValue>().Where(v => v.Type != JTokenType.Null))
                            m_Data.Record(migration.Item1 + "import", user[2], value.Path, value.ToString(CultureInfo.InvariantCulture));
                JObject kept = Settings(m_Data.Rows(migration.Item1).Concat(m_Data.Records(migration.Item1 + "import")).Where(r => r[0] == user[2]));
                if (!kept.HasValues)
                {
                    response.StatusCode = 204;
                    return string.Empty;
                }
                return new JObject { ["Id"] = Guid.NewGuid(), ["TimeStamp"] = DateTime.UtcNow, ["Specificity"] = JObject.FromObject(ConfigurationSpecificity.Customer),
                    ["Configuration"] = JObject.FromObject(kept.ToObject(migration.Item2)) }.ToString();
            }
            if (request.HttpMethod != "GET" || configuration == null)
            {
                response.StatusCode = 404;
                return "{\"error\":\"unknown path\"}";
            }

            var settings = Settings(m_Data.Rows(configuration.Item1).Where(r => r[0] == user[2]));
            if (!settings.HasValues)
            {
                response.StatusCode = 204;
                return string.Empty;
            }
            return JsonConvert.SerializeObject(settings.ToObject(configuration.Item2));
        }

        /// <summary>
        /// Rows: account;setting;value, where a dot in the setting names a member of a member.
        /// </summary>
        private static JObject Settings(IEnumerable<string[]> rows)
        {
            var settings = new JObject();
            foreach (string[] row in rows)
            {
                string[] names = row[1].Split('.');
                JObject parent = settings;
                foreach (string name in names.Take(names.Length - 1))
                    parent = (JObject)(parent[name] ?? (parent[name] = new JObject()));
                parent[names.Last()] = row[2];
            }
            return settings;
        }
    }
}
