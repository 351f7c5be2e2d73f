/*
 * Tests the main window's database life cycle and window handling end to end through MainWindow.
 * They cover creating and showing a new database, saving edits and reading them back after a
 * restart, and keeping a column width. They also check backups on save and a conflict after an
 * outside delete, plus hiding to and restoring from the tray. The restart tests pass one folder to
 * two MainWindow instances in turn, so the second reads the settings and database the first left
 * behind. A window deletes its folder only when it made that folder itself.
 */
using System.Diagnostics;
using System.IO.Compression;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore.Diagnostics;

namespace Adressen.Tests;

public class MainWindowTests
{
    [Fact]
    public void NewDatabase_HoldsTheSampleRecord_AndShowsIt()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();

        // The new database holds exactly one record, the sample address, which the grid lists and
        // the edit boxes show.
        Assert.Equal(1, w.AddressGrid.Rows.Count);
        Assert.Equal("Mustermann", w.Get<TextBox>("tbNachname").Text);
        // The birthday appears in the masked box in day.month.year form.
        Assert.Equal("06.03.1995", w.Get<MaskedTextBox>("maskedTextBox").Text);
        Assert.Contains("Test.adb", w.Form.Text);
    }

    [Fact]
    public void AddEditSave_AndReopen_FindsTheAddress()
    {
        // The folder is made here rather than by MainWindow, so the first window's Dispose leaves
        // it for the second window.
        string dir = Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            w.Click("NewTSButton_Click");
            w.Type("tbNachname", "Zimmermann");
            w.Type("tbVorname", "Jürgen");
            w.Type("cbOrt", "Köln");
            // A trailing asterisk in the title marks unsaved changes.
            Assert.EndsWith("*", w.Form.Text);
            w.Click("SaveTSButton_Click");
            Assert.Equal("Adressen - Test.adb", w.Form.Text); // saved, and still named as the local list
        }
        using (var w = new MainWindow(dir))
        {
            // Only connects, without creating, so the file and settings the first window wrote are
            // used.
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            var saved = w.Context.Adressen.Local.Single(a => a.Nachname == "Zimmermann");
            Assert.Equal(("Jürgen", "Köln"), (saved.Vorname, saved.Ort));
            // The save also set LastModified on the record.
            Assert.NotNull(saved.LastModified);
        }
    }

    [Fact]
    public void WidenedColumn_KeepsItsWidth_AfterARestart()
    {
        string dir = Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            w.AddressGrid.Columns["Vorname"]!.Width = 250;
            // Called directly to write the grid layout to the settings file, which the second
            // window reads when it starts.
            w.Call("SaveConfiguration");
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            Assert.Equal(250, w.AddressGrid.Columns["Vorname"]!.Width);
        }
    }

    /// <summary>
    /// EF Core's asynchronous calls fail in the program under Mono (not in this test host): a save, and its reload after
    /// a conflict, must run every database command synchronously. Two saves leave the day's copy and the ZIP.
    /// </summary>
    [Fact]
    public void Save_WithBothBackupsOn_WritesTheDatedCopyAndTheZip_AndRunsNoAsynchronousCommand()
    {
        string dir = Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
        // Both target folders must exist before the window starts with settings that name them.
        string backups = Path.Combine(dir, "bak"), zips = Path.Combine(dir, "zip");
        Directory.CreateDirectory(backups);
        Directory.CreateDirectory(zips);
        var asyncCommands = new List<string>();
        // AllListeners reports every DiagnosticListener, including those made earlier; only EF
        // Core's is subscribed, and each command event flagged IsAsync records its SQL text.
        using var listener = DiagnosticListener.AllListeners.Subscribe(new Observer<DiagnosticListener>(l =>
        {
            if (l.Name == Microsoft.EntityFrameworkCore.DbLoggerCategory.Name)
                l.Subscribe(new Observer<KeyValuePair<string, object?>>(e => { if (e.Value is CommandEventData { IsAsync: true } c) asyncCommands.Add(c.Command.CommandText); }));
        }));
        // With $$ the doubled braces insert the paths, while single braces stay literal JSON.
        using var w = new MainWindow(dir, $$"""{"UpdateIndex":3,"DailyBackup":true,"BackupDirectory":"{{backups}}","AddZipBackup":true,"AddZipDirectory":"{{zips}}"}""");
        w.OpenNewDatabase();
        foreach (string name in new[] { "Zimmermann", "Zimmer" })
        {
            w.Type("tbNachname", name);
            w.Click("SaveTSButton_Click");
            Assert.Equal("Adressen - Test.adb", w.Form.Text); // saved, and still named as the local list
        }
        MainWindow.Pump(500);
        // The dated copy is the database name, an underscore, today's date as yyyy-MM-dd and .adb.
        string copy = $"Test_{DateTime.Today:yyyy-MM-dd}.adb";
        Assert.True(File.Exists(Path.Combine(backups, copy)));
        using (var zip = ZipFile.OpenRead(Path.Combine(zips, "Test.zip")))
            Assert.Equal([copy], zip.Entries.Select(e => e.FullName));

        // A second connection deletes every row behind the window, so the next save meets a
        // concurrency conflict.
        using (var other = new SqliteConnection($"Data Source={w.DbPath()}"))
        {
            other.Open();
            new SqliteCommand("DELETE FROM Adressen", other).ExecuteNonQuery();
        }
        w.Type("tbNachname", "Zimmermann");
        w.Click("SaveTSButton_Click");
        Assert.Contains(w.DialogTexts, t => t.Contains("Konflikt beim Speichern"));
        // The conflict and its reload ran no asynchronous EF command and showed no exception text.
        Assert.Empty(asyncCommands);
        Assert.DoesNotContain(w.DialogTexts, t => t.Contains("Exception"));
    }

    /// <summary>
    /// Mono: changing ShowInTaskbar re-created and showed the window; a disabled form ignored Close(); a NotifyIcon
    /// still shown at the end failed in its finalizer. The restore comes as a second start's message 0x8001.
    /// </summary>
    [Fact]
    public void HideToTray_KeepsTheSameWindowHiddenUntilTheRestoreMessage_AndClosingEndsWindowAndIcon()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        // The handle is kept to prove the window is hidden and shown again without being
        // re-created.
        IntPtr handle = w.Form.Handle;
        var icon = w.Get<NotifyIcon>("notifyIcon");
        w.Call("HideToTray");
        MainWindow.Pump(300);
        Assert.Equal((false, handle, true), (w.Form.Visible, w.Form.Handle, icon.Visible));

        // WndProc is called directly with the message that a second program start sends.
        w.Call("WndProc", Message.Create(handle, 0x8001, IntPtr.Zero, IntPtr.Zero));
        MainWindow.Pump(300);
        // The same handle again; the grid's Id column stays hidden after the restore.
        Assert.Equal((true, handle, false), (w.Form.Visible, w.Form.Handle, w.AddressGrid.Columns["Id"]!.Visible));

        w.Call("HideToTray");
        // Closing straight from the tray must still leave the form disposed and the icon hidden.
        w.Form.Close();
        MainWindow.Pump(1000);
        Assert.Equal((true, false), (w.Form.IsDisposed, icon.Visible));
    }

    /// <summary>
    /// Wraps a delegate as an observer; errors and completion are ignored.
    /// </summary>
    private sealed class Observer<T>(Action<T> next) : IObserver<T>
    {
        public void OnNext(T value) => next(value);
        public void OnError(Exception error) { }
        public void OnCompleted() { }
    }
}
