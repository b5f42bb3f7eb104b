// Starts the factory-production service stand-in on 127.0.0.1 (port from the command line,
// default 5012) and serves until the process is stopped.
using System;
using System.Threading;

namespace FactoryProduction
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            FactoryProductionServer server = new FactoryProductionServer(args.Length > 0 ? int.Parse(args[0]) : 5012);
            Console.WriteLine("Factory-production stand-in: set FP_BASE_URL=" + server.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
