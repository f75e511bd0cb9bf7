// Stand-in back-end (see Program.cs): the base of the stand-ins that answer plain HTTP on a listener prefix of their
// own, each request on a task of its own.
using System.Net;
using System.Threading.Tasks;

namespace ASWebServicesStandIn
{
    public abstract class HttpStandIn
    {
        private readonly HttpListener m_Listener = new HttpListener();

        protected HttpStandIn(string prefix)
        {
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

        protected abstract void Answer(HttpListenerContext context);
    }
}
