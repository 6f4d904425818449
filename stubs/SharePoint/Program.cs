// Stand-in for a SharePoint (WSS 3.0) server: starts the SOAP web services on 127.0.0.1 over a seed file.
using System;
using System.Threading;

namespace SharePointStub
{
    public static class Program
    {
        /// <summary>
        /// SharePointStub.exe PORT SEEDFILE: serves the seed's sites on http://127.0.0.1:PORT/
        /// until stopped.
        /// </summary>
        public static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: SharePointStub.exe PORT SEEDFILE");
                return 2;
            }
            var server = new SharePointServer(args[1]);
            server.Start(int.Parse(args[0]));
            Console.WriteLine("SharePoint stand-in listening on " + server.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
