/*
 * Drives the main window through the MainWindow harness by calling its click handlers and private
 * methods by name, typing into controls and pumping messages. It checks groups, group filters,
 * linked documents, CSV export and import, and saving the shown addresses into a new database.
 * Modal dialogs are answered by WithDialog, which pauses the harness's own answer timer and runs a
 * timer of its own. Persistence is checked by disposing the window and opening a new one on the
 * same directory, or by reading the database file directly through AdressenDbContext. A new
 * database starts with one sample address, Mustermann, which several tests rely on.
 */
using System.Reflection;
using Adressen.cls;
using Adressen.frm;
using Microsoft.EntityFrameworkCore;

namespace Adressen.Tests;

/// <summary>
/// Groups, documents, CSV export/import and "Auswahl lokal speichern" through the main window.
/// </summary>
public class MainWindowDataTests
{
    /// <summary>
    /// Returns only a path; each MainWindow built on it uses the same directory, so a later window
    /// can reopen what an earlier one saved.
    /// </summary>
    private static string NewDir() => Path.Combine(Path.GetTempPath(), "adr-main-" + Guid.NewGuid().ToString("N"));

    /// <summary>
    /// Reads an instance field of any visibility by reflection; a wrong name fails with a
    /// NullReferenceException.
    /// </summary>
    private static T Field<T>(object owner, string name) =>
        (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public)!.GetValue(owner)!;

    /// <summary>
    /// Runs trigger while a dialog of type T is answered by answer; message boxes it opens get "OK".
    /// The harness's own answering pauses meanwhile.
    /// </summary>
    private static void WithDialog<T>(MainWindow w, Action<T> answer, Action trigger) where T : Form
    {
        // The harness timer is stopped so it cannot answer the dialog first; the finally block
        // restarts it even if trigger throws.
        var harnessTimer = Field<System.Windows.Forms.Timer>(w, "_answerTimer");
        harnessTimer.Stop();
        bool answered = false;
        using var timer = new System.Windows.Forms.Timer { Interval = 50 };
        timer.Tick += (_, _) =>
        {
            // Every 50 ms, looks at the topmost visible modal form other than the main window.
            var open = Application.OpenForms.Cast<Form>().LastOrDefault(f => f != w.Form && f.Visible && f.Modal);
            // Answered after the tick returns: a timer does not tick again while its own handler runs a modal loop.
            if (open is T dialog && !answered) { answered = true; dialog.BeginInvoke(new Action(() => answer(dialog))); }
            else if (open != null && open is not T)
                Controls(open).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") is "OK" or "Ja")?.PerformClick();
        };
        timer.Start();
        // Pump(300) gives the posted answer, and any message box it opens, time to run before the
        // timers stop; answered then proves that the dialog appeared.
        try { trigger(); MainWindow.Pump(300); }
        finally { timer.Stop(); harnessTimer.Start(); }
        Assert.True(answered, typeof(T).Name + " was not shown");
    }

