/*
 * Exercises the main window's tools through MainWindow. These are vCard export and re-import, the
 * birthday list and daily reminder, copying the shown record, hiding to and restoring from the
 * tray, and a global hot key pressed through the X server. It also covers the text box's context
 * menu and the update check against a local release server. Most tests open a fresh database and
 * change the record the address BindingSource points at. Then they call private handlers by name
 * and check the grid, the bound record, the clipboard, the dialog texts or the saved settings.
 * When a dialog needs more than a single button click, AnswerOwn pauses the harness's answering
 * and lets the test handle each modal form itself.
 */
using System.Diagnostics;
using System.Drawing.Imaging;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.InteropServices;
using Adressen.frm;
using ReleaseServer;

namespace Adressen.Tests;

/// <summary>The main window's tools: vCard, birthdays, copy scheme, tray, global hot key, text-box menu, update check.</summary>
public class MainWindowToolsTests
{
    /// <summary>
    /// The record the BindingSource is positioned on, which is the one the edit boxes show.
    /// </summary>
    private static Adresse Shown(MainWindow w) => (Adresse)w.Addresses.Current;

    /// <summary>
    /// Today plus two days, forty years back, so only the year differs from a date two days ahead;
    /// e.g. on 10 May it is 12 May forty years earlier.
    /// </summary>
    private static void BirthdayInTwoDays(MainWindow w) =>
        Shown(w).Geburtstag = DateOnly.FromDateTime(DateTime.Today.AddDays(2)).AddYears(-40);

