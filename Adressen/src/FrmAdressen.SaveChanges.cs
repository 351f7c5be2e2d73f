/*
 * Keeps the Edit menu and database saving in line with unsaved changes on the address and contact
 * tabs. When the menu opens, EditToolStripMenuItem_DropDownOpening swaps the shared wording for
 * the active tab. It then enables or disables items based on HasRealEFChanges for addresses or
 * HasRealContactChanges for the current contact. SaveChangesInDbAsync validates open editors, asks
 * DbChangeAnalyzer whether the EF context holds changes and may let the user save, discard or
 * cancel. It then saves, checkpoints the SQLite WAL, starts backups and returns a DialogResult for
 * the caller to act on.
 */
using System.ComponentModel;
using Adressen.cls;
using Adressen.Properties;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;

namespace Adressen;

public partial class FrmAdressen
{
    /// <summary>
    /// Ereignismethode für ToolStripDropDownItem "editToolStripMenuItem".
    /// Benennt vor dem Öffnen der DropDownItems gemeinsame Bestandteile um.
    /// </summary>
    /// <param name="sender">Ereignisobjekt, nicht verwendet.</param>
    /// <param name="e">CancelEventArgs</param>
    private async void EditToolStripMenuItem_DropDownOpening(object? sender, CancelEventArgs e)
    {
        // The selected tab decides which change source is checked; if neither tab is selected,
        // changes stays false and every item is enabled.
        bool isAddressMode = tabControl.SelectedTab == addressTabPage;
        bool isContactMode = tabControl.SelectedTab == contactTabPage;
        bool changes = false;
        if (isAddressMode)
            changes = HasRealEFChanges();
        else if (isContactMode)
            changes = HasRealContactChanges(_lastActiveContact, _originalContactSnapshot);

        if (isContactMode)
            changes = HasRealContactChanges(_lastActiveContact, _originalContactSnapshot);

        if (sender is not ToolStripDropDown dropDown)
            return;

        if (dropDown.OwnerItem is ToolStripMenuItem editSubMenu)
        {
            if (editSubMenu == this.editToolStripMenuItem)
            {
                // The pairs are applied in order, so on the address tab "Aktuellen Kontakt" first
                // becomes "Aktuellen Adresse" and then "Aktuelle Adresse"; the contact tab uses
                // the reverse pairs.
                ReadOnlySpan<(string, string)> strChange = isAddressMode ? [("Kontakt", "Adresse"), ("Aktuellen", "Aktuelle")]
                                                                          : [("Adresse", "Kontakt"), ("Aktuelle", "Aktuellen")];
                foreach (ToolStripItem subMenuItem in editSubMenu.DropDownItems)
                {
                    // Items without text are skipped and keep their text.
                    if (subMenuItem.Text == null)
                        continue;

                    string strWork = subMenuItem.Text;
                    foreach ((string from, string to) in strChange)
                        strWork = strWork.Replace(from, to);
                    subMenuItem.Text = strWork;
                }

                copyToOtherDGVTSMenuItem.Text = isAddressMode
                           ? "Zu Google-&Kontakte hinzufügen"
                           : "Nach Lokale Adressen &kopieren";

                // While changes are pending on the contact tab, only the reject item stays usable,
                // so the edit has to be discarded before any other edit action; on the address tab
                // all items stay enabled.
                if (changes)
                {
                    foreach (ToolStripItem subMenuItem in editSubMenu.DropDownItems)
                    {   // a) Änderung in noch nicht gespeichertem Kontakt
                        if (isContactMode && subMenuItem != rejectChangesToolStripMenuItem)
                        {
                            subMenuItem.Enabled = false;
                            continue;
                        }
                        subMenuItem.Enabled = true; // disabled earlier in contact mode
                    }
                    // b) Änderungen können verworfen werden
                    rejectChangesToolStripMenuItem.Enabled = true;
                }
                else
                {   // es liegen noch keine Änderungen vor
                    foreach (ToolStripItem subMenuItem in editSubMenu.DropDownItems)
                        subMenuItem.Enabled = true;

                    rejectChangesToolStripMenuItem.Enabled = false;

                    // Copying needs a selected row in the source grid and at least one row in the
                    // target grid.
                    copyToOtherDGVTSMenuItem.Enabled = isAddressMode
                          ? addressDGV.SelectedRows.Count > 0 && contactDGV.Rows.Count > 0
                          : contactDGV.SelectedRows.Count > 0 && addressDGV.Rows.Count > 0;
                }
            }
            else if (isContactMode && _lastActiveContact != null && changes)
            {
                // The filter menu opens even while a contact has unsaved changes.
                if (dropDown.OwnerItem == filterToolStripMenuItem)
                    return;

                // The opening is cancelled, and the menu is only shown again when
                // ContactChanges_Check(false) reports true; otherwise it stays closed.
                e.Cancel = true;
                if (await ContactChanges_Check(false))
                    editSubMenu.ShowDropDown();
            }
        }
    }

