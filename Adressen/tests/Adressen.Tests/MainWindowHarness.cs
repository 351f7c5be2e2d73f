using System.Reflection;
using Adressen;

namespace Adressen.Tests;

/// <summary>
/// The main window as Program.Main creates it, shown under Xvfb. Private handlers are called by
/// name; task dialogs are answered by clicking their buttons.
/// </summary>
internal sealed class MainWindow : IDisposable
{
    public readonly string Dir;
    private readonly bool _ownsDir;
    public readonly FrmAdressen Form;
    private readonly Queue<string> _answers = new();
    private readonly System.Windows.Forms.Timer _answerTimer = new() { Interval = 50 };
    public readonly List<string> DialogTexts = [];

    public MainWindow(string? dir = null, string settingsJson = "{\"UpdateIndex\":3}")
    {
        _ownsDir = dir == null;
        Dir = dir ?? Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(Dir, "config", "Adressen"));
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Dir, "config"));
        Environment.SetEnvironmentVariable("ADRESSEN_RELEASE_BASE", "http://127.0.0.1:9/");
        File.WriteAllText(SettingsManager.DefaultPath, settingsJson);
        UseThisThreadForUiContinuations();
        _answerTimer.Tick += (_, _) => AnswerOpenDialog();
        _answerTimer.Start();
        Form = new FrmAdressen([]);
        Form.Show();
        Pump(300);
    }

    /// <summary>
    /// Mono's WindowsFormsSynchronizationContext posts every await continuation to one control made on the first
    /// thread that used it; xunit runs test classes on other threads, which would never see them. The control is
    /// made anew on this test's thread, which pumps.
    /// </summary>
    public static void UseThisThreadForUiContinuations()
    {
        var field = typeof(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.NonPublic | BindingFlags.Static);
        if (field == null) return;
        var control = new Control();
        control.CreateControl();
        field.SetValue(null, control);
    }

    public string DbPath(string name = "Test.adb") => Path.Combine(Dir, name);

    /// <summary>The next task dialog gets this button clicked (text without '&amp;').</summary>
    public void Answer(params string[] buttons) { foreach (var b in buttons) _answers.Enqueue(b); }

    private void AnswerOpenDialog()
    {
        foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
        {
            if (f == Form || !f.Visible || !f.Modal) continue;
            var buttons = All(f).OfType<Button>().Where(b => b.Visible && b.Enabled).ToList();
            DialogTexts.Add(string.Join(" | ", All(f).OfType<Label>().Select(l => l.Text)));
            string want = _answers.Count > 0 ? _answers.Dequeue() : "";
            var button = buttons.FirstOrDefault(b => want.Length > 0 && b.Text.Replace("&", "").StartsWith(want, StringComparison.OrdinalIgnoreCase))
                         ?? buttons.FirstOrDefault(b => b.Text.Replace("&", "") is "OK" or "Schließen" or "Close");
            if (button != null) button.PerformClick(); else f.Close();
            return;
        }
    }

    private static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

    public static void Pump(int ms = 50)
    {
        var until = DateTime.Now.AddMilliseconds(ms);
        do { Application.DoEvents(); Thread.Sleep(5); } while (DateTime.Now < until);
    }

    public object? Call(string method, params object?[] args)
    {
        var m = typeof(FrmAdressen).GetMethods(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)
            .First(x => x.Name == method && x.GetParameters().Length == args.Length);
        var result = m.Invoke(Form, args);
        if (result is Task t) Wait(t);
        Pump();
        return result is Task ? t_result(result) : result;

        static object? t_result(object task) => task.GetType().GetProperty("Result")?.GetValue(task);
    }

    /// <summary>Calls an event handler (object sender, EventArgs e) and lets async void work finish.</summary>
    public void Click(string handler) { Call(handler, null, EventArgs.Empty); Pump(400); }

    public static void Wait(Task t)
    {
        var until = DateTime.Now.AddSeconds(60);
        while (!t.IsCompleted && DateTime.Now < until) { Application.DoEvents(); Thread.Sleep(5); }
        if (!t.IsCompleted) throw new TimeoutException();
        t.GetAwaiter().GetResult();
    }

    public T Get<T>(string field) => (T)typeof(FrmAdressen).GetField(field, BindingFlags.Instance | BindingFlags.NonPublic)!.GetValue(Form)!;

    public AdressenDbContext Context => Get<AdressenDbContext>("_context");
    public DataGridView AddressGrid => Get<DataGridView>("addressDGV");
    public BindingSource Addresses => Get<BindingSource>("addressBSource");

    /// <summary>Types into an edit box as the user does: focused, then TextChanged writes the value.</summary>
    public void Type(string box, string text)
    {
        var control = Get<Control>(box);
        control.Focus();
        Pump();
        control.Text = text;
        Pump();
    }

    public void OpenNewDatabase(string name = "Test.adb")
    {
        Call("CreateNewDatabase", DbPath(name), true);
        Call("ConnectSQLDatabaseAsync", DbPath(name));
        Pump(300);
    }

    private static readonly Lazy<string> XdgOpenLog = new(() =>
    {
        string bin = Path.Combine(Path.GetTempPath(), "adr-xdg-" + Guid.NewGuid().ToString("N")), log = Path.Combine(bin, "log");
        Directory.CreateDirectory(bin);
        File.WriteAllText(Path.Combine(bin, "xdg-open"), $"#!/bin/sh\nprintf '%s\\n' \"$1\" >> '{log}'\n");
        System.Diagnostics.Process.Start("chmod", $"+x '{bin}/xdg-open'")!.WaitForExit();
        Environment.SetEnvironmentVariable("PATH", bin + ":" + Environment.GetEnvironmentVariable("PATH"));
        return log;
    });

    /// <summary>Puts a logging xdg-open first in this process's PATH, which Mono's Process.Start searches.</summary>
    public static void LogXdgOpen() => _ = XdgOpenLog.Value;

    /// <summary>
    /// The first line that matches among the targets handed to the logging xdg-open within 10 s, else null.
    /// </summary>
    public static string? XdgOpened(Func<string, bool> match)
    {
        string log = XdgOpenLog.Value;
        for (var until = DateTime.Now.AddSeconds(10); DateTime.Now < until; Thread.Sleep(50))
            if (File.Exists(log) && File.ReadAllLines(log).FirstOrDefault(match) is { } line) return line;
        return null;
    }

    public void Dispose()
    {
        _answerTimer.Stop();
        Answer("Verwerfen", "Verwerfen");
        typeof(FrmAdressen).GetField("_isClosing", BindingFlags.Instance | BindingFlags.NonPublic)!.SetValue(Form, true);
        Call("CloseDatabaseConnection");
        Form.Dispose();
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools();
        if (_ownsDir) try { Directory.Delete(Dir, true); } catch { }
    }
}