    /// <summary>Stops the harness's answering while <paramref name="act"/> runs; <paramref name="answer"/>
    /// handles each open dialog and says whether it is done with it.</summary>
    private static void AnswerOwn(MainWindow w, Func<Form, bool> answer, Action act)
    {
        // The harness's timer, read by reflection, is stopped first; otherwise it would answer the
        // dialog from its own queue.
        var harnessTimer = (System.Windows.Forms.Timer)typeof(MainWindow)
            .GetField("_answerTimer", BindingFlags.Instance | BindingFlags.NonPublic)!.GetValue(w)!;
        harnessTimer.Stop();
        using var timer = new System.Windows.Forms.Timer { Interval = 50 };
        // A dialog that answer does not handle is closed once 20 s have passed, which gives slow
        // dialogs time to fill.
        var until = DateTime.Now.AddSeconds(20);
        timer.Tick += (_, _) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != w.Form && f.Visible && f.Modal).ToList())
                if (!answer(f) && DateTime.Now > until) f.Close();
        };
        timer.Start();
        // finally restarts the harness timer even when act throws, so later dialogs in the test
        // are answered again.
        try { act(); }
        finally { timer.Stop(); harnessTimer.Start(); }
    }

    /// <summary>Pumps until the condition holds (at most 10 s: the machine may be busy).</summary>
    private static void PumpUntil(Func<bool> condition)
    {
        var until = DateTime.Now.AddSeconds(10);
        while (!condition() && DateTime.Now < until) MainWindow.Pump();
    }

    /// <summary>
    /// Every control below c, depth first, each listed before its children.
    /// </summary>
    private static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

    [Fact]
    public void VcardExportThenImport_AddsTheRecordWithItsGroupAndPhoto()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        var original = Shown(w);
        // The group is added both to the context and to the record, so the import must link to
        // this existing group rather than make a second one.
        var group = new Gruppe { Name = "Familie" };
        w.Context.Gruppen.Add(group);
        original.Gruppen.Add(group);
        using (var bitmap = new Bitmap(8, 8))
        using (var png = new MemoryStream())
        {
            bitmap.Save(png, ImageFormat.Png);
            original.Foto = new Foto { Fotodaten = png.ToArray() };
        }

        // Answers the photo question with Ja, so the export embeds the photo.
        w.Answer("Ja");
        // The array is kept because the third parameter is written back: after Invoke, args[2]
        // holds the suggested file name.
        object?[] args = [original, true, null];
        string text = (string)w.Call("CreateVcardText", args)!;
        Assert.Equal("Max_Mustermann.vcf", args[2]);
        string file = Path.Combine(w.Dir, (string)args[2]!);
        File.WriteAllText(file, text);
        var search = w.Get<ToolStripTextBox>("searchTSTextBox");
        search.Focus();
        // Searching for zzz filters the sample out, so the grid is empty before the import.
        search.Text = "zzz";
        MainWindow.Pump(500);
        Assert.Equal(0, w.AddressGrid.Rows.Count);
        // After the import the new record is current, the search is cleared and the grid shows
        // both records.
        w.Call("ImportVcardFileAsync", file, true);

        var imported = Shown(w);
        Assert.NotSame(original, imported);
        Assert.Equal(2, w.AddressGrid.Rows.Count);
        Assert.Equal("", search.Text);
        Assert.Equal(("Max", "Mustermann"), (imported.Vorname, imported.Nachname));
        // The import reuses the existing group object, and the context still holds only that one
        // group.
        Assert.Same(group, Assert.Single(imported.Gruppen));
        Assert.Single(w.Context.Gruppen.Local);
        Assert.True(imported.Foto?.Fotodaten?.Length > 0);
        Assert.Equal("Mustermann", w.Get<TextBox>("tbNachname").Text);
    }

    [Theory]
    [InlineData("Ja", true)]
    [InlineData("Nein", false)]
    [InlineData(null, null)]
    public void VcardExport_PhotoQuestion_EmbedsOmitsOrCancels(string? answer, bool? withPhoto)
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        using (var bitmap = new Bitmap(8, 8))
        using (var png = new MemoryStream())
        {
            bitmap.Save(png, ImageFormat.Png);
            Shown(w).Foto = new Foto { Fotodaten = png.ToArray() };
        }
        // With no answer queued, the harness clicks OK, Schließen or Close if present, else closes
        // the dialog; the test expects that to cancel the export and return null.
        if (answer != null) w.Answer(answer);

        var text = (string?)w.Call("CreateVcardText", Shown(w), true, null);

        // text?.Contains yields null when the export was cancelled, which matches the third case.
        Assert.Equal(withPhoto, text?.Contains("PHOTO"));
    }

    [Fact]
    public void Birthdays_JumpsToTheChosenRecord()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        BirthdayInTwoDays(w);
        // A new record becomes current, so a jump back to the sample is visible.
        w.Click("NewTSButton_Click");
        w.Type("tbNachname", "Zimmermann");
        Assert.Equal("Zimmermann", Shown(w).Nachname);

        // Anzeigen in the birthday list selects the record with the birthday.
        w.Answer("Anzeigen");
        w.Click("BirthdaysToolStripMenuItem_Click");

        Assert.Equal("Mustermann", Shown(w).Nachname);
    }

    [Theory]
    [InlineData(true, 1)]
    [InlineData(false, 0)]
    public void BirthdayReminderDaily_ShowsOncePerDay_WhenSwitchedOn(bool daily, int shown)
    {
        // The setting is written as a JSON boolean.
        using var w = new MainWindow(settingsJson: "{\"UpdateIndex\":3,\"BirthdayRemindDaily\":" + (daily ? "true" : "false") + "}");
        w.OpenNewDatabase();
        BirthdayInTwoDays(w);
        int before = w.DialogTexts.Count;

        // Called twice on the same day: with the daily reminder on only the first call shows a
        // dialog, so the count rises by one; with it off, by none.
        w.Call("CheckBirthdayReminderDaily");
        w.Call("CheckBirthdayReminderDaily");

        Assert.Equal(before + shown, w.DialogTexts.Count);
    }

    [Fact]
    public void CopyScheme_PutsTheShownRecordOnTheClipboard()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        // Cleared first, so any text found can only come from the copy.
        Clipboard.Clear();

        w.Answer("Kopieren");
        w.Click("ClipboardTSMenuItem_Click");

        Assert.Contains("Max Mustermann", Clipboard.GetText());
    }

    [Fact]
    public void Tray_HidesTheWindow_AndRestoresItBehindTheSplash()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();

        // The tray button hides the form and shows the tray icon.
        w.Click("Min2TrayTSButton_Click");
        Assert.False(w.Form.Visible);
        Assert.True(w.Get<NotifyIcon>("notifyIcon").Visible);

        // A left click on the icon, invoked directly with a null sender.
        typeof(FrmAdressen).GetMethod("NotifyIcon_MouseClick", BindingFlags.Instance | BindingFlags.NonPublic)!
            .Invoke(w.Form, [null, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)]);
        // The splash screen is visible straight after the click, before the window is back.
        Assert.Contains(Application.OpenForms.Cast<Form>(), f => f is FrmSplashScreen { Visible: true });
        // The restore is done once the splash has gone; PumpUntil allows up to 10 s.
        PumpUntil(() => !Application.OpenForms.Cast<Form>().Any(f => f is FrmSplashScreen));

        Assert.True(w.Form.Visible);
        Assert.Equal(1d, w.Form.Opacity);
        Assert.False(w.Get<NotifyIcon>("notifyIcon").Visible);
        Assert.DoesNotContain(Application.OpenForms.Cast<Form>(), f => f is FrmSplashScreen);
    }

    /// <summary>
    /// Xlib calls used only to grab a key combination from a second X connection, so the program's
    /// own registration of it fails.
    /// </summary>
    [DllImport("libX11.so.6")] private static extern IntPtr XOpenDisplay(string? name);
    [DllImport("libX11.so.6")] private static extern IntPtr XDefaultRootWindow(IntPtr display);
    [DllImport("libX11.so.6")] private static extern byte XKeysymToKeycode(IntPtr display, IntPtr keysym);
    [DllImport("libX11.so.6")] private static extern int XGrabKey(IntPtr display, int keycode, uint modifiers, IntPtr window, bool ownerEvents, int pointerMode, int keyboardMode);
    [DllImport("libX11.so.6")] private static extern int XSync(IntPtr display, bool discard);
    [DllImport("libX11.so.6")] private static extern int XCloseDisplay(IntPtr display);

    /// <summary>Strg+Alt+key, pressed through the X server (xdotool's XTest) while the window has the focus, hides it
    /// to the tray; a combination another X client has grabbed is refused with the program's warning.</summary>
    [Fact]
    public void GlobalHotkey_HidesToTray_AndACombinationTakenElsewhereIsRefused()
    {
        // Hot key on Ctrl+Alt+K with the tray balloon tip off.
        using var w = new MainWindow(null, "{\"UpdateIndex\":3,\"GlobalHotkeyEnabled\":true,\"GlobalHotkeyKey\":\"K\",\"ShowBalloonTipMin2Tray\":false}");
        // Tray mode, as with a watched folder or the call monitor on.
        w.Get<ToolStripButton>("min2TrayTSButton").Visible = true;
        // xdotool focuses the window and presses the combination through the X server; --sync
        // waits until the focus has moved.
        Process.Start("xdotool", $"windowfocus --sync {w.Form.Handle} key ctrl+alt+k")!.WaitForExit();
        PumpUntil(() => w.Get<NotifyIcon>("notifyIcon").Visible);
        Assert.True(w.Get<NotifyIcon>("notifyIcon").Visible);

        IntPtr other = XOpenDisplay(null);
        // A keysym for 'j' equals its character code; 1 is GrabModeAsync for both pointer and
        // keyboard.
        XGrabKey(other, XKeysymToKeycode(other, (IntPtr)'j'), 0x0C, XDefaultRootWindow(other), false, 1, 1); // ControlMask | Mod1Mask
        // XSync makes the grab reach the server before the program tries its own registration.
        XSync(other, false);
        w.Get<AppSettings>("_settings").GlobalHotkeyKey = "J";
        w.Call("RegisterGlobalHotkey");
        PumpUntil(() => w.DialogTexts.Count > 0);
        // The display is closed only after the refusal, which also releases the grab.
        XCloseDisplay(other);
        // The warning names the combination in the program's German form, Strg + Alt + J.
        Assert.Contains("'Strg + Alt + J' konnte nicht reserviert werden", string.Join(";", w.DialogTexts));
    }

    [Fact]
    public void TextBoxMenu_InsertsSpecialCharacter_AndUndoTakesItBack()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        var box = w.Get<TextBox>("tbNachname");
        var menu = w.Get<ContextMenuStrip>("contextTextBox");
        box.Focus();
        // A right click. Mono's own menu of the box (its field, which the ContextMenu property hides) would win
        // over the program's and wait for a choice.
        Assert.True(typeof(Control).GetField("context_menu", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(box) is null);
        // lParam holds y in the high word and x in the low word, so (5 << 16) | 5 is the point (5,
        // 5) inside the box.
        var click = Message.Create(box.Handle, 0x0205 /* WM_RBUTTONUP */, IntPtr.Zero, (IntPtr)((5 << 16) | 5));
        // Control's own WndProc, reached by reflection, handles the message as it would a real
        // right click.
        typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic)!.Invoke(box, [click]);
        MainWindow.Pump();
        Assert.True(menu.Visible);
        Assert.Same(box, menu.SourceControl);

        var male = w.Get<ToolStripMenuItem>("specialCharactersToolStripMenuItem").DropDownItems
            .Cast<ToolStripItem>().Single(i => i.Text == "Männlich");
        // Caret moved to the end, so the inserted character is appended.
        box.Select(box.TextLength, 0);
        male.PerformClick();
        Assert.Equal("Mustermann♂", box.Text);
        // The insertion also reaches the bound record.
        Assert.Equal("Mustermann♂", Shown(w).Nachname);

        var undo = w.Get<ToolStripMenuItem>("undoTextBoxMenuItem");
        // Opening is raised by hand, and the test expects it to enable Undo now that the box has a
        // change to take back.
        w.Call("ContextTextBox_Opening", menu, new System.ComponentModel.CancelEventArgs());
        Assert.True(undo.Enabled);
        w.Call("UndoTextBoxMenuItem_Click", undo, EventArgs.Empty);
        menu.Close();

        Assert.Equal("Mustermann", box.Text);
    }

    [Theory]
    [InlineData(1, "Update verfügbar: v", true)]
    [InlineData(0, "Status: Aktuell", false)]
    public void UpdateCheck_ShowsTheUpdateButtonForANewerRelease_AndSavesTheInterval(int majorAhead, string status, bool button)
    {
        using var w = new MainWindow();
        // Major version plus majorAhead, e.g. major 3 with majorAhead 1 gives 4.0.0, a newer
        // release; with 0 it is the current major.
        var release = typeof(FrmAdressen).Assembly.GetName().Version!.Major + majorAhead + ".0.0";
        // Port 0 lets the system choose a free port; the listener is stopped again so the release
        // server can bind to it.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        using var server = new LatestReleaseServer(release, new DateTime(2026, 3, 14, 12, 0, 0, DateTimeKind.Utc), port);
        // Replaces the release base the harness set, so the check asks the local server.
        Environment.SetEnvironmentVariable(Utils.ReleaseBaseVariable, server.BaseAddress);
        string texts = "";

        AnswerOwn(w, f =>
        {
            // Only a dialog with a visible OK button is handled; any other dialog is closed after
            // 20 s.
            var ok = All(f).OfType<Button>().FirstOrDefault(b => b.Visible && b.Text.Replace("&", "") == "OK");
            if (ok == null) return false;
            texts = string.Join(" | ", All(f).OfType<Label>().Select(l => l.Text));
            // Jede Woche replaces the UpdateIndex of 3 written at start; the test expects it saved
            // as 1.
            All(f).OfType<RadioButton>().Single(r => r.Text == "Jede Woche").Checked = true;
            ok.PerformClick();
            return true;
        }, () => w.Click("UpdateCheckToolStripMenuItem_Click"));

        Assert.Contains(status, texts);
        // The update button is visible only when the release is newer.
        Assert.Equal(button, w.Get<ToolStripButton>("btnUpdateAvailable").Visible);
        Assert.Equal(1, SettingsManager.Load(SettingsManager.DefaultPath).UpdateIndex);
    }
}
