// Stand-in for Google's People API server and OAuth token endpoint: starts GooglePeopleServer on 127.0.0.1.
// Usage: mono GoogleServer.exe [--port N] [--data contacts.json] [--token-dir DIR] [--refuse-refresh]
namespace GoogleServer
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            int port = 8765;
            string dataFile = null, tokenDir = null;
            bool refuse = false;
            for (int i = 0; i < args.Length; i++)
            {
                switch (args[i])
                {
                    case "--port": port = int.Parse(args[++i]); break;
                    case "--data": dataFile = args[++i]; break;
                    case "--token-dir": tokenDir = args[++i]; break;
                    case "--refuse-refresh": refuse = true; break;
                    default:
                        Console.Error.WriteLine("Usage: GoogleServer.exe [--port N] [--data contacts.json] [--token-dir DIR] [--refuse-refresh]");
                        return 2;
                }
            }

            using var server = new GooglePeopleServer(port, dataFile) { RefuseRefresh = refuse };
            server.Start();
            if (tokenDir != null) server.WriteToken(tokenDir, expired: false);
            Console.WriteLine($"People-Server läuft auf {server.BaseAddress}");
            Console.WriteLine($"  export ADRESSEN_GOOGLE_BASE={server.BaseAddress}");
            Console.WriteLine($"  export ADRESSEN_GOOGLE_TOKEN={server.TokenEndpoint}");
            Console.WriteLine($"  export ADRESSEN_GOOGLE_AUTH={server.AuthorizationEndpoint}");
            Console.WriteLine("Beenden mit Enter oder Strg+C.");
            using var stop = new ManualResetEventSlim();
            Console.CancelKeyPress += (_, e) => { e.Cancel = true; stop.Set(); };
            Task.Run(() => { if (Console.ReadLine() != null) stop.Set(); });
            stop.Wait();
            return 0;
        }
    }
}
