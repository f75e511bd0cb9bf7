// Stand-in back-end (see Program.cs): the vendor's live-update server that 122's migration tool asks with
// /liveupdate (its setting LiveUpdateMainServer points here). GET .../api/values/<item>/<version> answers a JSON
// object of file name -> SHA1 (upper-case hex) with one <name>.zip per folder in data/liveupdate/<version, '_'
// as '.'>/<item>/, and GET .../LiveUpdateFiles/<version>/<item>/<name>.zip answers that folder zipped (its
// entries dated 2000-01-01, so the bytes and their SHA1 stay the same).
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;

namespace ASWebServicesStandIn
{
    public class LiveUpdateStandIn : HttpStandIn
    {
        private readonly DataFiles m_Data;

        public LiveUpdateStandIn(DataFiles data, string prefix)
            : base(prefix)
        {
            m_Data = data;
        }

        protected override void Answer(HttpListenerContext context)
        {
            string[] path = context.Request.Url.AbsolutePath.Split('/').SkipWhile(p => p != "api" && p != "LiveUpdateFiles").ToArray();
            string root = Path.Combine(m_Data.Folder, "liveupdate");
            byte[] body = null;
            if (path.Length == 4 && path[0] == "api" && path[1] == "values" && Directory.Exists(Path.Combine(root, path[3].Replace('_', '.'), path[2])))
            {
                var files = Directory.GetDirectories(Path.Combine(root, path[3].Replace('_', '.'), path[2]))
                    .ToDictionary(d => Path.GetFileName(d) + ".zip", d => BitConverter.ToString(SHA1.Create().ComputeHash(Zip(d))).Replace("-", ""));
                body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(files));
            }
            else if (path.Length == 4 && path[0] == "LiveUpdateFiles" && Directory.Exists(Path.Combine(root, path[1], path[2], Path.GetFileNameWithoutExtension(path[3]))))
            {
                body = Zip(Path.Combine(root, path[1], path[2], Path.GetFileNameWithoutExtension(path[3])));
            }
            context.Response.StatusCode = body == null ? 404 : 200;
            body = body ?? new byte[0];
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }

        private static byte[] Zip(string folder)
        {
            using (var buffer = new MemoryStream())
            {
                using (var zip = new ZipArchive(buffer, ZipArchiveMode.Create, true))
                {
                    foreach (string file in Directory.GetFiles(folder, "*", SearchOption.AllDirectories).OrderBy(f => f, StringComparer.Ordinal))
                    {
                        ZipArchiveEntry entry = zip.CreateEntry(file.Substring(folder.Length + 1).Replace('\\', '/'));
                        entry.LastWriteTime = new DateTimeOffset(2000, 1, 1, 0, 0, 0, TimeSpan.Zero);
                        using (Stream stream = entry.Open())
                        {
                            byte[] bytes = File.ReadAllBytes(file);
                            stream.Write(bytes, 0, bytes.Length);
                        }
                    }
                }
                return buffer.ToArray();
            }
        }
    }
}
