/*
 * Drives the main window through its private handlers against a fresh SQLite file of four
 * addresses, then checks what the grid, the detail boxes, the title and the status bar show.
 * BuildDatabase creates the file with the window's own CreateNewDatabase and seeds it through EF
 * Core. It then back-dates LastModified with raw SQL and clears the connection pool, so the window
 * can open the file. The handlers finish asynchronously, so the tests call Until or Search to pump
 * the message loop until the grid reaches the expected count, and only then assert. Shown reads
 * the grid rows, so it reflects any active filter or search. Each dialog is answered through
 * w.Answer before the click that raises it.
 */
using Microsoft.EntityFrameworkCore;

namespace Adressen.Tests;

public class MainWindowEditTests
{
    /// <summary>
    /// Four addresses: "Alpha" has every field, a photo, a letter and was changed today; "Beta" only a
    /// name (changed 3 days ago); "Gamma" a post-box address, Telefon2 and Mail2 (20 days ago); "Delta"
    /// nothing (60 days ago).
    /// </summary>
    private static string BuildDatabase(MainWindow w, string name = "Vier.adb")
    {
        string path = w.DbPath(name);
        // The file gets its schema from the window's own CreateNewDatabase, so the seeded rows fit
        // what the window later opens.
        w.Call("CreateNewDatabase", path, false);
        using (var context = new AdressenDbContext(path))
        {
            context.Adressen.AddRange(
                new Adresse
                {
                    Nachname = "Alpha", Vorname = "Anna", Firma = "Alpha GmbH", Strasse = "Weg 1", PLZ = "50667", Ort = "Köln",
                    Mail1 = "anna@alpha.de", Telefon1 = "0221 1", Mobil = "0170 1", Fax = "0221 2", Internet = "alpha.de",
                    Geburtstag = new DateOnly(1980, 1, 2), Foto = new Foto { Fotodaten = Png() },
                    Dokumente = [new Dokument { Dateipfad = "/tmp/brief.odt" }]
                },
                new Adresse { Nachname = "Beta", Vorname = "Bernd" },
                new Adresse { Nachname = "Gamma", Postfach = "12 34", PLZ = "80331", Ort = "München", Telefon2 = "089 3", Mail2 = "g@gamma.de" },
                new Adresse { Nachname = "Delta" });
            // SaveChanges must run first: the rows only exist in the table after it, so the UPDATE
            // statements below can find them by Nachname.
            context.SaveChanges();
            // Raw SQL writes the back-dated LastModified straight to the table and leaves Alpha
            // untouched. The ages 0, 3, 20 and 60 days give 1, 2 and 3 matches for the today,
            // last-7-days and last-30-days filters.
            foreach (var (who, days) in new[] { ("Beta", 3), ("Gamma", 20), ("Delta", 60) })
                context.Database.ExecuteSqlRaw("UPDATE Adressen SET LastModified = {0} WHERE Nachname = {1}", DateTime.UtcNow.AddDays(-days), who);
        }
        // Pooled connections can keep the file open after the context is disposed. Clearing them
        // lets the window open, switch or reopen it.
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools();
        return path;
    }

    /// <summary>
    /// A 2×2 bitmap encoded as PNG gives photo bytes that are not empty and that a real image
    /// decoder accepts.
    /// </summary>
    private static byte[] Png()
    {
        using var bitmap = new Bitmap(2, 2);
        using var stream = new MemoryStream();
        bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
        return stream.ToArray();
    }