    /// <summary>
    /// Returns every descendant of c depth-first, without c itself.
    /// </summary>
    private static IEnumerable<Control> Controls(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Controls(x)));

    private static Adresse Current(MainWindow w) => (Adresse)w.Addresses.Current!;

    private static void AddGroup(MainWindow w, string name)
    {
        // The group name goes into the combo box text, and TagButton_Click adds it to the current
        // address.
        w.Get<ComboBox>("tagComboBox").Text = name;
        w.Click("TagButton_Click");
    }

    private static void GroupFilter(MainWindow w, string? include, string? exclude, bool refine = false) =>
        WithDialog<FrmGroupFilter>(w, f =>
        {
            // IndexOf finds the item by its text; a name that is not in the list gives -1, and
            // SetItemChecked then throws.
            if (include != null) f.includeListBox.SetItemChecked(f.includeListBox.Items.IndexOf(include), true);
            if (exclude != null) f.excludeListBox.SetItemChecked(f.excludeListBox.Items.IndexOf(exclude), true);
            // The dialog's only check box chooses refining the shown list instead of filtering all
            // addresses.
            Controls(f).OfType<CheckBox>().Single().Checked = refine;
            Controls(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
        }, () => w.Click("GroupFilterToolStripMenuItem_Click"));

    private static string[] Chips(MainWindow w) => w.Get<FlowLayoutPanel>("flowLayoutPanel").Controls.OfType<TagControl>().Select(t => t.Text).ToArray();

    private static void Save(MainWindow w)
    {
        w.Click("SaveTSButton_Click");
        // A trailing * in the title marks unsaved changes; if the check fails, the message lists
        // the texts of any dialogs that were shown.
        Assert.False(w.Form.Text.EndsWith("*"), string.Join(";", w.DialogTexts));
    }

    /// <summary>A new address beside the sample record, made as the user makes one.</summary>
    private static void AddAddress(MainWindow w, string name = "Zimmermann")
    {
        w.Click("NewTSButton_Click");
        w.Type("tbNachname", name);
        // Moving focus away from the surname box and pumping messages lets the typed name be
        // handled before the test continues.
        w.Get<Control>("tbVorname").Focus();
        MainWindow.Pump();
    }

    [Fact]
    public void GroupTag_AddedAndRemovedByItsChip_IsSavedAndReopened()
    {
        string dir = NewDir();
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            AddGroup(w, "Familie");
            Assert.Equal(["Familie"], Chips(w));
            Assert.EndsWith("*", w.Form.Text);
            Save(w);
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            Assert.Equal(["Familie"], Current(w).Gruppen.Select(g => g.Name));
            Assert.Equal(["Familie"], Chips(w));

            var chip = w.Get<FlowLayoutPanel>("flowLayoutPanel").Controls.OfType<TagControl>().Single();
            // The click goes to the middle of CloseBounds; with bounds at X 40, Y 2, width 12 and
            // height 12, it lands at (46, 8). OnMouseClick is protected, so it is invoked by
            // reflection.
            var close = chip.CloseBounds;
            typeof(Control).GetMethod("OnMouseClick", BindingFlags.Instance | BindingFlags.NonPublic)!
                .Invoke(chip, [new MouseEventArgs(MouseButtons.Left, 1, close.X + close.Width / 2, close.Y + close.Height / 2, 0)]);
            MainWindow.Pump();
            Assert.Empty(Chips(w));
            Save(w);
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            Assert.Empty(Current(w).Gruppen);
        }
    }

    [Fact]
    public void GroupFilter_IncludingAGroup_ShowsOnlyItsMembers()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        AddGroup(w, "Familie");
        AddAddress(w);
        // The sample address, which now has Familie, plus the new address with no group.
        Assert.Equal(2, w.Addresses.Count);

        GroupFilter(w, "Familie", null);

        // Only the sample address carries Familie, and the status label shows 1 shown of 2.
        Assert.Equal(["Mustermann"], w.Addresses.Cast<Adresse>().Select(a => a.Nachname));
        Assert.Equal("1/2 Adressen (mit Gruppenfilter)", w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text);
        Assert.True(w.Get<ToolStripMenuItem>("filterRemoveToolStripMenuItem").Visible);
    }

    [Fact]
    public void GroupTag_ReusesAGroupIgnoringCase_AndStoresAnAsteriskAsStar()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        AddGroup(w, "Familie");
        AddAddress(w);
        // Both other spellings match the existing Familie and add no new group; * is stored as ★.
        AddGroup(w, "familie");
        AddGroup(w, "FAMILIE");
        AddGroup(w, "*");
        Assert.Equal(["Familie", "★"], Chips(w));
        Save(w);

        using var saved = new AdressenDbContext(w.DbPath());
        // Ordinal order puts Familie before ★, because F (U+0046) sorts before U+2605.
        Assert.Equal(["Familie", "★"], saved.Gruppen.Local.Select(g => g.Name).OrderBy(n => n, StringComparer.Ordinal));
        Assert.Equal(["Familie", "★"], saved.Adressen.Local.Single(a => a.Nachname == "Zimmermann").Gruppen.Select(g => g.Name).OrderBy(n => n, StringComparer.Ordinal));
    }

    [Fact]
    public void GroupFilter_Refinement_FiltersOnlyTheShownAddresses()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        AddGroup(w, "Familie");
        AddGroup(w, "Verein");
        AddAddress(w);
        // Zimmermann gets Familie only, Adler gets no group, and the sample address has both
        // groups.
        AddGroup(w, "Familie");
        AddAddress(w, "Adler");
        GroupFilter(w, "Familie", null);
        Assert.Equal(2, w.Addresses.Count);

        // Refining the two Familie members by excluding Verein leaves only Zimmermann.
        GroupFilter(w, null, "Verein", refine: true);
        Assert.Equal(["Zimmermann"], w.Addresses.Cast<Adresse>().Select(a => a.Nachname));
        Assert.Equal("1/2 Adressen (mit kombiniertem Gruppenfilter)", w.Get<ToolStripStatusLabel>("toolStripStatusLabel").Text);

        // A filter with nothing checked shows all three addresses again and hides the
        // remove-filter item.
        GroupFilter(w, null, null);
        Assert.Equal(3, w.Addresses.Count);
        Assert.False(w.Get<ToolStripMenuItem>("filterRemoveToolStripMenuItem").Visible);
    }

    [Fact]
    public void ManageGroups_RenameAndDelete_AreSavedAndReopened()
    {
        string dir = NewDir();
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            AddGroup(w, "Familie");
            AddGroup(w, "Verein");
            Save(w);

            WithDialog<FrmGroupsEdit>(w, f =>
            {
                foreach (DataGridViewRow row in f.groupsDataGridView.Rows)
                {
                    // Rows are matched by the original name held in their Tag. Column 0 holds the
                    // name, and the flag in column 2, set for Verein, removes that group, as the
                    // reopen confirms.
                    if ((string)row.Tag == "Familie") row.Cells[0].Value = "Verwandte";
                    if ((string)row.Tag == "Verein") row.Cells[2].Value = true;
                }
                Controls(f).OfType<Button>().Single(b => b.Text == "OK").PerformClick();
            }, () => w.Click("ManageGroupsToolStripMenuItem_Click"));

            Assert.Equal(["Verwandte"], Chips(w));
            Assert.True(w.Get<ToolStripButton>("deleteTSButton").Enabled);
            Save(w);
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            Assert.Equal(["Verwandte"], w.Context.Gruppen.Local.Select(g => g.Name));
            Assert.Equal(["Verwandte"], Current(w).Gruppen.Select(g => g.Name));
        }
    }

    [Fact]
    public void Document_AddedAndRemoved_IsSavedAndReopened()
    {
        string dir = NewDir();
        Directory.CreateDirectory(dir);
        string letter = Path.Combine(dir, "Brief.txt");
        File.WriteAllText(letter, "Hallo");
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            // What DokuPlusTSButton_Click does once the file dialog returned the file.
            w.Call("Add2dokuListView", new FileInfo(letter), false);
            w.Call("SyncDocumentsToEntity");
            // The same file again, in other case, is not linked twice.
            w.Call("Add2dokuListView", new FileInfo(letter.Replace("Brief", "BRIEF")), false);
            w.Call("SyncDocumentsToEntity");
            Assert.Single(Current(w).Dokumente);
            Assert.EndsWith("*", w.Form.Text);
            Save(w);
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            w.Get<TabControl>("tabulation").SelectedTab = w.Get<TabPage>("tabPageDoku");
            var list = w.Get<ListView>("dokuListView");
            Assert.Equal([letter], list.Items.Cast<ListViewItem>().Select(i => i.Text));
            list.Items[0].Selected = true;
            MainWindow.LogXdgOpen();
            w.Click("DokuShowTSButton_Click");
            // The xdg-open log must contain a line equal to the document's full path.
            Assert.NotNull(MainWindow.XdgOpened(line => line == letter));
            w.Click("DokuMinusTSButton_Click");
            Assert.Empty(list.Items);
            Save(w);
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            Assert.Empty(Current(w).Dokumente);
            Assert.Empty(w.Get<ListView>("dokuListView").Items);

            // Linked while the search box hides the other link: both stay, and clearing the search shows both.
            w.Get<TabControl>("tabulation").SelectedTab = w.Get<TabPage>("tabPageDoku");
            w.Call("Add2dokuListView", new FileInfo(letter), false);
            w.Call("SyncDocumentsToEntity");
            w.Type("searchTextBox", "Notiz");
            w.Call("Add2dokuListView", new FileInfo(Path.Combine(dir, "Notiz.txt")), false);
            w.Call("SyncDocumentsToEntity");
            w.Type("searchTextBox", "");
            Assert.Equal((2, 2), (Current(w).Dokumente.Count, w.Get<ListView>("dokuListView").Items.Count));
        }
    }

    [Fact]
    public void CsvExport_ThenImportIntoANewDatabase_OpensTheSameAddress()
    {
        using var w = new MainWindow();
        w.OpenNewDatabase();
        AddGroup(w, "Familie");
        AddGroup(w, "Verein");
        // The notes contain quotes, a semicolon and a line break, so the CSV has to quote and
        // escape them for the round trip to work.
        Current(w).Notizen = "Er sagt \"Hallo\"; dann\ngeht er.";
        string csv = w.DbPath("Export.csv"), target = w.DbPath("Import.adb");
        // Writes the shown addresses to Export.csv next to the database.
        w.Call("WriteAddressCsvAsync", csv, w.Addresses.OfType<Adresse>().ToList(), null);
        Save(w);

        WithDialog<FrmImportCsv>(w, f =>
        {
            f.LoadFile(csv);
            Field<RadioButton>(f, "newDbRadioButton").Checked = true;
            Field<TextBox>(f, "newDbTextBox").Text = target;
            // Imports into a new database file; afterwards the window has that file open, as its
            // title shows.
            Field<Button>(f, "importButton").PerformClick();
        }, () => w.Click("ImportToolStripMenuItem_Click"));

        Assert.Contains("Import.adb", w.Form.Text);
        var imported = w.Context.Adressen.Local.Single();
        // The sample address's name and birthday, and the notes, must come back unchanged.
        Assert.Equal(("Mustermann", "Max", new DateOnly(1995, 3, 6), "Er sagt \"Hallo\"; dann\ngeht er."),
            (imported.Nachname, imported.Vorname, imported.Geburtstag!.Value, imported.Notizen));
        Assert.Equal(["Familie", "Verein"], imported.Gruppen.Select(g => g.Name).OrderBy(n => n, StringComparer.Ordinal));
    }

    [Fact]
    public void SaveSelection_OfAFilteredList_HoldsExactlyTheShownAddressesWithGroupsAndPhoto()
    {
        string dir = NewDir();
        byte[] photo = [1, 2, 3, 4];
        using (var w = new MainWindow(dir))
        {
            w.OpenNewDatabase();
            AddGroup(w, "Familie");
            // The sample address gets Familie and a photo; Zimmermann gets Verein only.
            Current(w).Foto = new Foto { Fotodaten = photo };
            AddAddress(w);
            AddGroup(w, "Verein");
            Save(w);
        }
        using (var w = new MainWindow(dir))
        {
            w.Call("ConnectSQLDatabaseAsync", w.DbPath());
            GroupFilter(w, "Familie", null);
            Assert.Equal(1, w.Addresses.Count);

            // The handler's work after its save dialog: photos of the shown addresses loaded, then the copy.
            string target = w.DbPath("Auswahl.adb");
            var ids = w.Addresses.Cast<Adresse>().Select(a => a.Id).ToList();
            w.Context.Adressen.Where(a => ids.Contains(a.Id)).Include(a => a.Foto).Load();
            // The schema is created first, and then only the filtered address is copied, with its
            // groups and photo.
            w.Call("CreateDatabaseWithSchemaFrom", target, w.Context);
            w.Call("CopyShownAddressesTo", target, w.Context);

            using var copy = new AdressenDbContext(target);
            var saved = copy.Adressen.Local.Single();
            Assert.Equal("Mustermann", saved.Nachname);
            Assert.Equal(["Familie"], saved.Gruppen.Select(g => g.Name));
            // Verein belongs only to the address that was filtered out, so the copy holds Familie
            // alone.
            Assert.Equal(["Familie"], copy.Gruppen.Local.Select(g => g.Name));
            // The photo is loaded explicitly before its bytes are compared.
            copy.Entry(saved).Reference(a => a.Foto).Load();
            Assert.Equal(photo, saved.Foto?.Fotodaten);
        }
    }
}
