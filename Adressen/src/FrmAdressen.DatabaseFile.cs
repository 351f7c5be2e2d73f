/*
 * Opens, creates, saves, closes, switches and exports the SQLite address files behind the main
 * window, and also styles the grids for dark or light mode and builds the special-character menu.
 * Most open paths (menu, recent list, database switch, new file, saved selection) first call
 * SaveSQLDatabaseAsync(true) and then ConnectSQLDatabaseAsync. ConnectSQLDatabaseAsync checks the
 * file, can back it up and migrate it, binds addressBSource and contactBSource to the context's
 * local lists and restores the stored column state. The form fields _context, _databaseFilePath,
 * _settings and _currentDbVersion are shared by all these methods. _context is disposed and
 * replaced whenever another file is connected, and CloseDatabaseConnection unbinds the grids
 * before it disposes the context.
 */
using System.ComponentModel;
using System.Globalization;
using System.Text;
using Adressen.cls;
using Adressen.frm;
using Adressen.Properties;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using Microsoft.Win32;
using static Adressen.cls.Enums;
using static Adressen.cls.Utils;

namespace Adressen;

public partial class FrmAdressen : Form
{
    #region Event Handler

    /// <summary>
    /// Shows text on the three buttons only when more than 630 pixels remain to the right of the
    /// splitter. For example, a 1200 wide tool strip with the splitter at 500 leaves 700, so the
    /// buttons show image and text; with the splitter at 600 only 600 remain, so they show images
    /// only.
    /// </summary>
    private void ToolStrip_Resize(object sender, EventArgs e)
    {
        deleteTSButton.DisplayStyle = clipboardTSButton.DisplayStyle = copyTSButton.DisplayStyle =
            toolStrip.Width - splitContainer.SplitterDistance > 630
                ? ToolStripItemDisplayStyle.ImageAndText
                : ToolStripItemDisplayStyle.Image;
    }

