#pragma warning disable WFO5001

using System.Drawing.Imaging;
using System.ComponentModel;
using System.Data;
using System.IO.Compression;
using System.Media;
using System.Reflection;
using System.Resources;
using Adressen.cls;
using Adressen.Properties;
using Google.Apis.Util;
using Microsoft.EntityFrameworkCore;
using Microsoft.Win32;

namespace Adressen {
    public partial class FrmAdressen : Form {
        /// <summary>
        /// The first pass always cancels the close so the async saves and disposal can finish; the
        /// handler then sets _isClosing and calls Close() again, and that second pass returns here
        /// so the close goes through.
        /// </summary>
        private async void FrmAdressen_FormClosing(object? sender, FormClosingEventArgs e) {
            if (this._isClosing) return;
            e.Cancel = true;
            this._googleCts?.Cancel();
            this.detailTimer.Stop();
            if(this._context != null) {
                // Returning while e.Cancel is still true keeps the form open; this happens when
                // the user cancels the database save prompt.
                if(await this.SaveSQLDatabaseAsync(false, false, true) == DialogResult.Cancel)
                    return;
            }
            // A false result from the contact change check also aborts the close, with the form
            // still usable.
            if(await this.ContactChanges_Check(true) == false) return;
            // Disabling validation keeps the final Close() from being blocked by a control that
            // fails validation while the form is torn down.
            this.AutoValidate = AutoValidate.Disable;
            this.Enabled = false;
            this.Cursor = Cursors.WaitCursor;
            // The monitor is disposed before the try block, so an exception thrown here escapes
            // the handler instead of being swallowed below.
            if(this._fritzMonitor != null)
                await this._fritzMonitor.DisposeAsync();
            try {
                this.SaveConfiguration();
                this._googleCts?.Dispose();
                this.CloseDatabaseConnection();
                this.addressBSource?.Dispose();
                this.contactBSource?.Dispose();
                this.searchTimer?.Dispose();
                this.debounceTimer?.Dispose();
                this.detailTimer?.Dispose();
            }
            catch(Exception) {
            }
            finally {
                // The flag is set in finally, so the repeated Close() is never cancelled again,
                // even when a disposal step throws.
                this._isClosing = true;
                this.Cursor = Cursors.Default;
                this.Enabled = true; // Mono ignores Close() of a disabled form
                this.notifyIcon.Visible = false; // else Mono's NotifyIcon finalizer fails on the closed X connection
                Close();
            }
        }

        /// <summary>
        /// isSelectionChanging stays true for the whole copy so that selection events raised by the
        /// repositioning below can tell a programmatic change from a user one; finally always
        /// resets it.
        /// </summary>
        private async void CopyTSButton_Click(object? sender, EventArgs e) {
            if(await this.ContactChanges_Check(false) == false)
                return;
            this.isSelectionChanging = true;
            try {
                if(this.tabControl.SelectedTab == this.contactTabPage && this.contactBSource.Current is Contact sourceContact) {
                    Contact newContact = (Contact)sourceContact.Clone();
                    // Clearing the resource name, ETag and photo URL makes the clone a new,
                    // unsaved contact instead of a second reference to the online entry it came
                    // from.
                    newContact.ResourceName = string.Empty;
                    newContact.ETag = string.Empty;
                    newContact.PhotoUrl = null;
                    // Falls ein Suchfilter DB-Addresse findet, ist Adresstabelle noch sichtbar bis zum "Abrequirieren" durch delete Suchfilter
                    // Also: bei aktivem Suchfilter löschen, damit wir wirklich im Kontakttabelle stehen bleiben.
                    if(!string.IsNullOrEmpty(this.searchTSTextBox.Text) || this.filterRemoveToolStripMenuItem.Visible) {
                        await this.Clear_Search_Remove_Filter();
                    }
                    if(this._allGoogleContacts == null) this._allGoogleContacts = new BindingList<Contact>();
                    this._allGoogleContacts.Add(newContact);
                    // The list is sorted after adding, so the new entry's position is only known
                    // through IndexOf afterwards.
                    Utils.SortContacts(this._allGoogleContacts);
                    this.contactBSource.ResetBindings(false); // Ensure the UI refreshes the new sorted list

                    int newIndex = this._allGoogleContacts.IndexOf(newContact);
                    if(newIndex >= 0) {
                        // Clearing this before moving Position stops the row change from writing
                        // the edit fields back into the previous entry.
                        this._lastProcessedEntry = null; /* so avoid a premature save-back when tab-change deselects within tab and before new selection sets state! */
                        this.contactBSource.Position = newIndex;
                        if(this.contactDGV.RowCount > 0 && newIndex < this.contactDGV.RowCount) {
                            // Scroll 2 rows above for context
                            this.contactDGV.FirstDisplayedScrollingRowIndex = Math.Max(0, newIndex - 2);
                            // Explicitly select the row so the user knows where they are
                            this.contactDGV.Rows[newIndex].Selected = true;

                            var firstCol = this.contactDGV.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
                            if(firstCol != null)
                                this.contactDGV.CurrentCell = this.contactDGV.Rows[newIndex].Cells[firstCol.Index];
                        }
                    }

                    this._lastActiveContact = newContact;
                    // The snapshot is taken from the new contact, so the copy only counts as
                    // changed after the user edits it; saving is enabled separately.
                    this._originalContactSnapshot = (Contact)newContact.Clone();
                    this.saveTSButton.Enabled = true;
                    this.cbAnrede.Focus();
                }
                else if(this.tabControl.SelectedTab == this.addressTabPage && this.addressBSource?.Current is Adresse sourceAddress && this._context != null) {
                    // AsNoTracking returns a detached copy, so resetting its keys below creates a
                    // new row on save and leaves the tracked original untouched.
                    Adresse? dbRow = this._context.Adressen.Include(a => a.Foto) // hinzugfügt um Fotos korrekt durchicken alles alles! befor cloning!
                        .AsNoTracking()
                        .FirstOrDefault(a => a.Id == sourceAddress.Id);
                    if(dbRow != null) {
                        // Falls ein Suchfilter DB-Addresse findet, ist Adresstabelle noch sichtbar bis zum "Abrequirieren" durch delete Suchfilter
                        // Also: bei aktivem Suchfilter löschen, damit wir wirklich im Kontakttabelle stehen bleiben.
                        if(!string.IsNullOrEmpty(this.searchTSTextBox.Text) || this.filterRemoveToolStripMenuItem.Visible) {
                            await this.Clear_Search_Remove_Filter();
                        }
                        this._lastProcessedEntry = null; /* to anticipate data-fields selection change save-back on row-change after an address is selected */
                        // Id 0 marks the row as new; the photo key is reset as well so that its
                        // Foto is inserted as a separate record and not taken to be the
                        // original's.
                        dbRow.Id = 0;  // Signal neuer Adresse (so darf die Google Kontakttabelle neue Zeile nur anhängen)
                        if(dbRow.Foto != null)
                            dbRow.Foto.Id = 0;
                        int newIndex = Utils.GetAddressInsertIndex(this.addressBSource, dbRow);
                        this.addressBSource.Insert(newIndex, dbRow);
                        // The local list starts tracking the address alone; its photo is added here.
                        if(dbRow.Foto != null)
                            this._context.Add(dbRow.Foto);
                        this.addressBSource.Position = newIndex;
                        if(this.addressDGV.RowCount > 0 && newIndex < this.addressDGV.RowCount) {
                            // Scroll 2 rows above for context
                            this.addressDGV.FirstDisplayedScrollingRowIndex = Math.Max(0, newIndex - 2);
                            // Explicitly select the row so the user knows where they are
                            this.addressDGV.Rows[newIndex].Selected = true;

                            // Set CurrentCell to the first visible column for THIS row
                            var firstCol = this.addressDGV.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
                            if(firstCol != null)
                                this.addressDGV.CurrentCell = this.addressDGV.Rows[newIndex].Cells[firstCol.Index];
                        }
                        // The copy is only tracked as Added, which raises no state change, so the
                        // title's "*" that saving reads is set here.
                        this.UpdateSaveButton();
                        this.cbAnrede.Focus();
                    }
                }
                else {
                    System.Console.Beep();
                }
            }
            catch(Exception ex) {
                Utils.ErrTaskDlg(this.Handle, ex);
            }
            finally {
                this.isSelectionChanging = false;
            }
        }