    /// <summary>
    /// Überprüft, ob die Anwendung Änderungen programmintern speichern soll.
    /// </summary>
    /// <param name="closeDB">Hinweis, dass Daenbank geschlossen wird.</param>
    /// <param name="askNever">Hinweis, dass nicht mehr gefragt wird. Speichern.</param>
    /// <returns>DialogResult zur Steuerung der Aktionen im aufrufenden Programm</returns>
    private async Task<DialogResult> SaveChangesInDbAsync(bool closeDB, bool askNever, bool isFormClosing)
    {
        bool isValid;

        // Grid validation is switched off so ValidateChildren judges only the edit controls; the
        // finally block turns it back on even if validation throws.
        addressDGV.CausesValidation = false;
        contactDGV.CausesValidation = false;
        try
        {
            // Clearing ActiveControl makes the focused editor lose focus and validate, and EndEdit
            // then writes its value into the bound address before the change analysis.
            this.ActiveControl = null;
            isValid = this.ValidateChildren(ValidationConstraints.Enabled);
            addressBSource?.EndEdit();
        }
        finally
        {
            addressDGV.CausesValidation = true;
            contactDGV.CausesValidation = true;
        }

        var result = DbChangeAnalyzer.AnalyzeChanges(_context!);
        // With no context or no changes, nothing is saved and None is returned, but a requested
        // close still takes place.
        if (_context is null || !result.HasChanges)
        {
            if (closeDB) CloseDatabaseConnection();
            return DialogResult.None;
        }

        // When askNever is set or asking is turned off, the dialog is skipped and control goes
        // straight to validation and saving.
        if (!askNever && _settings.AskBeforeSaveSQL)
        {
            // The address tab is brought to the front so the listed changes match what the user
            // sees.
            this.tabControl.SelectTab(this.addressTabPage);
            TaskDialogButton buttonTrue = new("&Speichern", true, true);
            TaskDialogButton buttonFalse = new("&Verwerfen", true, true);
            TaskDialogButton buttonCancel = TaskDialogButton.Cancel;
            using Bitmap icon = Resources.question32;
            using TaskDialogIcon questionIcon = new(icon);

            TaskDialogPage page = new()
            {
                Caption = this.appName,
                Heading = result.DialogHeading,
                Text = result.DialogText,
                Icon = questionIcon,
                Buttons = { buttonTrue, buttonFalse, buttonCancel },
                AllowCancel = true,
                SizeToContent = true
            };
            // Showing the expander means there is no "Immer fragen" checkbox, so check stays null
            // and the ask flag is not touched.
            if (_settings.AskBeforeSaveSQLExpander && !string.IsNullOrEmpty(result.ExpanderText))
                page.Expander = new() { Text = result.ExpanderText, Expanded = false };
            else
                page.Verification = new() { Text = "Immer fragen" };

            TaskDialogVerificationCheckBox? check = page.Verification;
            if (check != null)
            {
                check.Checked = _settings.AskBeforeSaveSQL;
                // The setting follows the checkbox while the dialog is open.
                check.CheckedChanged += (_, _) => _settings.AskBeforeSaveSQL = check.Checked;
            }

            var button = TaskDialog.ShowDialog(this, page);
            // For every button except Cancel, the flag is set again from the checkbox's final
            // state.
            if (button != buttonCancel && (check = page.Verification) != null)
            {   // Änderung des AskBeforeSaveSQL-Flags gewünscht ...
                if (_settings.AskBeforeSaveSQL && !check.Checked)
                    _settings.AskBeforeSaveSQL = false;
                else if (check.Checked)
                    _settings.AskBeforeSaveSQL = true;
            }

            if (button == buttonCancel) return DialogResult.Cancel;
            // On discard, _isFiltering stops UpdateSaveButton from reacting to interim states
            // during the revert. Entries still not Unchanged are then forced to Unchanged so the
            // tracker reports no changes, and No is returned.
            if (button == buttonFalse)
            {   // Änderungen verwerfen
                try
                {
                    this._isFiltering = true;
                    await DbChangeAnalyzer.RevertChangesAsync(result.RealChanges);

                    foreach (EntityEntry? entry in _context.ChangeTracker.Entries().Where(e => e.State != EntityState.Unchanged).ToList())
                    {
                        entry.State = EntityState.Unchanged;
                    }
                }
                finally { this._isFiltering = false; }

                if (closeDB) CloseDatabaseConnection();
                return DialogResult.No;
            }
        }
        // Validity is checked only after the dialog, so discarding works even with invalid input,
        // while saving is refused and Cancel is returned.
        if (!isValid)
        {
            Utils.MsgTaskDlg(this.Handle, "Speichern nicht möglich",
                "Einige Eingaben sind ungültig oder unvollständig.", TaskDialogIcon.ShieldErrorRedBar);
            return DialogResult.Cancel;
        }

        {
            try
            {   // einfaches Speichern wird bevorzugt
                await _context.SaveChangesAsync();

                // danach WAL-Modus auf zugriffsfähige Datei weiterführen
                _context.Database.ExecuteSqlRaw("PRAGMA wal_checkpoint(TRUNCATE);"); // synchronously: EF Core's asynchronous calls fail under Mono

                // During form closing the UI is left alone; otherwise Invoke runs the button and
                // label updates on the UI thread.
                if (!isFormClosing)
                {
                    Invoke(() =>
                    {
                        this.saveTSButton.Enabled = false;
                        this.toolStripStatusLabel.Text = $"Letztes Speichern: " + DateTime.Now.ToString("HH:mm:ss");

                        if (this.tabControl.SelectedTab == addressTabPage && addressBSource.Current is Adresse)
                            this.labelLastMod.Text = DateTime.Now.ToString("d.M.yyyy HH:mm");
                    });
                }

                if (_settings.DailyBackup && File.Exists(_databaseFilePath) && Directory.Exists(_settings.BackupDirectory))
                {   // Sicherungen möglich
                    // While the form is closing, backups are awaited so they finish first;
                    // otherwise they are started without waiting.
                    if (isFormClosing)
                        await Utils.DailyBackupAsync(_databaseFilePath, _settings.BackupDirectory);
                    else
                        _ = Utils.DailyBackupAsync(_databaseFilePath, _settings.BackupDirectory);
                }

                if (_settings.AddZipBackup && File.Exists(_databaseFilePath) && !string.IsNullOrWhiteSpace(_settings.AddZipDirectory))
                {   // Sicherungen eines Wartungstages möglich
                    if (isFormClosing)
                        await Utils.UpdateZipBackupAsync(_databaseFilePath, _settings.AddZipDirectory);
                    else
                        _ = Utils.UpdateZipBackupAsync(_databaseFilePath, _settings.AddZipDirectory);
                }

                // Yes is returned only after the save and the WAL checkpoint have both succeeded.
                if (closeDB) CloseDatabaseConnection();
                return DialogResult.Yes;
            }
            catch (DbUpdateConcurrencyException ex)
            {
                // On a concurrency conflict, each affected entry is reloaded from the database, so
                // local edits to it are lost, and Abort is returned.
                Utils.MsgTaskDlg(this.Handle, "Konflikt beim Speichern",
                    "Details: " + ex.Message + "\nIhre lokalen Änderungen werden verworfen.");

                // Änderungen mit den Werten aus der Datenbank überschreiben
                foreach (var entry in ex.Entries)
                {
                    entry.Reload(); // synchronously, as above
                }

                Invoke(() =>
                {
                    this.saveTSButton.Enabled = false;
                });
                return DialogResult.Abort;
            }
            catch (Exception ex)
            {
                // Any other error is shown and Abort is returned, with the context's changes left
                // in place.
                Utils.ErrTaskDlg(this.Handle, ex);
                return DialogResult.Abort;
            }
        }
    }
}
