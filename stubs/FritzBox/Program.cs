// Stand-in for the call monitor of a FRITZ!Box (TCP port 1012, switched on at the box with #96*5*).
// Listens on 127.0.0.1 and sends every call-monitor line it reads from its input or from a file to all
// connected clients, so a run of the program can be rung:
//   mono FritzBox.exe [port] [file]
// A line given without the box's time stamp ("RING;0;0301234567;0309876543;SIP0;") gets the current one.
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;

int port = args.Length > 0 ? int.Parse(args[0]) : 1012;
string? file = args.Length > 1 ? args[1] : null;

var clients = new List<TcpClient>();
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.Error.WriteLine($"FRITZ!Box-Anrufmonitor (Stand-in) auf 127.0.0.1:{port}");

_ = Task.Run(async () =>
{
    while (true)
    {
        TcpClient client = await listener.AcceptTcpClientAsync();
        lock (clients)
            clients.Add(client);
        Console.Error.WriteLine($"verbunden: {client.Client.RemoteEndPoint}");
    }
});

if (file == null)
{
    string? line;
    while ((line = Console.ReadLine()) != null)
        Send(line);
}
else
{
    // Lines from a file wait for the first client and follow each other at one-second steps.
    while (clients.Count == 0)
        Thread.Sleep(200);
    foreach (string line in File.ReadLines(file))
    {
        Send(line);
        Thread.Sleep(1000);
    }
}
listener.Stop();

void Send(string line)
{
    if (string.IsNullOrWhiteSpace(line))
        return;
    if (!char.IsDigit(line[0]))
        line = DateTime.Now.ToString("dd.MM.yy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + ";" + line;
    byte[] data = Encoding.UTF8.GetBytes(line + "\r\n");
    lock (clients)
    {
        foreach (TcpClient client in clients.ToArray())
        {
            try
            {
                client.GetStream().Write(data, 0, data.Length);
            }
            catch (Exception)
            {
                // The client went away.
                client.Close();
                clients.Remove(client);
            }
        }
        Console.Error.WriteLine($"{line}  → {clients.Count} Client(s)");
    }
}