        private async Task<bool> CopyContactToAddressAsync(Contact googleKontakt) {
            try {
                Adresse address = new Adresse();
                Type contactType = typeof(Contact);
                Type addressType = typeof(Adresse);
                // Only names listed in dataFields are copied, and only where both types have the
                // property and the target can be written; the values are assigned unconverted, so
                // matching property types are assumed.
                foreach(string fieldName in this.dataFields) {
                    PropertyInfo? sourceProp = contactType.GetProperty(fieldName);
                    PropertyInfo? targetProp = addressType.GetProperty(fieldName);
                    if(sourceProp != null && targetProp != null && targetProp.CanWrite) {
                        object? value = sourceProp.GetValue(googleKontakt);
                        targetProp.SetValue(address, value);
                    }
                }
                if(googleKontakt.GroupNames != null) {
                    foreach(string gName in googleKontakt.GroupNames) {
                        // Blank names and the "★" label are never turned into groups.
                        if(string.IsNullOrWhiteSpace(gName) || gName == "★")
                            continue;
                        // Groups added earlier in this session are found first in Local,
                        // case-insensitively by ordinal; after that the set is queried by name (the
                        // column ignores case). With no context, every name becomes a new
                        // Gruppe that is not added to any set.
                        Gruppe? gruppe = this._context?.Gruppen.Local.FirstOrDefault(g => g.Name.Equals(gName, StringComparison.OrdinalIgnoreCase))
                            ?? this._context?.Gruppen.FirstOrDefault(g => g.Name == gName);
                        if(gruppe == null) {
                            gruppe = new Gruppe { Name = gName };
                            this._context?.Gruppen.Add(gruppe);
                        }
                        address.Gruppen.Add(gruppe);
                    }
                }
                if(!string.IsNullOrEmpty(googleKontakt.PhotoUrl)) {
                    try {
                        // A failed download is ignored, and the address is still created, just
                        // without a photo.
                        byte[] photoBytes = await HttpService.Client.GetByteArrayAsync(googleKontakt.PhotoUrl);
                        address.Foto = new Foto { Fotodaten = photoBytes };
                        // The local list tracks the address alone; its photo is added here.
                        this._context?.Add(address.Foto);
                    }
                    catch {
                    }
                }
                // The address is inserted at its sorted position and selected, but nothing is
                // saved here; the caller gets false only when an exception was already reported.
                int newIndex = Utils.GetAddressInsertIndex(this.addressBSource, address);
                this.addressBSource.Insert(newIndex, address);
                this.addressBSource.Position = newIndex;
                return true;
            }
            catch(Exception ex) {
                Utils.ErrTaskDlg(this.Handle, ex);
                return false;
            }
        }
#pragma warning restore WFO5001
    }
}
