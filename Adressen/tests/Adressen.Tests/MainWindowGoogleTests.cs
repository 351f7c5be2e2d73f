/*
 * Runs the main window's Google contact tab against a GooglePeopleServer on a free loopback port.
 * Environment variables send the window's requests to that server, and a client secret and a valid
 * token are written into the settings folder. The constructor seeds two people: Erika, member of
 * the group Familie, and Max, who has a home phone. Loaded opens a window and waits until the
 * contacts are bound. Tests then check the window against the server's JSON, or reload the
 * contacts through a separate GooglePeopleManager. ClickWhenShown answers dialogs opened above
 * another dialog.
 */
using System.Drawing.Imaging;
using System.Net;
using System.Net.Sockets;
using GoogleServer;
using Microsoft.EntityFrameworkCore;

namespace Adressen.Tests;

/// <summary>
/// The Google contact tab through the main window, against the People stand-in on 127.0.0.1 (client secret and
/// token where the window's constructor looks for them); then the FRITZ!Box call monitor started with the window.
/// </summary>
public sealed class MainWindowGoogleTests : IDisposable
{
    private readonly GooglePeopleServer server;
    /// <summary>
    /// xUnit builds a new instance for each test, so each test gets its own temporary folder.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));
    private readonly string tokenFile;
    private readonly string erika;

    public MainWindowGoogleTests()
    {
        // Port 0 makes the operating system pick a free port, which the listener frees again so
        // the server can bind to it.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        server = new GooglePeopleServer(port);
        server.Start();
        Environment.SetEnvironmentVariable(GoogleEndpoints.BaseVariable, server.BaseAddress);
        Environment.SetEnvironmentVariable(GoogleEndpoints.TokenVariable, server.TokenEndpoint);
        Environment.SetEnvironmentVariable(GoogleEndpoints.AuthorizationVariable, server.AuthorizationEndpoint);
        // Set before SettingsManager.DefaultPath is read on the next line.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(dir, "config"));
        string settingsDir = Path.GetDirectoryName(SettingsManager.DefaultPath)!;
        Directory.CreateDirectory(settingsDir);
        File.WriteAllText(Path.Combine(settingsDir, "client_secret.json"), """{"installed":{"client_id":"adressen-test","client_secret":"geheim","redirect_uris":["http://127.0.0.1"]}}""");
        server.WriteToken(Path.Combine(settingsDir, "Token"), expired: false);
        // Single checks that WriteToken wrote exactly one file. Its path is kept for the
        // token-removal test.
        tokenFile = Directory.GetFiles(Path.Combine(settingsDir, "Token")).Single();
        // Cleared here and in Dispose so that no service cached by another test is reused against
        // this server.
        GooglePeopleManager.ClearServiceCache();

        string familie = server.AddContactGroup("Familie");
        // With three dollar signs, single braces in the JSON stay literal and only {{{familie}}}
        // is filled with the group's resource name.
        erika = server.AddPerson($$$"""
            {"names":[{"givenName":"Erika","familyName":"Muster"}],
             "addresses":[{"type":"home","city":"Musterstadt"}],
             "memberships":[{"contactGroupMembership":{"contactGroupResourceName":"{{{familie}}}"}}]}
            """);
        server.AddPerson("""{"names":[{"givenName":"Max","familyName":"Beispiel"}],"phoneNumbers":[{"value":"0221 998877","type":"home"}]}""");
    }

    public void Dispose()
    {
        GooglePeopleManager.ClearServiceCache();
        server.Dispose();
        foreach (var name in new[] { GoogleEndpoints.BaseVariable, GoogleEndpoints.TokenVariable, GoogleEndpoints.AuthorizationVariable })
            Environment.SetEnvironmentVariable(name, null);
        try { Directory.Delete(dir, true); } catch (IOException) { }
    }

    private MainWindow Window(string settings = """{"UpdateIndex":3}""") => new(dir, settings);