    private void SplitterAutomaticToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // Puts the splitter at the left edge of toolStripSeparator, so the grid pane ends where
        // that separator starts.
        splitContainer.SplitterDistance = toolStripSeparator.Bounds.Left;
    }

    private void SplitContainer_SplitterMoved(object sender, SplitterEventArgs e)
    {
        // The status label width and the search box width both depend on the splitter distance, so
        // both are recomputed after every move.
        UpdateStatusLabelWidth();
        UpdateSearchBoxWidth();
    }

    #endregion
    
    #region Hilfsmethoden

    private void UpdateAppearanceStatus()
    {
        // An explicit Dark mode counts as dark, and an explicit Classic mode counts as light.
        _isDarkMode = Application.SystemColorMode == SystemColorMode.Dark;
        // In System mode the effective appearance is inferred from the default back color: a red
        // channel below 128 counts as dark. For example, R = 32 gives dark, and R = 240 gives
        // light.
        if (Application.SystemColorMode == SystemColorMode.System)
        {
            _isDarkMode = DefaultBackColor.R < 128;
        }
        // Each grid gets its own selection color; the rest of the grid styling depends only on
        // _isDarkMode.
        ConfigureDgvAppearance(addressDGV, Color.FromArgb(176, 125, 71));
        ConfigureDgvAppearance(contactDGV, Color.FromArgb(0, 102, 204));
         
        foreach (var control in GetAllControls(this))
        {
            // Only padded text boxes are recolored here; every other control keeps the colors it
            // already has.
            if (control is PaddedTextBox or PaddedMaskedTextBox)
            {
                control.BackColor = _isDarkMode ? Color.FromArgb(45, 45, 45) : Color.White;
                control.ForeColor = _isDarkMode ? Color.White : Color.Black;

                // Invalidate followed by Update repaints the box at once, not at the next idle
                // paint.
                control.Invalidate();
                control.Update();
            }
        }
        
        // Lays the form out again after the colors of the nested controls have changed.
        PerformLayout();
    }

    /// <summary>
    /// Restyles one grid for the current _isDarkMode, with layout suspended so the many style
    /// changes cause a single relayout at ResumeLayout.
    /// </summary>
    private void ConfigureDgvAppearance(DataGridView dgv, Color selectionColor)
    {
        dgv.SuspendLayout();

        // Color.Empty on the row and alternating-row styles lets the cells fall back to the
        // inherited default cell style, so colors left from an earlier mode do not stay.
        dgv.RowsDefaultCellStyle.BackColor = Color.Empty;
        dgv.RowsDefaultCellStyle.ForeColor = Color.Empty;
        dgv.AlternatingRowsDefaultCellStyle.BackColor = Color.Empty;
        dgv.AlternatingRowsDefaultCellStyle.ForeColor = Color.Empty;

        dgv.BackgroundColor = _isDarkMode ? Color.FromArgb(30, 30, 30) : SystemColors.AppWorkspace;
        dgv.GridColor = _isDarkMode ? Color.FromArgb(60, 60, 60) : SystemColors.ControlLight;
        
        // With header visual styles on, WinForms ignores the header cell style colors, so this
        // must be off for the header colors below to show.
        dgv.EnableHeadersVisualStyles = false;

        if (_isDarkMode)
        {
            var headerHighlightColor = Color.FromArgb(50, 50, 50);

            dgv.ColumnHeadersDefaultCellStyle.BackColor = headerHighlightColor;
            dgv.ColumnHeadersDefaultCellStyle.ForeColor = Color.White;

            dgv.RowHeadersDefaultCellStyle.BackColor = headerHighlightColor;
            dgv.RowHeadersDefaultCellStyle.ForeColor = Color.White;
        }
        else
        {
            dgv.ColumnHeadersDefaultCellStyle.BackColor = SystemColors.ControlLight;
            dgv.ColumnHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText;

            dgv.RowHeadersDefaultCellStyle.BackColor = SystemColors.MenuBar;
            dgv.RowHeadersDefaultCellStyle.ForeColor = SystemColors.WindowText;
        }

        // Selection colors are set on both DefaultCellStyle and RowsDefaultCellStyle, because a
        // row style value takes precedence over the default style; this keeps the highlight the
        // same everywhere.
        dgv.DefaultCellStyle.SelectionBackColor = selectionColor;
        dgv.DefaultCellStyle.SelectionForeColor = Color.White;
        dgv.RowsDefaultCellStyle.SelectionBackColor = selectionColor;
        dgv.RowsDefaultCellStyle.SelectionForeColor = Color.White;

        dgv.ResumeLayout();

    }

    /// <summary>
    /// Each tuple holds the text that gets inserted and the menu caption. The dagger entry carries
    /// a trailing space, so inserting it also inserts a space after it.
    /// </summary>
    private void InitializeSpecialCharactersMenu()
    {
        var specialChars = new[]
        {
            (Char: "† ", Description: "Gestorben"),
            (Char: "∗", Description: "Geboren"),
            (Char: "⚭", Description: "Geheiratet"),
            (Char: "⚮", Description: "Getrennt"),
            (Char: "♂", Description: "Männlich"),
            (Char: "♀", Description: "Weiblich"),
            (Char: "–", Description: "Gedankenstrich"),
            (Char: "…", Description: "Auslassungspunkte"),
            (Char: "’", Description: "Typografischer Apostroph"),
            (Char: "→", Description: "Pfeil rechts"),
            (Char: "„", Description: "Anführungszeichen unten"),
            (Char: "“", Description: "Anführungszeichen oben"),
            (Char: "©", Description: "Copyright"),
            (Char: "®", Description: "Registered"),
            (Char: "™", Description: "Trademark")
        };

        // The icons are 16×16 like the other menu images (Mono has no LogicalToDeviceUnits).
        var iconSize = new Size(16, 16);

        // The font is only used while the icons are drawn and is disposed after the loop.
        using (var charFont = new Font("Segoe UI Symbol", 12f))
        {
            // Each character becomes one drop-down item whose image shows that character and whose
            // click inserts it.
            foreach (var item in specialChars)
            {
                var menuItem = new ToolStripMenuItem(item.Description);
                // The icon is drawn from the trimmed character, so a trailing space does not shift
                // the glyph. It uses the text box's current fore color.
                menuItem.Image = CreateIconFromText(item.Char.Trim(), charFont, contextTextBox.ForeColor, iconSize);

                // The foreach variable is a fresh variable on each pass, so every handler inserts
                // its own item's text, including any trailing space.
                menuItem.Click += (sender, e) => { InsertCharacterIntoActiveTextBox(item.Char); };
                specialCharactersToolStripMenuItem.DropDownItems.Add(menuItem);
            }
        }
    }

    /// <summary>
    /// Writes the window placement, the splitter position and the column state of the visible grid
    /// to the settings file. The column state is also mirrored into the open database's view store.
    /// </summary>
    private void SaveConfiguration()
    {
        // Fenster- und Splitterposition
        if (WindowState != FormWindowState.Minimized)
        {
            // A minimized window does not overwrite the maximized flag, so a window closed while
            // minimized comes back in the state it had before it was minimized.
            _settings.WindowMaximized = (WindowState == FormWindowState.Maximized);
        }

        // While the window is maximized or minimized, Bounds does not describe the normal window,
        // so RestoreBounds is stored instead.
        var restoreBounds = (WindowState == FormWindowState.Normal) ? Bounds : RestoreBounds;
        _settings.MainWindowPosition = new WindowPlacement
        {
            X = restoreBounds.X,
            Y = restoreBounds.Y,
            Width = restoreBounds.Width,
            Height = restoreBounds.Height
        };

        // The splitter distance is saved as-is and is independent of which tab is open.
        _settings.SplitterPosition = splitContainer.SplitterDistance;

        // Spaltenbreiten und sichtbarkeit
        var dgv = (tabControl.SelectedTab == contactTabPage) ? contactDGV : addressDGV;

        // Only the grid of the selected tab is saved. Both arrays follow the column order, so for
        // three columns with the second one hidden, HideColumnArr becomes [false, true, false] and
        // ColumnWidths holds the three widths in the same order.
        if (dgv != null && dgv.Columns.Count > 0)
        {
            _settings.HideColumnArr = [.. dgv.Columns.Cast<DataGridViewColumn>().Select(c => !c.Visible)];
            _settings.ColumnWidths = [.. dgv.Columns.Cast<DataGridViewColumn>().Select(c => c.Width)];
            // The open database keeps the same column state in its view file, which the open path reads.
            _context?.Ansicht[dgv == contactDGV ? "Contact" : "Address"] = new Adressen.data.AnsichtEintrag
            {
                Dgv = new Adressen.data.DgvAnsicht { HideColumnArr = _settings.HideColumnArr, ColumnWidths = _settings.ColumnWidths }
            };
            _context?.CleanupAnsicht();
        }

        // Everything collected above reaches disk only through this call.
        SettingsManager.Save(_settings, _settingsPath);
    }

    private async Task ConnectSQLDatabaseAsync(string file)
    {
        // Any failure in the steps below is caught at the end of this method and shown by
        // ErrTaskDlg, so callers awaiting it do not see the exception.
        try
        {
            // Verbindung wirklich schließen
            SqliteConnection.ClearAllPools();

            // When IsSQLite rejects the file, the user can purge the recent list. That purge
            // removes every recent entry IsSQLite rejects, not only this one.
            if (!IsSQLite(file))
            {
                var msg = $"Die Datei '{file}' ist keine gültige Datenbankdatei."
                          + "\n\nSoll die Liste der zuletzt geöffneten Dateien bereinigt werden?";
                if (MsgTaskDlg(Handle, "Fehler", msg, null,
                        TaskDialogButtons.Yes | TaskDialogButtons.No,
                        TaskDialogIcon.ShieldWarningYellowBar) == DialogResult.Yes)
                {
                    // Entries are collected first and removed afterwards, because removing items
                    // from RecentFiles while enumerating it would invalidate the enumerator.
                    var recentFilesToRemove = new List<string>();

                    foreach (var recentFile in _settings.RecentFiles)
                    {
                        if (!IsSQLite(recentFile))
                        {
                            recentFilesToRemove.Add(recentFile);
                        }
                    }

                    foreach (var f in recentFilesToRemove)
                    {
                        _settings.RecentFiles.Remove(f);
                    }
                }

                // This return happens before the old context is disposed, so the previously open
                // database stays connected.
                return;
            }

            // From here on, the file counts as recent and as the current path, even if a later
            // check turns it away.
            _settings.AddRecentFile(file, true);
            
            _databaseFilePath = file;
            
            maskedTextBox.Mask = string.Empty;
            maskedTextBox.Mask = "-";

            // The old context is disposed before the new one is made. Any return after this point
            // leaves _context on the new file, and the old file's context is gone.
            _context?.Dispose();
            _context = new AdressenDbContext(file);

            bool needsMigration = false;

            // A usable file must contain a Parameter table; a file that contains a Settings table
            // is in an older layout and is turned away.
            if (!_context.Database.GetTableNames().Contains("Parameter"))
            {
                MsgTaskDlg(Handle, "Datei nicht geladen", "Dies ist keine gültige Datenbankdatei.", null,
                    TaskDialogButtons.Ok, TaskDialogIcon.ShieldErrorRedBar);
                return;
            }

            if (_context.Database.GetTableNames().Contains("Settings"))
            {
                MsgTaskDlg(Handle, "Alte Datenbankdatei", "Diese Datenbankdatei wird nicht unterstützt."
                                                          + " Bitte mit Version 2.15.0 die Datenbank migrieren.", null,
                    TaskDialogButtons.Ok, TaskDialogIcon.ShieldErrorRedBar);
                return;
            }

            // user_version is 0 for a file that never set it. For example, a file at version 3
            // with DbVersion 4 leads to the upgrade question below.
            int currentDbVersion = _context.Database.SqlQueryRaw<int>("PRAGMA user_version").AsEnumerable().FirstOrDefault();
            _currentDbVersion = currentDbVersion;
            
            if (currentDbVersion < AdressenDbContext.DbVersion)
            {
                var msg = $"Die Datenbank '{Path.GetFileName(file)}' ist veraltet (Version {currentDbVersion}, benötigt ist {AdressenDbContext.DbVersion})."
                          + "\nSoll das Datenbankschema aktualisiert werden?";
                var result = MsgTaskDlg(Handle, "Datenbank aktualisieren", msg, null,
                    TaskDialogButtons.Yes | TaskDialogButtons.No, TaskDialogIcon.ShieldWarningYellowBar);
                // If the user declines the upgrade, the connection is closed so no half-opened
                // context stays around; the previous file's context is already disposed, so grids
                // still bound to its lists are unbound too, and the window shows no database, as at start.
                if (result != DialogResult.Yes)
                {
                    CloseDatabaseConnection();
                    UpdateFileName(string.Empty, true);
                    UpdateAddressStatusBar();

                    return;
                }
                // Agreeing marks the file for the backup and migration branch further down.
                needsMigration = true;
            }

            // The grid is bound anew, so AddressDGV_DataSourceChanged also runs when a file replaces an open one.
            addressDGV.DataSource = null;
            // Local.ToBindingList stays in sync with the entities the context tracks, so rows
            // added or removed in the grid become tracked changes.
            addressBSource.DataSource = _context.Adressen.Local.ToBindingList();
            addressDGV.DataSource = addressBSource;
            // Only the binding source is pointed at the contact set here; contactDGV itself is not
            // rebound in this method.
            contactBSource.DataSource = _context.Contact.Local.ToBindingList();

            var isContactDb = Path.GetFileNameWithoutExtension(file) == "Kontakt";
            if (isContactDb) // muss beim neu öffnen Zeilen aktivieren
            {
                UpdateFileName(file, false);
            }

            // The call with true always runs; the call with false above runs only when the base
            // name is exactly "Kontakt", compared case-sensitively.
            UpdateFileName(file, true);

            // An empty address table, or no migrations known to the model, means a new file: users
            // may add rows directly and the backup, migration and view-state steps are skipped.
            // An outdated file the user agreed to upgrade is migrated even when it holds no address.
            if (!needsMigration && (!_context.Database.GetMigrations().Any() || !_context.Adressen.Any()))
            {
                // Both grids get an empty new row, so the first records can be typed straight in.
                addressDGV.AllowUserToAddRows = true;
                contactDGV.AllowUserToAddRows = true;
            }
            else
            {
                if (needsMigration)
                {
                    // The backup goes to the configured database folder if it exists, otherwise
                    // next to the file. For example, "Adressen.adb" at version 3 with DbVersion 4
                    // becomes "Adressen V3 (vor Migration auf V4).adb.Backup".
                    var dbDir = Path.GetDirectoryName(file);
                    var backupDir = (!string.IsNullOrEmpty(_settings.DatabaseFolder) && Directory.Exists(_settings.DatabaseFolder))
                        ? _settings.DatabaseFolder : dbDir;
                    var backupFileName = Path.GetFileNameWithoutExtension(file) + $" V{currentDbVersion} (vor Migration auf V{AdressenDbContext.DbVersion})" + ".adb.Backup";
                    var backupPath = Path.Combine(backupDir ?? "", backupFileName);
                    try
                    {
                        // An existing backup with the same name is overwritten. The view file that
                        // sits next to the database under the same name is copied alongside it.
                        File.Copy(file, backupPath, true);
                        var ansichtFile = Path.ChangeExtension(file, Constants.AnsichtExtension);
                        if (File.Exists(ansichtFile))
                        {
                            File.Copy(ansichtFile, Path.ChangeExtension(backupPath, Constants.AnsichtExtension), true);
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failed backup is only reported; the migration below still runs.
                        ErrTaskDlg(Handle, ex, prefixMsg: "Probleme beim Anlegen der Backup-Datei.");
                    }

                    // Standard-Migration
                    try
                    {
                        // Applies the pending EF Core migrations; _currentDbVersion is raised only
                        // after they succeed.
                        _context.Database.Migrate();
                        _currentDbVersion = AdressenDbContext.DbVersion;
                    }
                    catch (Exception ex)
                    {
                        // The file is restored only when a backup was actually written, and the
                        // method then returns without restoring column state or subscribing to
                        // change events.
                        if (File.Exists(backupPath))
                        {
                            File.Copy(backupPath, file, true);
                            var ansichtBackup = Path.ChangeExtension(backupPath, Constants.AnsichtExtension);
                            if (File.Exists(ansichtBackup))
                            {
                                File.Copy(ansichtBackup, Path.ChangeExtension(file, Constants.AnsichtExtension), true);
                            }
                        }
                        ErrTaskDlg(Handle, ex,
                            prefixMsg: $"Migration fehlgeschlagen - die Datenbank wurde in ihren ursprünglichen Stand zurückversetzt."
                                       + $"\n\nEine Kopie vor der Migration wurde als\n{backupPath}\ngespeichert.");
                        return;
                    }
                }

                _context.CleanupAnsicht();

                // Parameters are read only after any migration has run, so they come from the
                // current schema.
                Parameter.LoadFrom(_context);

                var contactDgvState = _context.Ansicht["Contact"]?.Dgv;
                // A file created in this session hides the optional contact columns instead of
                // applying a stored state.
                if (_isFreshlyCreatedDatabase)
                {
                    HideOptionalColumns(contactDGV);
                }
                else if (contactDgvState != null)
                {
                    if (contactDgvState.HideColumnArr is { Length: > 0 })
                    {
                        // The loop stops at the shorter of the column count and the array length,
                        // so stored state with a different column count only touches the
                        // overlapping positions. For example, with 10 columns and 8 stored flags,
                        // only the first 8 columns are changed.
                        for (var i = 0; i < contactDGV.Columns.Count && i < contactDgvState.HideColumnArr.Length; i++)
                        {
                            contactDGV.Columns[i].Visible = !contactDgvState.HideColumnArr[i];
                        }
                    }
                    if (contactDgvState.ColumnWidths is { Length: > 0 })
                    {
                        for (var i = 0; i < contactDGV.Columns.Count && i < contactDgvState.ColumnWidths.Length; i++)
                        {
                            contactDGV.Columns[i].Width = contactDgvState.ColumnWidths[i];
                        }
                    }
                    // Names are matched to DataPropertyName without regard to case, after the
                    // positional arrays, so a listed name hides its column even if the array
                    // showed it. Names with no matching column are ignored.
                    foreach (string colName in contactDgvState.HideColumns ?? [])
                    {
                        var column = contactDGV.Columns.Cast<DataGridViewColumn>()
                            .FirstOrDefault(c => string.Equals(c.DataPropertyName, colName, StringComparison.OrdinalIgnoreCase));
                        if (column != null)
                        {
                            column.Visible = false;
                        }
                    }
                }

                // The flag is cleared, so only the first open after creating a file hides the
                // optional columns.
                _isFreshlyCreatedDatabase = false;

                // Same restore as for contacts, except that a newly created file has no special
                // branch for the address grid.
                var addressDgvState = _context.Ansicht["Address"]?.Dgv;
                if (addressDgvState != null)
                {
                    if (addressDgvState.HideColumnArr is { Length: > 0 })
                    {
                        for (var i = 0; i < addressDGV.Columns.Count && i < addressDgvState.HideColumnArr.Length; i++)
                        {
                            addressDGV.Columns[i].Visible = !addressDgvState.HideColumnArr[i];
                        }
                    }
                    if (addressDgvState.ColumnWidths is { Length: > 0 })
                    {
                        for (var i = 0; i < addressDGV.Columns.Count && i < addressDgvState.ColumnWidths.Length; i++)
                        {
                            addressDGV.Columns[i].Width = addressDgvState.ColumnWidths[i];
                        }
                    }
                    foreach (string colName in addressDgvState.HideColumns ?? [])
                    {
                        var column = addressDGV.Columns.Cast<DataGridViewColumn>()
                            .FirstOrDefault(c => string.Equals(c.DataPropertyName, colName, StringComparison.OrdinalIgnoreCase));
                        if (column != null)
                        {
                            column.Visible = false;
                        }
                    }
                }

                // Column fitting runs after the stored widths have been applied.
                AutoFitColumnsForCurrentTab();
            }

            // The state-change handler is attached only when the connection succeeds;
            // CloseDatabaseConnection detaches it again.
            _context.ChangeTracker.StateChanged += OnStateChanged;
            _settings.SetDbPathFirst(file);
            UpdateSaveButton();
        }
        catch (Exception ex)
        {
            ErrTaskDlg(Handle, ex);
        }
    }

    /// <summary>
    /// Replaces any file at filePath with a new empty database built from the entity model,
    /// optionally adds one sample address and writes the schema version. Errors are shown and not
    /// rethrown, so the caller goes on.
    /// </summary>
    private void CreateNewDatabase(string filePath, bool addSampleRecord = false)
    {
        try
        {
            // Pooled SQLite connections can keep the file open, so they are cleared before the
            // delete.
            SqliteConnection.ClearAllPools();

            if (File.Exists(filePath))
            {
                // An existing file at the path is removed here without any further prompt.
                File.Delete(filePath);
            }

            // Wir erstellen hier einen separaten Kontext, nur um die Datenbankstruktur anzulegen
            // (DbContext bleibt disposable für einmalige Verwendung)
            using (var tempContext = new AdressenDbContext(filePath))
            {
                // Erstellt die Tabellen basierend auf der Entity-Modell-Definition
                tempContext.Database.EnsureCreated();
                // ConnectSQLDatabaseAsync reads this flag on the next open to hide the optional
                // contact columns.
                _isFreshlyCreatedDatabase = true;

                if (addSampleRecord)
                {
                    var sampleEntry = new Adresse
                    {
                        Anrede = "Herrn",
                        Praefix = "Dr.",
                        Nachname = "Mustermann",
                        Vorname = "Max",
                        Zwischenname = "Moritz",
                        Nickname = "Maxi",
                        Suffix = "Jr. MBA",
                        Strasse = "Langer Weg 144",
                        PLZ = "01234",
                        Ort = "Entenhausen",
                        Grussformel = "Lieber Max",
                        Geburtstag = DateOnly.ParseExact("6.3.1995", "d.M.yyyy", CultureInfo.InvariantCulture),
                        Mail1 = "abc@xyz.com"
                    };

                    tempContext.Adressen.Add(sampleEntry);
                    tempContext.SaveChanges();
                }

                // Setze die Datenbank-Version (user_version) auf die aktuelle Version
                tempContext.Database.ExecuteSqlRaw("PRAGMA user_version = 5");
            }
        }
        catch (Exception ex)
        {
            // Only reported here; the calling handler still goes on to connect to the path.
            ErrTaskDlg(Handle, ex);
        }
    }

    /// <summary>
    /// Saves pending changes of the open database and returns Yes when saved, No when there was
    /// nothing to do or the save was declined, and Cancel when the contact check, the save or an
    /// exception stopped it. Unless closeDB or isFormClosing is set, it then reconnects the same
    /// file to reload it.
    /// </summary>
    private async Task<DialogResult> SaveSQLDatabaseAsync(
        bool closeDB = false,
        bool askNever = false,
        bool isFormClosing = false)
    {
        // A trailing '*' in the window title marks unsaved changes; without it, or without a
        // context, nothing is saved.
        if (_context == null || Text.EndsWith('*') == false)
        {
            return DialogResult.No;
        }

        var page = new TaskDialogPage
        {
            Caption = appLong,
            Heading = "Änderungen",
            Text = "Die vorgenommenen Änderungen in der Datenbank speichern?",
            Icon = TaskDialogIcon.Question,
            SizeToContent = true,
            AllowCancel = true,
            Buttons =
            {
                new TaskDialogCommandLinkButton("Änderungen speichern", "Änderungen zur Datenbank schreiben", true),
                new TaskDialogCommandLinkButton("Verwerfen", "Änderungen gehen verloren", false),
                TaskDialogButton.Cancel,
            }
        };

        // Kontaktänderungen: nur speichern .... hier nur noch mit der Frage wohin (ob nur Ansicht, oder in contact.adb)
        var accepted = await ContactChanges_Check(closeDB);

        // Declining in the contact check aborts the whole save, including the reconnect.
        if (!accepted)
        {
            return DialogResult.Cancel;
        }

        // The assignment inside the condition always yields false, so the test passes whenever the
        // form is closing with NeverAskForSave set, and it clears that setting as a side effect.
        // The page is shown only in this case.
        if (isFormClosing && _settings.NeverAskForSave && !(_settings.NeverAskForSave = false))
        {
            page.Text = @"Frage zu Änderungen (einmalig) abschalten?
Im Optionsmenü kann diese Einstellung
auch später wieder geändert werden.";
            // Any answer other than the first command link, including Cancel, returns No without
            // saving.
            if (TaskDialog.ShowDialog(Handle, page) != page.Buttons[0]) // "Änderungen speichern"
            {
                return DialogResult.No;
            }
        }

        try
        {
            // Alle Pool-Verbindungen der aktuellen Datenbankdatei schließen, damit die
            // DB-Datei aktualisiert wird
            SqliteConnection.ClearPool(new SqliteConnection($"Data Source={_databaseFilePath}"));

            // SaveChangesInDbAsync runs only when the change tracker holds changes; a title marked
            // with '*' but no tracked change goes straight on to the steps below.
            if (_context.ChangeTracker.HasChanges())
            {
                // Saving, the WAL checkpoint and the backups go through SaveChangesInDbAsync.
                var saved = await SaveChangesInDbAsync(false, askNever, isFormClosing);
                // Both Cancel and Abort from the save are reported to the caller as Cancel.
                if (saved is DialogResult.Cancel or DialogResult.Abort) return DialogResult.Cancel;
            }

            _context.CleanupAnsicht();

            _settings.SetDbPathFirst(_databaseFilePath);
            UpdateFileName(_databaseFilePath, true);

            // The same file is reconnected to reload it. The current-item handler is detached and
            // both grids are unbound first, so no handler runs against the disposed context during
            // the switch.
            if (!closeDB && !isFormClosing)
            {
                _lastProcessedEntry = null;
                addressBSource.CurrentChanged -= AddressBindingSource_CurrentChanged;

                addressDGV.DataSource = null;
                contactDGV.DataSource = null;

                await ConnectSQLDatabaseAsync(_databaseFilePath);
                
                // The reopen binds the contact list to the file's contact set; loaded Google contacts stay listed.
                if (_allGoogleContacts != null)
                {
                    contactBSource.DataSource = _allGoogleContacts;
                    contactDGV.DataSource = contactBSource;
                    ApplyColumnSettings(contactDGV);
                }
                // Both UpdateFileName variants run after the reconnect, in the same order as in
                // ConnectSQLDatabaseAsync for a "Kontakt" file.
                UpdateFileName(_databaseFilePath, true);
                UpdateFileName(_databaseFilePath, false);
            }

            return DialogResult.Yes;
        }
        catch (Exception ex)
        {
            // Any exception during saving or reconnecting is shown and reported as Cancel.
            ErrTaskDlg(Handle, ex);
            return DialogResult.Cancel;
        }
    }

    /// <summary>
    /// Leaves the form with no database open. Handlers are detached and the grids unbound before
    /// anything is cleared, and the context is disposed last, so no binding touches it after
    /// disposal.
    /// </summary>
    private void CloseDatabaseConnection()
    {
        _lastProcessedEntry = null;
        addressBSource.CurrentChanged -= AddressBindingSource_CurrentChanged;
        if (_context != null)
        {
            _context.ChangeTracker.StateChanged -= OnStateChanged;
        }
        addressDGV.DataSource = null;
        contactDGV.DataSource = null;
        // Focus changes no longer trigger validation while the bound fields are emptied.
        AutoValidate = AutoValidate.Disable;
        // The masked box's bindings point at the old data, so they are removed before its text is
        // cleared.
        maskedTextBox.DataBindings.Clear();
        maskedTextBox.Text = string.Empty;
        topAlignZoomPictureBox.Image = Resources.Avatar150;
        flowLayoutPanel.Controls.Clear();
        dokuListView.Items.Clear();
        tabPageDoku.ImageIndex = 3;
        // Setting a type keeps that item type's properties as the list schema while holding no
        // items, so the grid columns stay defined.
        addressBSource.DataSource = typeof(Adresse);
        contactBSource.DataSource = typeof(Contact);

        _context?.Dispose();
        _context = null;
    }

    #endregion

    #region ToolStrip-Ereignismethoden

    /// <summary>
    /// The contact check runs before anything else; saving with closeDB set leaves the current file
    /// unbound until the newly chosen file is connected.
    /// </summary>
    private async void OpenToolStripMenuItem_Click(object sender, EventArgs e)
    {
        var accepted = await ContactChanges_Check(false);
        if (!accepted)
        {
            return;
        }

        // Änderungen in der aktuellen Datei speichern, bevor eine andere geöffnet wird
        if (_context != null)
        {
            await SaveSQLDatabaseAsync(true);
        }

        openFileDialog.Filter = "Adressen-Datenbank (*.adb)|*.adb|Alle Dateien (*.*)|*.*";
        string? selectedDb = _databaseFilePath;
        // With no current path, Path.GetFileName returns null and the dialog suggests
        // "Adressen.adb".
        string fileName = Path.GetFileName(selectedDb) ?? "Adressen.adb";
        string? directory = Path.GetDirectoryName(selectedDb);

        openFileDialog.FileName = fileName;
        // The configured database folder is preferred if it exists, then the folder of the current
        // file, then the dialog's default.
        openFileDialog.InitialDirectory = _settings.DatabaseFolder is { Length: > 0 } folder && Directory.Exists(folder)
            ? folder
            : directory ?? string.Empty;
        openFileDialog.Multiselect = false;

        if (openFileDialog.ShowDialog(this) == DialogResult.OK)
        {
            // After connecting, the search text is emptied without its change handler and the
            // global search is rerun with empty text.
            await ConnectSQLDatabaseAsync(openFileDialog.FileName);
            SetSearchTextIgnoreChange(string.Empty);
            ApplyGlobalSearch(string.Empty, true);
        }
    }

    private void OpenTSButton_Click(object sender, EventArgs e)
    {
        // The toolbar button shares the menu handler, including its save and check steps.
        OpenToolStripMenuItem_Click(sender, e);
    }

    private void ImportToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // The import form gets every data field plus "Gruppen", matching the columns the CSV
        // export writes.
        var allFields = dataFields.ToList();
        allFields.Add("Gruppen");

        using var importFrm = new FrmImportCsv(allFields, _databaseFilePath);

        if (importFrm.ShowDialog(this) == DialogResult.OK)
        {
            // The import form supplies the path of the database it wrote to, which is then
            // connected.
            string importedPath = importFrm.TargetDatabasePath!;
            ConnectSQLDatabaseAsync(importedPath);
        }
    }

    /// <summary>
    /// Switches to the first recent file that is neither the current file nor missing. If no such
    /// file exists, nothing changes and nothing is saved.
    /// </summary>
    private async void HandleSwitchDatabaseAsync(string currentDbPath)
    {
        foreach (string file in _settings.RecentFiles)
        {
            // Recent entries are compared with the current path as exact strings.
            if (file == currentDbPath)
            {
                continue;
            }

            // A recent file that no longer exists is skipped, so later entries are still tried.
            if (!File.Exists(file))
            {
                continue;
            }

            // Falls noch Änderungen offen sind, speichern wir sicherheitshalber
            if (addressBSource != null)
            {
                await SaveSQLDatabaseAsync(true);
            }

            // Wir binden den DbContext effektiv an die neue Datenbank
            await ConnectSQLDatabaseAsync(file);
            SetSearchTextIgnoreChange(string.Empty);
            // Only one switch happens; later recent entries are not tried once one file has been
            // connected.
            break;
        }

        return;
    }

    /// <summary>
    /// Asks for a new file path, saves the open database, creates the file with a sample address
    /// and connects to it. Cancelling the dialog changes nothing.
    /// </summary>
    private async void NewDBToolStripMenuItem_Click(object sender, EventArgs e)
    {
        try
        {
            // Dialog zur Auswahl des Speicherorts und Dateinamens
            saveFileDialog.Title = "Neue Datenbank anlegen";
            // A null InitialDirectory lets the dialog choose its own starting folder when no
            // usable database folder is configured.
            saveFileDialog.InitialDirectory = string.IsNullOrEmpty(_settings.DatabaseFolder) || !Directory.Exists(_settings.DatabaseFolder)
                ? null
                : _settings.DatabaseFolder;
            saveFileDialog.DefaultExt = "adb";
            saveFileDialog.Filter = "Adressen-Datenbank (*.adb)|*.adb|Alle Dateien (*.*)|*.*";

            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                if (addressBSource != null)
                {
                    // Notwendig wenn eine Datenbank bereits geöffnet ist
                    await SaveSQLDatabaseAsync(true);
                }

                // The path is changed only after the open database has been saved, so that save
                // still targets the old file.
                _databaseFilePath = saveFileDialog.FileName;
            }
            else
            {
                return;
            }

            // 1. Datenbankdatei physisch erstellen und Tabellen anlegen
            CreateNewDatabase(_databaseFilePath, true);

            // 2. Die neue Datenbank sofort über den regulären Verbindungsprozess öffnen
            await ConnectSQLDatabaseAsync(_databaseFilePath);
        }
        catch (Exception ex)
        {
            // On failure the current path is cleared.
            ErrTaskDlg(Handle, ex);
            _databaseFilePath = string.Empty;
        }
    }

    private async void ExportToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // The binding source count reflects what it currently holds, so an empty list shows a
        // message and no file dialog.
        if (addressBSource.Count == 0)
        {
            MsgTaskDlg(Handle, "Export nicht möglich", "Es gibt keine Datensätze zum Exportieren.", null);
            return;
        }

        // Dateidialog öffnen
        saveFileDialog.FileName = "Adressen_Export.csv";
        saveFileDialog.DefaultExt = "csv";
        saveFileDialog.Filter = "CSV-Datei (*.csv)|*.csv|Alle Dateien (*.*)|*.*";

        if (saveFileDialog.ShowDialog() != DialogResult.OK)
        {
            return;
        }

        string fileName = saveFileDialog.FileName;

        // Daten kopieren, um im Hintergrund-Thread nicht mit der UI/Binding-Quelle zu kollidieren
        var addressesToExport = addressBSource.OfType<Adresse>().ToList();

        // UI vorbereiten
        toolStripProgressBar.Visible = true;
        // The bar's maximum is the record count, so the final report of the full count fills it.
        toolStripProgressBar.Maximum = addressesToExport.Count;
        toolStripProgressBar.Value = 0;
        toolStripStatusLabel.Text = "Export läuft...";

        // Fortschrittsobjekt für die UI-Aktualisierung aus dem Async-Thread heraus
        IProgress<int> progress = new Progress<int>(v => toolStripProgressBar.Value = v);

        try
        {
            // Export errors reach the catch below; the progress bar is hidden in every case by the
            // finally block.
            await WriteAddressCsvAsync(fileName, addressesToExport, progress);

            toolStripStatusLabel.Text = "Export abgeschlossen.";
            MsgTaskDlg(Handle, "Export abgeschlossen",
                $"{addressesToExport.Count} Datensätze wurden erfolgreich exportiert.",
                TaskDialogIcon.ShieldSuccessGreenBar);
        }
        catch (Exception ex)
        {
            toolStripStatusLabel.Text = "Fehler beim Export.";
            ErrTaskDlg(Handle, ex);
        }
        finally
        {
            toolStripProgressBar.Visible = false;
        }
    }

    /// <summary>
    /// Writes the addresses as CSV: ";" separated, every value quoted, UTF-8 with BOM, groups as a comma list.
    /// </summary>
    private async Task WriteAddressCsvAsync(string fileName, List<Adresse> addressesToExport, IProgress<int>? progress)
    {
        // Ausschluss-Liste: "Id" (Gruppen werden explizit behandelt)
        var exportColumns = dataFields.Where(f => f != "Id").ToList();
        // "Gruppen" is added once, at the end, unless dataFields already contains it.
        if (!exportColumns.Contains("Gruppen"))
        {
            exportColumns.Add("Gruppen");
        }

        await Task.Run(async () =>
        {
            // Encoding.UTF8 writes a byte order mark, and an existing file is overwritten rather
            // than appended to.
            using var writer = new StreamWriter(fileName, false, Encoding.UTF8);

            // Header schreiben
            await writer.WriteLineAsync(string.Join(";", exportColumns));

            int processedCount = 0;
            foreach (var adresse in addressesToExport)
            {
                // The Select is lazy and runs while string.Join builds the line, so each address
                // is formatted once, in column order.
                var fields = exportColumns.Select(columnName =>
                {
                    string? valueStr;

                    if (columnName == "Gruppen")
                    {
                        // Group names are joined with ", "; the quoting below keeps these commas
                        // inside one field.
                        valueStr = string.Join(", ", adresse.Gruppen.Select(g => g.Name));
                    }
                    else if (columnName == nameof(Adresse.Geburtstag))
                    {
                        // A birthday of 6 March 1995 is written as "06.03.1995"; a missing
                        // birthday becomes an empty field.
                        valueStr = adresse.Geburtstag?.ToString("dd.MM.yyyy");
                    }
                    else
                    {
                        valueStr = adresse.GetPropertyValue(columnName)?.ToString();
                    }

                    // A null value becomes an empty quoted field. Doubling the quotes turns Say
                    // "A" into "Say ""A""".
                    valueStr ??= string.Empty;

                    // In Anführungszeichen einschließen und Anführungszeichen escapen
                    return "\"" + valueStr.Replace("\"", "\"\"") + "\"";
                });

                await writer.WriteLineAsync(string.Join(";", fields));

                processedCount++;
                // Fortschritt nur alle 50 Datensätze melden
                if (processedCount % 50 == 0)
                {
                    progress?.Report(processedCount);
                }
            }

            // Letzten Fortschrittsstand setzen
            progress?.Report(addressesToExport.Count);
        });
    }

    /// <summary>
    /// Rebuilds the recent-file menu each time it opens. The current file is left out, and only the
    /// first listed entry shows "F12" as its shortcut text.
    /// </summary>
    private void RecentToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
    {
        recentToolStripMenuItem.DropDownItems.Clear();
        bool first = true;

        foreach (string file in _settings.RecentFiles)
        {
            if (file == _databaseFilePath)
            {
                continue;
            }

            var recentItem = new ToolStripMenuItem(file)
            {
                Image = Resources.address_book16,
                ShortcutKeyDisplayString = first ? "F12" : string.Empty
            };
            first = false;

            // Each handler captures its own file; it saves the open database and then connects to
            // that file.
            recentItem.Click += async (_, _) =>
            {
                // Änderungen in der aktuellen Datei speichern, bevor eine andere geöffnet wird
                if (addressBSource != null)
                {
                    await SaveSQLDatabaseAsync(true);
                }

                await ConnectSQLDatabaseAsync(file);
                SetSearchTextIgnoreChange(string.Empty);
            };
            recentToolStripMenuItem.DropDownItems.Add(recentItem);
        }
    }

    private async void SaveSelectionToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // The address tab selects the local address rows; any other tab selects the contact rows.
        bool isLocal = tabControl.SelectedTab == addressTabPage;

        var sourceBSource = isLocal ? addressBSource : contactBSource;

        // The binding source's count reflects the rows it currently holds, so an empty list ends
        // here before any dialog.
        if (sourceBSource == null || sourceBSource.Count == 0)
        {
            MsgTaskDlg(Handle, "Keine Daten", "Es gibt keine angezeigten Datensätze zum Speichern.",
                TaskDialogIcon.Warning);
            return;
        }

        // Datensätze aus dem aktuell angezeigten Raster erfassen (erhält die derzeitige Sortierung & Filterung)
        var sourceAddresses = isLocal
            ? addressBSource.OfType<Adresse>().ToList()
            : [];
        
        var sourceContacts = !isLocal
            ? contactBSource.OfType<Contact>().ToList()
            : [];
        
        if (isLocal && _context != null)
        {
            // Fotos der angezeigten Adressen mitladen
            var selectedIds = sourceAddresses.Select(a => a.Id).ToList();
            // Photos are loaded into the context first so the copy made on the background thread
            // has them available without loading them from there (synchronously: EF Core's
            // asynchronous queries fail under Mono).
            _context.Adressen
                .Where(a => selectedIds.Contains(a.Id))
                .Include(a => a.Foto)
                .Load();
        }

        // Zielpfad und Dateifilter festlegen
        saveFileDialog.Title = "Angezeigte Auswahl speichern unter";
        // The suggested file name depends on which kind of rows is being saved.
        saveFileDialog.FileName = isLocal ? "Auswahl_Adressen.adb" : "Auswahl_Kontakte.adb";
        saveFileDialog.DefaultExt = "adb";
        saveFileDialog.Filter = "Adressen-Datenbank (*.adb)|*.adb|Alle Dateien (*.*)|*.*";
        saveFileDialog.InitialDirectory =
            Directory.Exists(_settings.DatabaseFolder) ? _settings.DatabaseFolder : Path.GetDirectoryName(_databaseFilePath is "" ? null : _databaseFilePath); // net48 throws on ""

        if (saveFileDialog.ShowDialog() != DialogResult.OK)
        {
            return;
        }

        string targetPath = saveFileDialog.FileName;
        
        var readyPage = new TaskDialogPage
        {
            Caption = appLong,
            Heading = "Speichern erfolgreich",
            Text = targetPath + "\n\nMöchtest du die Datei jetzt öffnen?",
            Buttons = { TaskDialogButton.Yes, TaskDialogButton.No },
            AllowCancel = true,
            Icon = TaskDialogIcon.ShieldSuccessGreenBar,
            SizeToContent = true,
        };

        // The close button is disabled, so the progress page cannot be dismissed while the copy
        // runs.
        var cancelButton = TaskDialogButton.Close;
        cancelButton.Enabled = false;

        var progressPage = new TaskDialogPage
        {
            Caption = appLong,
            Heading = "Bitte warten…",
            Text = "Daten werden exportiert und gespeichert…",
            Icon = TaskDialogIcon.None,
            ProgressBar = new TaskDialogProgressBar { State = TaskDialogProgressBarState.Marquee },
            Buttons = { cancelButton }
        };

        // The work starts once the dialog page exists; it moves to the result page, or after an
        // error closes the dialog, so the modal dialog always ends.
        progressPage.Created += async (_, _) =>
        {
            try
            {
                // The file is written on a pool thread. For addresses the schema is created before
                // the shown rows are copied, because the copy needs the tables to exist.
                await Task.Run(() =>
                {
                    if (isLocal)
                    {
                        CreateDatabaseWithSchemaFrom(targetPath, _context!);
                        CopyShownAddressesTo(targetPath, _context!);
                    }
                    else
                    {
                        SaveShownContactsAsDatabase(targetPath, _context!);
                    }
                });
                // Navigating keeps the same dialog open, so ShowDialog returns the button pressed
                // on the result page.
                progressPage.Navigate(readyPage);
            }
            catch (Exception ex)
            {
                ErrTaskDlg(Handle, ex);
                // Closing the dialog after an error makes ShowDialog return a button other than
                // Yes, so no file is opened.
                progressPage.BoundDialog?.Close();
            }
        };

        // Export-Aktion als Hintergrund-Task aufrufen
        TaskDialogButton dlgResult = TaskDialog.ShowDialog(Handle, progressPage,
            TaskDialogStartupLocation.CenterOwner);

        // Yes saves the current database and then opens the newly written file.
        if (dlgResult == TaskDialogButton.Yes)
        {
            if (addressBSource != null)
            {
                await SaveSQLDatabaseAsync(true);
            }
            
            await ConnectSQLDatabaseAsync(targetPath);
            SetSearchTextIgnoreChange(string.Empty);
        }
    }

    /// <summary>
    /// A Ctrl+click on a data cell moves the focus to the edit control bound to that cell's column.
    /// Header clicks and clicks without Ctrl are ignored.
    /// </summary>
    private async void AddressDGV_CellClick(object sender, DataGridViewCellEventArgs e)
    {
        if (e.RowIndex < 0 || e.ColumnIndex < 0)
        {
            return;
        }

        bool isCtrlPressed = (Control.ModifierKeys & Keys.Control) == Keys.Control;

        if (!isCtrlPressed)
        {
            return;
        }

        // Die geklickte Zelle auswählen, damit der Fokus und der Select-All auf der richtigen Zeile und Spalte liegen
        string colName = addressDGV.Columns[e.ColumnIndex].Name;
        // The clicked row is selected so the edit controls show that record before the focus
        // moves.
        addressDGV.Rows[e.RowIndex].Selected = true;

        // Kurz warten, bis Windows Forms die Änderung der Zelle verarbeitet hat
        await Task.Yield();

        // editControlsDictionary maps each control to a column name, compared without regard to
        // case. With no match, FirstOrDefault yields a pair whose Key is null, so the pattern
        // fails and nothing is focused.
        if (editControlsDictionary.FirstOrDefault(x =>
                    string.Equals(x.Value, colName, StringComparison.OrdinalIgnoreCase))
                .Key is { } target)
        {
            target.Focus();

            if (target is TextBoxBase textBox)
            {
                // A text box gets its whole content selected, so typing replaces the old value.
                textBox.SelectAll();
            }
            else if (target is ComboBox comboBox)
            {
                // A combo box opens its list instead.
                comboBox.DroppedDown = true;
            }
        }
    }

    private async void AddressBindingSource_ListChanged(object sender, ListChangedEventArgs e)
    {
        // Every list change refreshes the save button state.
        UpdateSaveButton();
        // Mono's grid raises no RowsAdded for a row added to its bound list.
        if (e.ListChangedType == ListChangedType.ItemAdded) AddressRowsChanged();
    }

    #endregion
}
