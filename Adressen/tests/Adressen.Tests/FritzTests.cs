/*
 * Drives FritzCallMonitor against a loopback TcpListener on a port the OS picks. The nested Box
 * starts the listener, connects a monitor to it, and queues every ConnectionChanged flag and
 * CallEventReceived event in the order they arrive. Tests accept the monitor's connection, write
 * CRLF-terminated lines to it, and then take the queued items one at a time with a type check, so
 * each test asserts the exact sequence of connection changes and call events. Disposing a Box
 * stops the monitor before it closes the accepted sockets and the listener.
 */
using System.Collections.Concurrent;
using System.IO;
using System.Net;
using System.Net.Sockets;

namespace Adressen.Tests;

public class FritzTests
{
    private static readonly TimeSpan Wait = TimeSpan.FromSeconds(10);

    /// <summary>A listener on a free port standing in for the box, and a started monitor connected to it.</summary>
    private sealed class Box : IDisposable
    {
        private readonly TcpListener _listener = new(IPAddress.Loopback, 0);
        private readonly List<TcpClient> _clients = [];
        /// <summary>
        /// Bool connection flags and FritzCallEvent objects share one queue, so their relative
        /// order is kept; Next&lt;T&gt; takes the oldest item.
        /// </summary>
        private readonly BlockingCollection<object> _seen = [];
        private readonly FritzCallMonitor _monitor;

        public Box()
        {
            _listener.Start();
            _monitor = new FritzCallMonitor("127.0.0.1", ((IPEndPoint)_listener.LocalEndpoint).Port);
            // Both handlers are subscribed before Start so that the first ConnectionChanged(true)
            // is not raised while nobody is listening.
            _monitor.CallEventReceived += (_, evt) => _seen.Add(evt);
            _monitor.ConnectionChanged += (_, connected) => _seen.Add(connected);
            _monitor.Start();
        }

        public TcpClient Accept()
        {
            Task<TcpClient> accept = _listener.AcceptTcpClientAsync();
            Assert.True(accept.Wait(Wait), "monitor did not connect");
            _clients.Add(accept.Result);
            return accept.Result;
        }

        public static void Send(TcpClient client, params string[] lines)
        {
            // The writer is flushed but not disposed, because disposing it would close the
            // client's network stream.
            var writer = new StreamWriter(client.GetStream());
            foreach (string line in lines)
                writer.Write(line + "\r\n");
            writer.Flush();
        }

        public T Next<T>()
        {
            // Waits up to 10 seconds for the next item and fails if it is not of type T, for
            // example a bool where an event was expected.
            Assert.True(_seen.TryTake(out object? item, Wait), "no event");
            return Assert.IsType<T>(item);
        }

        public void Dispose()
        {
            _monitor.Dispose();
            _clients.ForEach(c => c.Close());
            _listener.Stop();
        }
    }

    [Fact]
    public void Ring_RaisesOneIncomingEvent_AnEmptyCallerIsAnonymous()
    {
        using var box = new Box();
        TcpClient client = box.Accept();
        Assert.True(box.Next<bool>());

        Box.Send(client, "15.12.26 21:47:34;RING;0;0301234567;0309876543;SIP0;",
                         "15.12.26 21:48:00;RING;1;;0309876543;SIP0;");

        FritzCallEvent ring = box.Next<FritzCallEvent>();
        // The timestamp 15.12.26 21:47:34 is read as day.month.two-digit-year, which gives 15
        // December 2026, 21:47:34.
        Assert.Equal((FritzCallEventType.Incoming, "0301234567", "0309876543", new DateTime(2026, 12, 15, 21, 47, 34), false),
                     (ring.Type, ring.CallerNumber, ring.CalledNumber, ring.Timestamp, ring.IsAnonymous));
        FritzCallEvent anonymous = box.Next<FritzCallEvent>();
        Assert.Equal((FritzCallEventType.Incoming, "", true), (anonymous.Type, anonymous.CallerNumber, anonymous.IsAnonymous));
    }

    [Fact]
    public void CallConnectDisconnect_GiveTheirTypes_AMalformedLineRaisesNothing()
    {
        using var box = new Box();
        TcpClient client = box.Accept();
        Assert.True(box.Next<bool>());

        Box.Send(client, "kein Anrufmonitor;RING;",
                         "15.12.26 21:49:00;CALL;2;1;0309876543;0301234567;SIP0;",
                         "15.12.26 21:49:05;CONNECT;2;1;0301234567;",
                         "15.12.26 21:49:35;DISCONNECT;2;30;");

        // The malformed first line must raise no event; if it raised one, the first Next would
        // return that extra event and the three types would not line up.
        Assert.Equal([FritzCallEventType.Outgoing, FritzCallEventType.Connected, FritzCallEventType.Disconnected],
                     [box.Next<FritzCallEvent>().Type, box.Next<FritzCallEvent>().Type, box.Next<FritzCallEvent>().Type]);
    }

    [Fact]
    public void DroppedConnection_RaisesConnectionChangedFalse_AndConnectsAgain()
    {
        using var box = new Box();
        // Closing the accepted socket at once makes the monitor report true and then false, after
        // which it connects again.
        box.Accept().Close();
        Assert.True(box.Next<bool>());
        Assert.False(box.Next<bool>());

        TcpClient again = box.Accept();
        Assert.True(box.Next<bool>());
        Box.Send(again, "15.12.26 21:50:00;RING;3;0301234567;0309876543;SIP0;");
        Assert.Equal("0301234567", box.Next<FritzCallEvent>().CallerNumber);
    }
}
