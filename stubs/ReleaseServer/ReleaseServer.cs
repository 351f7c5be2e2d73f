// Stand-in for GitHub's release API as the update check (Utils.GetLatestVersionInfoAsync) asks it:
// GET /repos/{owner}/{repo}/releases/latest answers the latest release (tag_name, name, published_at,
// html_url) for the version given at start; every other path answers 404. Listens on 127.0.0.1 only.
using System.Globalization;
using System.Net;
using System.Text;
using System.Text.Json;

namespace ReleaseServer
{
    /// <summary>A small HTTP server on 127.0.0.1 that serves one latest release.</summary>
    public sealed class LatestReleaseServer : IDisposable
    {
        private readonly HttpListener _listener = new();
        private readonly string _version;
        private readonly DateTime _publishedUtc;
        private readonly Task _loop;

        public LatestReleaseServer(string version, DateTime publishedUtc, int port)
        {
            _version = version;
            _publishedUtc = publishedUtc;
            BaseAddress = $"http://127.0.0.1:{port}/";
            _listener.Prefixes.Add(BaseAddress);
            _listener.Start();
            _loop = Task.Run(ServeAsync);
        }

        /// <summary>The address to put into ADRESSEN_RELEASE_BASE.</summary>
        public string BaseAddress { get; }

        private async Task ServeAsync()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = await _listener.GetContextAsync().ConfigureAwait(false);
                }
                catch (Exception ex) when (ex is HttpListenerException or ObjectDisposedException or InvalidOperationException)
                {
                    return; // stopped
                }
                Answer(context);
            }
        }

        private void Answer(HttpListenerContext context)
        {
            string[] parts = context.Request.Url!.AbsolutePath.Trim('/').Split('/');
            // Any owner and repository name match, unlike GitHub, which answers 404 for an unknown
            // repository; every other method or path gets 404.
            bool isLatest = context.Request.HttpMethod == "GET" && parts.Length == 5 && parts[0] == "repos"
                            && parts[3] == "releases" && parts[4] == "latest";
            string body;
            if (isLatest)
            {
                // GitHub's release object has many more fields, such as id, assets, body and
                // author; only these six are sent, and html_url points at this server rather than
                // at GitHub.
                body = JsonSerializer.Serialize(new Dictionary<string, object>
                {
                    ["tag_name"] = "v" + _version,
                    ["name"] = "Version " + _version,
                    ["published_at"] = _publishedUtc.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture),
                    ["html_url"] = $"{BaseAddress}{parts[1]}/{parts[2]}/releases/tag/v{_version}",
                    ["draft"] = false,
                    ["prerelease"] = false,
                });
                context.Response.StatusCode = 200;
            }
            else
            {
                body = "{\"message\":\"Not Found\"}";
                context.Response.StatusCode = 404;
            }
            byte[] bytes = Encoding.UTF8.GetBytes(body);
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        public void Dispose()
        {
            _listener.Close();
            try { _loop.Wait(TimeSpan.FromSeconds(5)); } catch (AggregateException) { }
        }
    }

    public static class Program
    {
        /// <summary>ReleaseServer &lt;version&gt; [port, default 8790] [date yyyy-MM-dd, default today]</summary>
        public static int Main(string[] args)
        {
            if (args.Length < 1 || !Version.TryParse(args[0].TrimStart('v'), out _))
            {
                Console.Error.WriteLine("usage: ReleaseServer <version> [port=8790] [date yyyy-MM-dd]");
                return 2;
            }
            int port = args.Length > 1 ? int.Parse(args[1], CultureInfo.InvariantCulture) : 8790;
            DateTime date = args.Length > 2
                ? DateTime.SpecifyKind(DateTime.ParseExact(args[2], "yyyy-MM-dd", CultureInfo.InvariantCulture).AddHours(12), DateTimeKind.Utc)
                : DateTime.UtcNow;
            using var server = new LatestReleaseServer(args[0].TrimStart('v'), date, port);
            using var stop = new ManualResetEventSlim();
            Console.CancelKeyPress += (_, e) => { e.Cancel = true; stop.Set(); };
            Console.WriteLine($"Latest release v{args[0].TrimStart('v')} at {server.BaseAddress} (Ctrl+C stops)");
            stop.Wait();
            return 0;
        }
    }
}