    /// <summary>
    /// Skips the grid's placeholder row for new entries and reads Nachname from each bound Adresse,
    /// in grid order. Tests sort the result wherever order does not matter.
    /// </summary>
    private static List<string> Shown(MainWindow w)
        => w.AddressGrid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).Select(r => ((Adresse)r.DataBoundItem).Nachname!).ToList();

    private static void Open(MainWindow w, string path)
    {
        // The call only starts the connection. The fixed pump afterwards gives the async load time
        // to bind the grid and fill the detail panel.
        w.Call("ConnectSQLDatabaseAsync", path);
        MainWindow.Pump(300);
    }

    /// <summary>Async handlers finish later on a busy machine: pumps until <paramref name="done"/> (at most 10 s).</summary>
    private static void Until(Func<bool> done)
    {
        // On timeout the loop just ends without failing. The assertion that follows then reports
        // the wrong state.
        var until = DateTime.Now.AddSeconds(10);
        while (!done() && DateTime.Now < until) MainWindow.Pump(20);
        // The extra pump lets work that runs after the count changes, such as updating the detail
        // boxes, settle before assertions.
        MainWindow.Pump(100);
    }

    private static void Search(MainWindow w, string text, int expected)
    {
        var box = w.Get<ToolStripTextBox>("searchTSTextBox");
        // The box gets focus and a pump before its text changes, as it would when a user types.
        box.Focus();
        MainWindow.Pump();
        box.Text = text;
        // Filtering runs asynchronously, so the wait ends when the grid shows the expected number
        // of rows.
        Until(() => Shown(w).Count == expected);
    }

    [Fact]
    public void OpenDatabase_ShowsItsAddresses_AndF12OrTheRecentMenuSwitches()
    {
        using var w = new MainWindow();
        string four = BuildDatabase(w);
        Open(w, four);
        // Four rows, and the status label below reads "4 Adressen" because no filter is active.
        Assert.Equal(["Alpha", "Beta", "Delta", "Gamma"], Shown(w).OrderBy(n => n));
        Assert.Equal("Alpha", w.Get<TextBox>("tbNachname").Text);
        Assert.True(w.Get<ToolStripButton>("delPictboxToolStripButton").Enabled); // its photo is shown
        Assert.Contains("Vier.adb", w.Form.Text);
        Assert.Equal("4 Adressen", w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text);

        w.OpenNewDatabase();
        // The newly created database holds a single address.
        Assert.Equal(["Mustermann"], Shown(w));
        // Passing the path of the file just opened switches back to the one before it, so the four
        // addresses and the Vier.adb title return.
        w.Call("HandleSwitchDatabaseAsync", w.DbPath());
        MainWindow.Pump(300);
        Assert.Equal(4, Shown(w).Count);
        Assert.Contains("Vier.adb", w.Form.Text);

        // The recent list is filled when the drop-down opens, and each item is labelled with a
        // full file path.
        w.Call("RecentToolStripMenuItem_DropDownOpening", null, EventArgs.Empty);
        var recent = w.Get<ToolStripMenuItem>("recentToolStripMenuItem").DropDownItems.Cast<ToolStripItem>();
        recent.Single(i => i.Text == w.DbPath()).PerformClick();
        MainWindow.Pump(400);
        Assert.Equal(["Mustermann"], Shown(w));
    }

    [Fact]
    public void Delete_ThenRejectChanges_BringsTheAddressBack()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        // Position needs an index in the binding source, which can differ from the grid's row
        // index once sorted or filtered.
        w.Addresses.Position = w.Addresses.IndexOf(w.Addresses.Cast<Adresse>().Single(a => a.Nachname == "Beta"));
        MainWindow.Pump(300);

        w.Answer("Ja");
        w.Click("DeleteTSButton_Click");
        Until(() => Shown(w).Count == 3);
        Assert.DoesNotContain("Beta", Shown(w));
        Assert.Equal(3, Shown(w).Count);
        // A trailing "*" in the title marks unsaved changes.
        Assert.EndsWith("*", w.Form.Text);
        var marked = (Adresse)w.AddressGrid.CurrentRow!.DataBoundItem; // the panel shows the row the grid marks
        Assert.Equal((marked.Nachname, marked.Nachname), (((Adresse)w.Addresses.Current).Nachname, w.Get<TextBox>("tbNachname").Text));
        // The last-modified label shows the UTC stamp converted to local time, formatted as
        // day.month.year hours:minutes.
        Assert.Equal(marked.LastModified!.Value.ToLocalTime().ToString("d.M.yyyy HH:mm"), w.Get<Label>("labelLastMod").Text);

        w.Answer("Änderungen verwerfen");
        w.Click("RejectChangesToolStripMenuItem_Click");
        Until(() => Shown(w).Count == 4);
        Assert.Contains("Beta", Shown(w));
        Assert.Equal(4, Shown(w).Count);
        Assert.False(w.Form.Text.EndsWith("*"));
        // After rejecting, the change tracker holds no added, modified or deleted entries.
        Assert.DoesNotContain(w.Context.ChangeTracker.Entries(), e => e.State != EntityState.Unchanged);
        // The delete button is enabled again once the rejected delete has brought Beta back.
        Assert.True(w.Get<ToolStripButton>("deleteTSButton").Enabled);
    }

    [Fact]
    public void GlobalSearch_ShowsOnlyMatches_AndClearingShowsAll()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        w.Addresses.Position = 3; // a row past the end of the one-row result
        MainWindow.Pump(200);

        // Lower-case "köln" finds Alpha's Ort "Köln", so the match ignores case. The current row
        // moves from index 3 onto the single result.
        Search(w, "köln", 1);
        Assert.Equal(["Alpha"], Shown(w));
        Assert.Equal("Alpha", w.Get<TextBox>("tbNachname").Text);

        Search(w, "xyzzy", 0); // no record: empty boxes; removing the filter shows the first row's own details
        Assert.Equal("", w.Get<TextBox>("tbNachname").Text);
        // Removing the filter rebinds all four rows, and the label proves the panel shows the
        // first row's data rather than staying empty.
        w.Click("FilterRemoveToolStripMenuItem_Click");
        Until(() => Shown(w).Count == 4);
        Assert.NotEqual("", w.Get<Label>("labelLastMod").Text);

        Search(w, "de m", 2);
        Assert.Equal(["Alpha", "Gamma"], Shown(w).OrderBy(n => n));

        Search(w, "a", 4); // every row matches: a copy is shown, which the empty search replaces by the tracked list
        Search(w, "", 4);
        Assert.Equal(4, Shown(w).Count);
        // The swap back to the tracked list can finish after the count already matches, so it is
        // polled on its own.
        Until(() => w.Addresses.DataSource is System.ComponentModel.IBindingList);
        Assert.IsAssignableFrom<System.ComponentModel.IBindingList>(w.Addresses.DataSource);

        w.Addresses.Position = 3; // the advanced search, too, from a row past its result
        MainWindow.Pump(200);
        // A single condition on Nachname with lower-case "beta" finds Beta. The trailing false is
        // passed through as given.
        w.Call("ApplyAdvancedSearch", new AdvancedSearchCriteria { Conditions = [new("Nachname", "beta")] }, false);
        Until(() => Shown(w).Count == 1);
        Assert.Equal("Beta", w.Get<TextBox>("tbNachname").Text);
    }

    [Fact]
    public void FilterRemoved_WithTheCursorInABox_ChangesNoAddress()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        var before = Shown(w);
        // Seed check: Alpha has Mail1 and Gamma has Mail2, so only Beta and Delta lack mail.
        w.Click("MailMinusFilterToolStripMenuItem_Click"); // Beta and Delta, the first list row is not among them
        Until(() => Shown(w).Count == 2);
        // The cursor in the Nachname box would write its text back into the bound record if
        // leaving the box did so on rebinding.
        w.Get<TextBox>("tbNachname").Focus();
        MainWindow.Pump();

        w.Click("FilterRemoveToolStripMenuItem_Click");
        Until(() => Shown(w).Count == 4);
        Assert.Equal(before, Shown(w));
        // No "*" in the title means removing the filter changed no record.
        Assert.False(w.Form.Text.EndsWith("*"));
    }

    /// <summary>
    /// Counts follow from the seed. For example, phone plus gives 2 (Alpha's Telefon1, Gamma's
    /// Telefon2), complete address plus gives 2 (Alpha's street, Gamma's post box), and birthday
    /// and company plus each give 1, both from Alpha alone.
    /// </summary>
    [Theory]
    [InlineData("AdressenMitBriefToolStripMenuItem_Click", 1)]
    [InlineData("AdressenOhneBriefToolStripMenuItem_Click", 3)]
    [InlineData("PhotoPlusFilterToolStripMenuItem_Click", 1)]
    [InlineData("PhotoMinusFilterToolStripMenuItem_Click", 3)]
    [InlineData("MailPlusFilterToolStripMenuItem_Click", 2)]
    [InlineData("MailMinusFilterToolStripMenuItem_Click", 2)]
    [InlineData("TelephonePlusFilterToolStripMenuItem_Click", 2)]
    [InlineData("TelephoneMinusFilterToolStripMenuItem_Click", 2)]
    [InlineData("MobilePlusFilterToolStripMenuItem_Click", 1)]
    [InlineData("MobileMinusFilterToolStripMenuItem_Click", 3)]
    [InlineData("FaxPlusFilterToolStripMenuItem_Click", 1)]
    [InlineData("FaxMinusFilterToolStripMenuItem_Click", 3)]
    [InlineData("InternetPlusToolStripMenuItem_Click", 1)]
    [InlineData("InternetMinusToolStripMenuItem_Click", 3)]
    [InlineData("CompanyPlusFilterToolStripMenuItem_Click", 1)]
    [InlineData("CompanyMinusFilterToolStripMenuItem_Click", 3)]
    [InlineData("DatePlusFilterMenuItem_Click", 1)]
    [InlineData("DateMinusFilterMenuItem_Click", 3)]
    [InlineData("AddressCompletePlusToolStripMenuItem_Click", 2)]
    [InlineData("AddressCompleteMinusToolStripMenuItem_Click", 2)]
    [InlineData("TodayModifiedToolStripMenuItem_Click", 1)]
    [InlineData("ModifiedLast7DaysToolStripMenuItem_Click", 2)]
    [InlineData("ModifiedLast30DaysToolStripMenuItem_Click", 3)]
    public void FilterMenu_ShowsOnlyMatches_AndRemovingTheFilterShowsAll(string handler, int expected)
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));

        w.Click(handler);
        Until(() => Shown(w).Count == expected);
        Assert.Equal(expected, Shown(w).Count);
        // While filtered, the status label reads "matches/total Adressen (" followed by further
        // text.
        Assert.StartsWith($"{expected}/4 Adressen (", w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text);
        Assert.True(w.Get<ToolStripMenuItem>("filterRemoveToolStripMenuItem").Visible);
        Assert.Equal(Shown(w)[0], w.Get<TextBox>("tbNachname").Text);
        var current = w.Addresses.Current;

        w.Click("FilterRemoveToolStripMenuItem_Click");
        Until(() => Shown(w).Count == 4);
        Assert.Equal(4, Shown(w).Count);
        Assert.False(w.Get<ToolStripMenuItem>("filterRemoveToolStripMenuItem").Visible);
        Assert.Equal("4 Adressen", w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text);
        // The record that was current under the filter stays current, as the same object, once the
        // filter is removed.
        Assert.Same(current, w.Addresses.Current);
        Assert.Equal(((Adresse)current).Nachname, w.Get<TextBox>("tbNachname").Text);
    }

    [Fact]
    public void Duplicate_IsSavedAsANewRow_WithItsPhoto()
    {
        using var w = new MainWindow();
        string path = BuildDatabase(w);
        Open(w, path);
        w.Addresses.Position = w.Addresses.IndexOf(w.Addresses.Cast<Adresse>().Single(a => a.Nachname == "Alpha"));
        MainWindow.Pump(300);

        w.Click("CopyTSButton_Click");
        // The copy appears at once as a fifth row, before any save.
        Until(() => Shown(w).Count == 5);
        Assert.Equal("5 Adressen", w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text);
        Assert.Equal(2, Shown(w).Count(n => n == "Alpha"));
        var copy = (Adresse)w.Addresses.Current;
        // Id 0 means the copy has not yet been inserted into the database.
        Assert.Equal(0, copy.Id);
        Assert.EndsWith("*", w.Form.Text);

        w.Click("SaveTSButton_Click");
        Until(() => !w.Form.Text.EndsWith("*"));
        // On failure, the message lists every dialog text the window showed.
        Assert.False(w.Form.Text.EndsWith("*"), string.Join(";", w.DialogTexts));
        using var context = new AdressenDbContext(path);
        // A separate context reads back from the file what the window saved.
        var rows = context.Adressen.Include(a => a.Foto).Where(a => a.Nachname == "Alpha").ToList();
        Assert.Equal(2, rows.Select(a => a.Id).Distinct().Count());
        // The copy stores its own Foto row with the same bytes as the original.
        Assert.Equal(rows[0].Foto!.Fotodaten, rows[1].Foto!.Fotodaten);
        Assert.NotEmpty(rows[1].Foto!.Fotodaten);
        Assert.All(rows, a => Assert.Equal("Köln", a.Ort));
    }

    [Fact]
    public void PhotoCopiedAndPastedIntoAnotherAddress_IsSavedWithIt()
    {
        using var w = new MainWindow();
        string path = BuildDatabase(w);
        Open(w, path);
        // Copies the photo of the current address, Alpha, which is first after opening.
        w.Click("CopyToolStripMenuItem_Click");
        w.Addresses.Position = w.Addresses.IndexOf(w.Addresses.Cast<Adresse>().Single(a => a.Nachname == "Beta"));
        MainWindow.Pump(300);

        w.Click("PasteToolStripMenuItem_Click");
        // Pasting the photo alone already marks the window as unsaved.
        Assert.EndsWith("*", w.Form.Text);
        w.Click("SaveTSButton_Click");
        Until(() => !w.Form.Text.EndsWith("*"));
        using var context = new AdressenDbContext(path);
        Assert.NotEmpty(context.Adressen.Include(a => a.Foto).Single(a => a.Nachname == "Beta").Foto!.Fotodaten);
    }

    [Fact]
    public void OpenAFileThatIsNoDatabase_KeepsTheOpenOne_AndCleansTheRecentList()
    {
        using var w = new MainWindow();
        string four = BuildDatabase(w), broken = w.DbPath("Kaputt.adb");
        Open(w, four);
        // Plain text with the database extension, so the open attempt fails when the file is read
        // as a database.
        File.WriteAllText(broken, "keine Datenbank");
        var settings = w.Get<AppSettings>("_settings");
        // Added by hand so the test can check that the failed open removes it again.
        settings.RecentFiles.Add(broken);

        w.Answer("Ja");
        Open(w, broken);
        // DialogTexts collects every message the window showed.
        Assert.Contains(w.DialogTexts, t => t.Contains("keine gültige Datenbankdatei"));
        Assert.DoesNotContain(broken, settings.RecentFiles);
        // The database that was already open stays in the recent list.
        Assert.Contains(four, settings.RecentFiles);
        Assert.Equal(4, Shown(w).Count);
        Assert.Contains("Vier.adb", w.Form.Text);
    }

    [Fact]
    public void OpenAnOutdatedFile_DeclinedLeavesNoneShown_AcceptedIsUpgradedThoughEmpty()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        string old = w.DbPath("Alt.adb");
        w.Call("CreateNewDatabase", old, false);
        using (var context = new AdressenDbContext(old))
        {
            // Without the Contact table and with user_version 4, the file looks like an older
            // schema.
            context.Database.ExecuteSqlRaw("DROP TABLE Contact");
            context.Database.ExecuteSqlRaw("PRAGMA user_version = 4");
        }
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools();

        // "Nein" declines the prompt for this outdated file.
        w.Answer("Nein");
        Open(w, old);
        // The grid is already empty when the prompt comes, so the four addresses are gone even
        // though the old file was not loaded.
        Assert.Empty(Shown(w)); // the open file's context was already given up

        // "Ja" accepts the prompt, and the opened file then contains the Contact table again.
        w.Answer("Ja");
        Open(w, old);
        Assert.Contains("Contact", w.Context.Database.GetTableNames());
    }

    [Fact]
    public void DeleteFromASearchResult_IsRejectedLikeAnyDelete()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        Search(w, "bernd", 1);
        Assert.Equal(["Beta"], Shown(w));

        w.Answer("Ja");
        w.Click("DeleteTSButton_Click");
        // The search result held only Beta, so deleting it leaves an empty grid.
        Until(() => Shown(w).Count == 0);
        // Clearing the search shows the other three. The deleted address stays hidden until the
        // change is rejected.
        Search(w, "", 3);
        Assert.Equal(["Alpha", "Delta", "Gamma"], Shown(w).OrderBy(n => n));

        w.Answer("Änderungen verwerfen");
        w.Click("RejectChangesToolStripMenuItem_Click");
        Until(() => Shown(w).Count == 4);
        Assert.Equal(4, Shown(w).Count);
    }

    [Fact]
    public void Closing_WithTheOfferToStopAsking_SavesWhenChosen()
    {
        // The settings come in as JSON. NeverAskForSave is set, so the closing prompt offers to
        // stop asking.
        using var w = new MainWindow(settingsJson: """{"UpdateIndex":3,"NeverAskForSave":true}""");
        string path = BuildDatabase(w);
        Open(w, path);
        w.Type("tbNachname", "Omega");
        // Two labels answer two dialogs in turn, the closing prompt and then the save choice.
        w.Answer("Änderungen speichern", "Speichern");
        w.Form.Close();
        // The save runs during closing, so the long pump lets it finish before the file is read.
        MainWindow.Pump(1000);
        using var context = new AdressenDbContext(path);
        Assert.Contains(context.Adressen, a => a.Nachname == "Omega");
    }

    [Fact]
    public void DeletingANewUnsavedAddress_LeavesNothingToSave()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        w.Click("NewTSButton_Click");
        Until(() => Shown(w).Count == 5);
        w.Type("tbNachname", "Epsilon");
        Assert.EndsWith("*", w.Form.Text);

        w.Answer("Ja");
        w.Click("DeleteTSButton_Click");
        // Deleting the added, unsaved row takes the grid back to the four stored addresses.
        Until(() => Shown(w).Count == 4);
        Assert.Equal(4, Shown(w).Count);
        Assert.False(w.Form.Text.EndsWith("*"));
        // The new entry is not just marked deleted. The change tracker keeps no entry for it at
        // all.
        Assert.DoesNotContain(w.Context.ChangeTracker.Entries(), e => e.State != EntityState.Unchanged);
    }

    [Fact]
    public void OpenAnotherDatabase_ShowsItsBirthday_WithTheRecordButtonsAndNeuOn()
    {
        using var w = new MainWindow();
        string four = BuildDatabase(w), empty = w.DbPath("Leer.adb");
        w.Call("CreateNewDatabase", empty, false);
        Open(w, empty);
        // An empty database lets the user add rows directly in the grid.
        Assert.True(w.AddressGrid.AllowUserToAddRows);

        Open(w, four);
        Assert.Equal("Alpha", w.Get<TextBox>("tbNachname").Text);
        // The birthday box shows the DateOnly from the seed, padded as day.month.year.
        Assert.Equal("02.01.1980", w.Get<MaskedTextBox>("maskedTextBox").Text);
        Assert.True(w.Get<ToolStripButton>("copyTSButton").Enabled);
        Assert.True(w.Get<ToolStripButton>("newTSButton").Enabled);
        // Once a database with addresses is open, adding rows in the grid is turned off again.
        Assert.False(w.AddressGrid.AllowUserToAddRows);
    }

    [Fact]
    public void RightClickOnARow_OpensTheRowMenuForIt_AndShiftF10ForTheCurrentRow()
    {
        using var w = new MainWindow();
        Open(w, BuildDatabase(w));
        var grid = w.AddressGrid;
        var menu = w.Get<ContextMenuStrip>("contextDgvMenu");
        int row = grid.Rows.Cast<DataGridViewRow>().Single(r => ((Adresse)r.DataBoundItem).Nachname == "Gamma").Index;
        // The cell rectangle gives client coordinates, and the offset of 2 puts the click inside
        // Gamma's Ort cell.
        var cell = grid.GetCellDisplayRectangle(grid.Columns["Ort"]!.Index, row, false);

        Raise(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Right, 1, cell.X + 2, cell.Y + 2, 0));
        Assert.True(menu.Visible);
        // Right-clicking moves the current record to the clicked row before the menu opens.
        Assert.Equal("Gamma", ((Adresse)w.Addresses.Current!).Nachname);
        Clipboard.Clear();
        w.Get<ToolStripMenuItem>("copyCellToolStripMenuItem").PerformClick();
        // Copy cell copies the value of the clicked cell, not the whole row.
        Assert.Equal("München", Clipboard.GetText());
        menu.Close();

        // Shift+F10 opens the same menu for the row that is already current.
        Raise(grid, "OnKeyDown", new KeyEventArgs(Keys.Shift | Keys.F10));
        Assert.True(menu.Visible);
        menu.Close();
    }

    /// <summary>Mouse and key input as the grid gets it from the window system.</summary>
    private static void Raise(Control control, string method, EventArgs e)
    {
        // OnMouseDown and OnKeyDown are protected members of Control, so they are found by
        // reflection and called with the event args. The pump lets the menu show.
        typeof(Control).GetMethod(method, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)!.Invoke(control, [e]);
        MainWindow.Pump(200);
    }
}