    private MainWindow Loaded(string settings = """{"UpdateIndex":3}""")
    {
        var w = Window(settings);
        // With ContactsAutoload the window loads the contacts at start, otherwise the Google
        // button starts the load.
        if (!settings.Contains("ContactsAutoload")) w.Click("GoogleTSButton_Click");
        // Done when contacts are bound and the progress bar has gone. On timeout the message
        // carries the status text and all dialog texts.
        Until(() => Contacts(w).Count > 0 && !w.Get<ToolStripProgressBar>("toolStripProgressBar").Visible,
            () => w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text + " | " + string.Join(" / ", w.DialogTexts));
        return w;
    }

    private static BindingSource Contacts(MainWindow w) => w.Get<BindingSource>("contactBSource");

    private static Contact Select(MainWindow w, string vorname)
    {
        var contacts = Contacts(w);
        contacts.Position = contacts.List.Cast<Contact>().ToList().FindIndex(c => c.Vorname == vorname);
        MainWindow.Pump(200);
        return (Contact)contacts.Current;
    }

    /// <summary>
    /// Unlike the waiting loop in the edit tests, this one fails the test after 15 seconds.
    /// </summary>
    private static void Until(Func<bool> condition, Func<string>? state = null)
    {
        var until = DateTime.Now.AddSeconds(15);
        while (!condition())
        {
            Assert.True(DateTime.Now < until, "timed out " + state?.Invoke());
            MainWindow.Pump(20);
        }
    }

