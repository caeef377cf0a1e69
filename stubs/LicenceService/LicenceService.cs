// Stand-in for the licence web service, which cannot be had here: it answers every request with "Refused".
using System;
using System.Net;
using System.Text;
using System.Threading;

namespace LicenceService
{
    public static class LicenceServiceStandIn
    {
        /// <summary>Listens on http://127.0.0.1:port/ until the result is disposed.</summary>
        public static IDisposable Start(int port)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(() => Serve(listener)) { IsBackground = true }.Start();
            return listener;
        }

        static void Serve(HttpListener listener)
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                byte[] body = Encoding.UTF8.GetBytes("Refused");
                context.Response.ContentType = "text/plain";
                context.Response.ContentLength64 = body.Length;
                context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }

        static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8765;
            using (Start(port))
            {
                Console.WriteLine("Licence service stand-in refusing on http://127.0.0.1:" + port + "/ (Ctrl+C ends)");
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
