// Stands in for the web map services the DataClient's clients call (Bing Maps REST, Google Geocoding,
// Directions, Routes and Static Maps, HERE Geocoding & Search, Routing and Map Image, and the
// geodata service): starts the local server.
// Usage: mono WebServices.exe [port] [accepted key ...]   (no keys: any non-empty key is accepted)
using System;
using System.Linq;
using System.Threading;

namespace WebServices
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8787;
            var server = new StandInServer(port, args.Skip(1));
            server.Start();
            Console.WriteLine("Web services stand-in listening on " + server.BaseAddress);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
