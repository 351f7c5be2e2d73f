using System.IO;
using System.Net.Sockets;
using System.Text;

namespace Adressen.cls
{
    /// <summary>
    /// Client of the FRITZ!Box call monitor: keeps a TCP connection to the box (port 1012), reads its
    /// lines on a background task and raises <see cref="CallEventReceived"/> for each call event.
    /// A dropped or refused connection is retried after a short delay until the monitor is disposed.
    /// Both events are raised on the background task.
    /// </summary>
    public sealed class FritzCallMonitor : IDisposable, IAsyncDisposable
    {
        private static readonly TimeSpan ReconnectDelay = TimeSpan.FromSeconds(2);

        private readonly string _host;
        private readonly int _port;
        private readonly CancellationTokenSource _cts = new();
        private Task? _reader;

        public event EventHandler<FritzCallEvent>? CallEventReceived;

        /// <summary>True when the connection to the box is made, false when it drops.</summary>
        public event EventHandler<bool>? ConnectionChanged;

        public FritzCallMonitor(string host, int port)
        {
            _host = host;
            _port = port;
        }

        /// <summary>Starts the background reader; a second call does nothing.</summary>
        public void Start()
        {
            _reader ??= Task.Run(() => RunAsync(_cts.Token));
        }

        private async Task RunAsync(CancellationToken token)
        {
            while (!token.IsCancellationRequested)
            {
                bool connected = false;
                try
                {
                    using var client = new TcpClient();
                    // Closing the client is the only way to end a pending read on net48.
                    using var closeOnCancel = token.Register(client.Close);
                    await client.ConnectAsync(_host, _port, token).ConfigureAwait(false);
                    connected = true;
                    ConnectionChanged?.Invoke(this, true);

                    using var reader = new StreamReader(client.GetStream(), Encoding.UTF8);
                    string? line;
                    while ((line = await reader.ReadLineAsync().ConfigureAwait(false)) != null && !token.IsCancellationRequested)
                    {
                        FritzCallEvent? evt = FritzCallEvent.Parse(line);
                        if (evt != null)
                            CallEventReceived?.Invoke(this, evt);
                    }
                }
                catch (Exception) when (!token.IsCancellationRequested)
                {
                    // Refused, unreachable or dropped: retried below.
                }
                catch (Exception)
                {
                    // Disposed while connecting or reading.
                }

                if (token.IsCancellationRequested)
                    break;
                if (connected)
                    ConnectionChanged?.Invoke(this, false);

                try
                {
                    await Task.Delay(ReconnectDelay, token).ConfigureAwait(false);
                }
                catch (OperationCanceledException)
                {
                    break;
                }
            }
        }

        public void Dispose()
        {
            if (_cts.IsCancellationRequested)
                return;
            _cts.Cancel();
            // The reader ends as soon as its connection is closed; the wait is bounded so a stuck
            // socket cannot hang the caller.
            _reader?.Wait(TimeSpan.FromSeconds(5));
        }

        public async ValueTask DisposeAsync()
        {
            if (_cts.IsCancellationRequested)
                return;
            _cts.Cancel();
            if (_reader != null)
                await Task.WhenAny(_reader, Task.Delay(TimeSpan.FromSeconds(5))).ConfigureAwait(false);
        }
    }
}