    /// <summary>Clicks the button on a dialog that opens above another (the harness answers only the first one).</summary>
    private static System.Windows.Forms.Timer ClickWhenShown(string button)
    {
        // Ticks every 30 ms on the UI thread. It searches every open modal form for a visible
        // button whose text, without the "&" mnemonic marker, matches.
        var timer = new System.Windows.Forms.Timer { Interval = 30 };
        timer.Tick += (_, _) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                var found = Controls(f).OfType<Button>().FirstOrDefault(b => b.Visible && b.Text.Replace("&", "") == button);
                // The timer stops before the click, so the button is pressed only once. The caller
                // disposes the returned timer with using.
                if (f.Modal && found != null) { timer.Stop(); found.PerformClick(); return; }
            }
        };
        timer.Start();
        return timer;
    }

    /// <summary>
    /// Yields each child control and then its descendants, so buttons nested in panels are found
    /// too.
    /// </summary>
    private static IEnumerable<Control> Controls(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Controls(x)));

    /// <summary>
    /// A second manager, separate from the window, using the same secret and token folder. It reads
    /// and changes the server directly.
    /// </summary>
    private GooglePeopleManager Manager() => new(Path.Combine(Path.GetDirectoryName(SettingsManager.DefaultPath)!, "client_secret.json"), Path.GetDirectoryName(tokenFile)!);

    private List<Contact> ServerContacts()
    {
        var load = Manager().LoadContactsAsync(CancellationToken.None);
        // Wait blocks until the task finishes so the result can be read.
        MainWindow.Wait(load);
        return load.Result.Contacts;
    }

    [Theory]
    [InlineData(false)]
    [InlineData(true)]
    public void LoadGoogleContacts_ByButtonOrAtStart_FillsTheContactTab(bool autoload)
    {
        using var w = Loaded(autoload ? """{"UpdateIndex":3,"ContactsAutoload":true}""" : """{"UpdateIndex":3}""");

        // Two rows, one for each seeded person.
        Assert.Equal(2, w.Get<DataGridView>("contactDGV").Rows.Count);
        Assert.Same(w.Get<TabPage>("contactTabPage"), w.Get<TabControl>("tabControl").SelectedTab);
        Assert.Contains("Familie", w.Get<SortedSet<string>>("allContactMemberships"));
        Assert.Empty(w.DialogTexts);
        var columns = w.Get<DataGridView>("contactDGV").Columns;
        Assert.False(columns["Id"].Visible || columns["Praefix"].Visible);
        w.Get<TabControl>("tabControl").SelectedTab = w.Get<TabPage>("addressTabPage");
        // The address tab has no record bound, so contact data does not leak into its boxes.
        Assert.Equal("", w.Get<Control>("tbVorname").Text);
    }

    [Fact]
    public void BirthdayContactShow_TheFirstLoadShowsTheReminder()
    {
        // The birthday is three days ahead. The test passes once any dialog shows, and Until fails
        // it on timeout.
        var day = DateTime.Today.AddDays(3);
        server.AddPerson($$$"""{"names":[{"givenName":"Gerda","familyName":"Geburtstag"}],"birthdays":[{"date":{"year":1970,"month":{{{day.Month}}},"day":{{{day.Day}}}}}]}""");
        using var w = Loaded("""{"UpdateIndex":3,"BirthdayContactShow":true}""");
        Until(() => w.DialogTexts.Count > 0);
    }

    [Fact]
    public void EditAndSave_TheServerHoldsTheChange()
    {
        using var w = Loaded();
        Select(w, "Erika");
        w.Type("cbOrt", "Neustadt");
        w.Click("SaveTSButton_Click");

        // By the time Click returns, the save has already reached the server.
        Assert.Contains("Neustadt", server.GetPersonJson(erika));
        Assert.False(w.Get<ToolStripButton>("saveTSButton").Enabled, string.Join(";", w.DialogTexts));
    }

    [Theory]
    [InlineData("Ja", "Neustadt")]
    [InlineData("Nein", "Musterstadt")]
    public void Save_WhenChangedOnlineMeanwhile_AsksWhetherToOverwrite(string answer, string expectedOrt)
    {
        using var w = Loaded();
        // The second manager changes Telefon1 on the server, so the window's copy of Erika is now
        // out of date.
        var other = ServerContacts().Single(c => c.Vorname == "Erika");
        other.Telefon1 = "030 123";
        MainWindow.Wait(Manager().UpdateContactAsync(other, ["Telefon1"], [], null, true, CancellationToken.None));

        Select(w, "Erika");
        w.Type("cbOrt", "Neustadt");
        w.Get<Control>("tbVorname").Focus(); // leaving the box turns the save button on
        MainWindow.Pump();
        // The conflict question opens above another dialog, so the timer answers it.
        using var conflict = ClickWhenShown(answer);
        w.Click("SaveTSButton_Click");

        var online = ServerContacts().Single(c => c.Vorname == "Erika");
        // Either way, the other change to Telefon1 survives. "Ja" also writes the new Ort, while
        // "Nein" keeps the old one.
        Assert.Equal((expectedOrt, "030 123"), (online.Ort, online.Telefon1));
        Assert.Equal(answer == "Nein", w.Get<ToolStripButton>("saveTSButton").Enabled); // declined: still unsaved
    }

    [Fact]
    public void Photo_AddedThenDeleted_OnSave()
    {
        using var w = Loaded();
        var contact = Select(w, "Erika");
        // Answers the dialog that the photo processing opens.
        w.Answer("Übernehmen");
        using (var photo = new Bitmap(40, 30))
            w.Call("ProcessGoogleContactPhoto", photo, ImageFormat.Png, contact);
        w.Click("SaveTSButton_Click");
        Assert.Contains("\"photos\"", server.GetPersonJson(erika));
        // After the save, the contact holds the URL the server assigned to the photo.
        Assert.False(string.IsNullOrEmpty(contact.PhotoUrl));

        // The photo is only marked for deletion, and the next save removes it at the server.
        w.Answer("Löschen vormerken");
        w.Click("DelPictboxToolStripButton_Click");
        w.Click("SaveTSButton_Click");
        Assert.DoesNotContain("\"photos\"", server.GetPersonJson(erika));
        Assert.Null(contact.PhotoUrl);
    }

    [Fact]
    public void Tag_AddedOnTheContactTab_IsSavedAsGroup()
    {
        using var w = Loaded();
        var contact = Select(w, "Max");
        w.Get<ComboBox>("tagComboBox").Text = "Verein";
        w.Click("TagButton_Click");
        // The tag is on the contact's GroupNames before any save.
        Assert.Equal(["Verein"], contact.GroupNames);
        w.Click("SaveTSButton_Click");

        Assert.Equal(["Verein"], ServerContacts().Single(c => c.Vorname == "Max").GroupNames);
    }

    [Fact]
    public void CopyLocalToGoogle_AndGoogleToLocal()
    {
        using var w = Loaded();
        // The new local database holds Mustermann from Entenhausen, the record copied to Google
        // below.
        w.OpenNewDatabase();
        w.Get<TabControl>("tabControl").SelectedTab = w.Get<TabPage>("addressTabPage");
        MainWindow.Pump(200);
        // On the address tab the menu item copies the local record to Google, and on the contact
        // tab it copies the contact into the local list.
        w.Click("CopyToOtherDGVMenuItem_Click");
        Assert.Contains(ServerContacts(), c => c.Nachname == "Mustermann" && c.Ort == "Entenhausen");
        Assert.Contains(Contacts(w).List.Cast<Contact>(), c => c.Nachname == "Mustermann");

        Select(w, "Max");
        w.Click("CopyToOtherDGVMenuItem_Click");
        var copied = (Adresse)w.Addresses.Current;
        Assert.Equal(("Beispiel", "0221 998877"), (copied.Nachname, copied.Telefon1));
        Assert.Same(w.Get<TabPage>("addressTabPage"), w.Get<TabControl>("tabControl").SelectedTab);
        Assert.Contains(w.Addresses.Cast<Adresse>(), a => a.Nachname == "Mustermann" && a.Ort == "Entenhausen"); // the edit boxes of the other tab wrote nothing into it
    }

    [Fact]
    public void CopyGoogleToLocal_StoresTheContactsPhoto_AndTheGoogleTabStillListsTheContacts()
    {
        // The photo goes to the server before the window starts, so the first load already lists
        // Erika with it.
        using (var photo = new Bitmap(40, 30))
            MainWindow.Wait(Manager().UpdateContactPhotoAsync(erika, photo, ImageFormat.Png, CancellationToken.None));
        using var w = Window();
        w.OpenNewDatabase();
        w.Click("GoogleTSButton_Click");
        Until(() => Contacts(w).Count > 0);
        Select(w, "Erika");
        w.Click("CopyToOtherDGVMenuItem_Click");
        w.Click("SaveTSButton_Click");

        using var db = new AdressenDbContext(w.DbPath());
        // Mustermann has no photo, so exactly one saved address carries one: the copied Erika.
        Assert.NotEmpty(Assert.Single(db.Adressen.Include(a => a.Foto).Where(a => a.Foto != null)).Foto!.Fotodaten);

        // The save reopens the file; the Google list stays bound, with its columns and no filter.
        w.Get<TabControl>("tabControl").SelectedTab = w.Get<TabPage>("contactTabPage");
        MainWindow.Pump(200);
        var grid = w.Get<DataGridView>("contactDGV");
        Assert.Equal((2, "2 Google Kontakte"), (grid.Rows.Count, w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text));
        Assert.Contains(grid.Columns.Cast<DataGridViewColumn>(), c => c.Visible && c.DataPropertyName == "Nachname");
    }

    [Fact]
    public void Backup_WritesTheContactsIntoADatabase()
    {
        using var w = Loaded();
        // Writes every loaded contact into a new database file. Group memberships become Gruppen
        // entries.
        w.Call("SaveGoogleContactsLocal", w.DbPath("Backup.adb"));

        using var backup = new AdressenDbContext(w.DbPath("Backup.adb"));
        var erikaLocal = backup.Adressen.Single(a => a.Vorname == "Erika");
        Assert.Equal("Musterstadt", erikaLocal.Ort);
        Assert.Equal(["Familie"], erikaLocal.Gruppen.Select(g => g.Name));
        Assert.Equal(2, backup.Adressen.Count());
    }

    /// <summary>With no local database the path is "", which net48's Path.GetDirectoryName rejects: the save dialog must open.</summary>
    [Fact]
    public void BackupAndSaveSelection_WithoutALocalDatabase_OpenTheirSaveDialog()
    {
        using var w = Loaded();
        foreach (string handler in new[] { "GooglebackupToolStripMenuItem_Click", "SaveSelectionToolStripMenuItem_Click" })
        {
            w.DialogTexts.Clear();
            // "Cancel" closes each dialog. A recorded text containing "File name" shows that a
            // file dialog opened rather than an error message.
            w.Answer("Cancel");
            w.Click(handler);
            Assert.Contains(w.DialogTexts, t => t.Contains("File name"));
        }
    }

    [Fact]
    public void Delete_RemovesTheContactAtGoogle()
    {
        using var w = Loaded();
        Select(w, "Erika");
        w.Answer("Ja");
        w.Click("DeleteTSButton_Click");

        // GetPersonJson returns null once the person no longer exists on the server.
        Assert.Null(server.GetPersonJson(erika));
        Assert.Equal(1, Contacts(w).Count);
    }

    [Fact]
    public void RemoveAuthentication_DeletesTheTokenFile()
    {
        using var w = Window();
        w.Answer("Ja");
        // "Ja" confirms removing the authentication.
        w.Click("AuthentMenuItem_Click");

        Assert.False(File.Exists(tokenFile));
    }

    [Fact]
    public void FritzMonitor_StartsWithTheWindow_RingPutsTheCallerOnTheButtonAndItsClickFindsHim()
    {
        // The window connects to the fixed call-monitor port 1012 (FritzBoxHost points at this machine).
        var box = new TcpListener(IPAddress.Loopback, 1012);
        // The listener starts before the window so the monitor's connection attempt finds it.
        box.Start();
        using var w = Window("""{"UpdateIndex":3,"FritzMonitorEnabled":true,"FritzBoxHost":"127.0.0.1","FritzMonitorPlaySound":false}""");
        try
        {
            w.Call("CreateNewDatabase", w.DbPath(), true);
            using (var db = new AdressenDbContext(w.DbPath()))
            {
                db.Adressen.Add(new Adresse { Nachname = "Anrufer", Telefon1 = "0221 99 88 77" });
                db.SaveChanges();
            }
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            // Accepting the window's connection gives the socket over which the call line is sent.
            var accept = box.AcceptTcpClientAsync();
            Until(() => accept.IsCompleted);
            using var client = accept.Result;
            var button = w.Get<ToolStripItem>("tsBtnFritzMonitor");
            // The button is shown once the monitor is connected.
            Until(() => button.Visible);

            // One call-monitor line with fields separated by semicolons, ending in CR LF. The
            // fourth field is the caller's number.
            var line = System.Text.Encoding.ASCII.GetBytes("15.12.26 22:00:00;RING;0;0221998877;555123;SIP0;\r\n");
            client.GetStream().Write(line, 0, line.Length);
            // The caller's number is kept in the button's Tag.
            Until(() => "0221998877".Equals(button.Tag));
            w.Click("TsBtnFritzMonitor_Click");

            // Clicking finds the address whose Telefon1 is the caller's number written with
            // spaces, and the list shows only that address. The Tag is cleared afterwards.
            Assert.Equal("Anrufer", Assert.IsType<Adresse>(Assert.Single(w.Addresses.List)).Nachname);
            Assert.Null(button.Tag);
        }
        finally
        {
            // The harness disposes the window without closing it, which would leave the monitor reconnecting.
            w.Get<FritzCallMonitor>("_fritzMonitor").Dispose();
            // The listener is stopped in the finally block too, so port 1012 is freed even when an
            // assertion fails.
            box.Stop();
        }
    }
}
