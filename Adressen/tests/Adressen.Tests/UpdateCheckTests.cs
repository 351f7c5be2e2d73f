using System.Net;
using System.Net.Sockets;
using ReleaseServer;

namespace Adressen.Tests;

/// <summary>The update check against the stand-in release server on 127.0.0.1.</summary>
public class UpdateCheckTests : IDisposable
{
    private static readonly Version ProgramVersion = typeof(Utils).Assembly.GetName().Version!;

    public void Dispose() => Environment.SetEnvironmentVariable(Utils.ReleaseBaseVariable, null);

    private static int FreePort()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return port;
    }

    private static async Task<(Version? Version, string? Date)> AskServerWith(string version, DateTime published)
    {
        using var server = new LatestReleaseServer(version, published, FreePort());
        Environment.SetEnvironmentVariable(Utils.ReleaseBaseVariable, server.BaseAddress);
        return await Utils.GetLatestVersionInfoAsync();
    }

    [Fact]
    public async Task NewerRelease_IsReportedWithItsDate()
    {
        var newer = new Version(ProgramVersion.Major + 1, 2, 0);

        var (latest, date) = await AskServerWith(newer.ToString(3), new DateTime(2026, 3, 14, 12, 0, 0, DateTimeKind.Utc));

        Assert.Equal(newer, latest);
        Assert.True(latest > ProgramVersion);
        Assert.Equal("14.03.2026", date);
    }

    [Fact]
    public async Task SameRelease_IsNotNewerThanTheProgram()
    {
        var (latest, _) = await AskServerWith(ProgramVersion.ToString(3), DateTime.UtcNow);

        Assert.NotNull(latest);
        Assert.False(latest > ProgramVersion);
    }

    [Fact]
    public async Task NoServer_GivesNoVersion()
    {
        Environment.SetEnvironmentVariable(Utils.ReleaseBaseVariable, $"http://127.0.0.1:{FreePort()}/");

        var (latest, date) = await Utils.GetLatestVersionInfoAsync(default);

        Assert.Null(latest);
        Assert.Null(date);
    }

    [Fact]
    public void NoServer_AtStart_LeavesTheChecksOn()
    {
        using var w = new MainWindow(settingsJson: """{"UpdateIndex":1}"""); // its release address has no server
        MainWindow.Pump(1500);
        Assert.Equal(1, w.Get<AppSettings>("_settings").UpdateIndex);
    }
}
