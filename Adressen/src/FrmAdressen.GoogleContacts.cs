/*
 * Manages the Google contacts side of the address form. It exports the contacts shown in the
 * contact grid into a new SQLite file through EF Core. It detects edits to the active contact by
 * comparing it with a snapshot, then asks whether to upload, discard or cancel. Uploads go through
 * GooglePeopleManager, which handles ETag conflicts and photo changes. It copies a local address
 * to Google and handles grid events and membership tags. The code shares _lastActiveContact,
 * _originalContactSnapshot and the pending photo fields: a contact change runs
 * ContactChanges_Check, then AskSaveContactChangesAsync, then ExecuteGoogleSaveAsync, which
 * finally refreshes the snapshot.
 */
using Google;
using Google.Apis.Auth.OAuth2;
using Google.Apis.PeopleService.v1;
using Google.Apis.PeopleService.v1.Data;
using Google.Apis.Util.Store;
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using static Adressen.cls.Utils;

namespace Adressen
{
    public partial class FrmAdressen : Form
    {
        #region Backup
        /// <summary>
        /// Asks for a target file, then shows a progress task dialog whose Created handler runs the
        /// export and navigates to a ready page. Only that page offers Yes, so a Yes result means
        /// the export finished and the user chose to open the backup as the working database.
        /// </summary>
        private async void GooglebackupToolStripMenuItem_Click(object? sender, EventArgs e)
        {
            #region Validation
            // An empty contact grid ends the handler with a message before any file dialog or
            // database is created.
            if (contactDGV.Rows.Count == 0)
            {
                Adressen.cls.Utils.MsgTaskDlg(this.Handle, "Keine Daten zum Speichern", "Es sind keine Google-Kontaktdaten vohanden.");
                return;
            }
            #endregion

            saveFileDialog.Filter = "SQLite Database File (*.adb)|*.adb|All files (*.*)|*.*";
            saveFileDialog.Title = "Wähle einen Speicherort";
            saveFileDialog.FileName = "GoogleKontakte.adb";
            // When the configured database folder does not exist, the dialog starts in the folder
            // of the current database file instead.
            saveFileDialog.InitialDirectory = Directory.Exists(_settings.DatabaseFolder)
                ? _settings.DatabaseFolder
                : Path.GetDirectoryName(_databaseFilePath is "" ? null : _databaseFilePath); // net48 throws on ""

            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                string backupPath = saveFileDialog.FileName;
                tabControl.SelectedTab = addressTabPage;

                try
                {
                    // The ready page is built first so the progress page's handler can navigate to
                    // it; navigation keeps the same dialog, so the button clicked there becomes
                    // the return value of ShowDialog below.
                    TaskDialogPage readyPage = new TaskDialogPage
                    {
                        Caption = appLong,
                        Heading = "Backup erfolgreich",
                        Text = $"Die Google-Kontakte wurden erfolgreich in\n{backupPath} gespeichert.\n\nMöchtest du die Datei jetzt öffnen?",
                        Buttons = { TaskDialogButton.Yes, TaskDialogButton.No },
                        Footnote = "Bitte beachte, dass das Backup insofern unvollständig ist, dass nur\ndie in diesem Programm verwendeten Felder gesichert wurden.",
                        AllowCancel = true,
                        Icon = TaskDialogIcon.ShieldSuccessGreenBar,
                        SizeToContent = true
                    };
                    TaskDialogButton closeButton = TaskDialogButton.Close;
                    // The disabled Close button keeps the user from dismissing the progress page
                    // mid-export; only the error path below closes it.
                    closeButton.Enabled = false;
                    TaskDialogPage progressPage = new TaskDialogPage
                    {
                        Caption = appLong,
                        Heading = "Bitte warten…",
                        Text = $"Fotos werden heruntergeladen…",
                        Icon = TaskDialogIcon.None,
                        ProgressBar = new TaskDialogProgressBar
                        {
                            State = TaskDialogProgressBarState.Marquee
                        },
                        Buttons = { closeButton }
                    };

                    // Created fires once the dialog is on screen, so the export runs while its
                    // message loop is alive. Exceptions are handled inside the async lambda
                    // because nothing awaits it.
                    progressPage.Created += async (s, args) =>
                    {
                        try
                        {
                            await SaveGoogleContactsLocal(backupPath);
                            progressPage.Navigate(readyPage);
                        }
                        catch (Exception ex)
                        {
                            // Closing the dialog on failure makes ShowDialog return something
                            // other than Yes, so the database switch below is skipped.
                            if (progressPage.BoundDialog != null)
                            {
                                progressPage.BoundDialog?.Close();
                            }

                            // For an AggregateException the first inner exception supplies the
                            // type name and message shown to the user.
                            Exception realException = ex;
                            if (ex is AggregateException aggEx && aggEx.InnerExceptions.Count > 0)
                            {
                                realException = aggEx.InnerExceptions[0];
                            }

                            Adressen.cls.Utils.MsgTaskDlg(this.Handle, realException.GetType().Name,
                                realException.Message + "\nDer Backupvorgang wird abgebrochen!",
                                TaskDialogIcon.ShieldWarningYellowBar);
                        }
                    };

                    // ShowDialog blocks until the dialog closes, whether after an error or a Yes
                    // or No on the ready page.
                    if (TaskDialog.ShowDialog(this.Handle, progressPage, TaskDialogStartupLocation.CenterOwner) == TaskDialogButton.Yes)
                    {
                        // When a local database is bound, it is saved before the connection moves
                        // to the backup file.
                        if (addressBSource != null)
                        {
                            await SaveSQLDatabaseAsync(true, false, false);
                        }
                        await ConnectSQLDatabaseAsync(backupPath);
                        SetSearchTextIgnoreChange(string.Empty);
                    }
                }
                catch (Exception ex)
                {
                    Adressen.cls.Utils.ErrTaskDlg(this.Handle, ex);
                }
            }
        }

        /// <summary>
        /// Creates the new database on a worker thread, then builds one Adresse per grid contact.
        /// It copies every dataFields property found on both types and writable on Adresse,
        /// downloads the photo and attaches groups. All rows are written by the single
        /// SaveChangesAsync at the end.
        /// </summary>
        private async Task SaveGoogleContactsLocal(string backupPath)
        {
            await Task.Run(() => CreateNewDatabase(backupPath, false));

            // The grid may be bound either directly to a contact list or through a BindingSource.
            // If neither yields contacts, the method returns after creating the empty database
            // file.
            var gContacts = contactDGV.DataSource as IEnumerable<Adressen.cls.Contact> 
                          ?? (contactDGV.DataSource as BindingSource)?.DataSource as IEnumerable<Adressen.cls.Contact>;

            if (gContacts == null) return;

            using var dbContext = new Adressen.cls.AdressenDbContext(backupPath);
            // The cache gives each group name one shared Gruppe entity, case-insensitively, so
            // "Familie" on one contact and "familie" on another add one group, not two.
            var groupCache = new Dictionary<string, Adressen.cls.Gruppe>(StringComparer.OrdinalIgnoreCase);

            var contactType = typeof(Adressen.cls.Contact);
            var adresseType = typeof(Adressen.cls.Adresse);

            foreach (var gContact in gContacts)
            {
                var localAddress = new Adressen.cls.Adresse();

                foreach (var field in dataFields)
                {
                    // Example: a field present on Contact but missing on Adresse gives a null
                    // localProp and is skipped, so only the common fields reach the backup.
                    var googleProp = contactType.GetProperty(field);
                    var localProp = adresseType.GetProperty(field);

                    if (googleProp != null && localProp != null && localProp.CanWrite)
                    {
                        object? val = googleProp.GetValue(gContact);
                        // SetValue throws if the property types differ; the exception ends the
                        // export and reaches the error branch of the progress page handler.
                        localProp.SetValue(localAddress, val);
                    }
                }

                if (!string.IsNullOrEmpty(gContact.PhotoUrl))
                {
                    try
                    {
                        // Photos are downloaded one contact at a time. A failed or empty download
                        // leaves that contact without a Foto but keeps it in the backup.
                        var bytes = await Adressen.cls.HttpService.Client.GetByteArrayAsync(gContact.PhotoUrl);
                        if (bytes != null && bytes.Length > 0)
                        {
                            localAddress.Foto = new Adressen.cls.Foto { Fotodaten = bytes };
                        }
                    }
                    catch { }
                }

                // Blank or whitespace group names are skipped so no nameless Gruppe is created.
                var validGroups = gContact.GroupNames.Where(n => !string.IsNullOrWhiteSpace(n));
                foreach (var gName in validGroups)
                {
                    if (!groupCache.TryGetValue(gName, out var sharedGroup))
                    {
                        sharedGroup = new Adressen.cls.Gruppe { Name = gName };
                        groupCache[gName] = sharedGroup;
                    }
                    localAddress.Gruppen.Add(sharedGroup);
                }

                // Only tracked by the context here; nothing from this loop reaches the file before
                // SaveChangesAsync.
                dbContext.Adressen.Add(localAddress);
            }

            await dbContext.SaveChangesAsync();
        }
        #endregion

        private void ContactDGV_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Headerauswahl nur mit rechter Maustaste
            if(e.Button == MouseButtons.Right) ColumnSelectToolStripMenuItem_Click(this.contactDGV, e);
        }

        private void ContactDGV_MouseDown(object? sender, MouseEventArgs e)
        {
            // das KontextMenü umfunktioniert sich, um unnötige Aufrufe von Changes_Check zu vermeiden
            if (e.Button == MouseButtons.Right)
            {
                // The hit test limits the row selection and context menu to right-clicks on a
                // cell; header or empty-area clicks do nothing here.
                DataGridView.HitTestInfo hit = contactDGV.HitTest(e.X, e.Y);
                if (hit.Type == DataGridViewHitTestType.Cell)
                {
                    contactDGV.Rows[hit.RowIndex].Selected = true;
                    contextDgvMenu.Show(contactDGV, new Point(e.X, e.Y));
                }
            }
        }

        // Prüft, ob node & current Contacts unterschiedlich sind
        private async Task<bool> ContactChanges_Check(bool isClosing = false)
        {
            // Returns true when the caller may leave the active contact and false to keep it. A
            // check already in progress, or a call within 500 ms of the last dialog, answers false
            // at once. With no active contact or snapshot there is nothing to compare, so leaving
            // is allowed.
            if (_isCheckingContactChanges) return false;
            // Debounce: Wenn wir weniger als 500ms nach Schließen des Dialogs sind, ignorieren
            if ((DateTime.Now - _lastDialogInteraction).TotalMilliseconds < 500) return false;

            if (_lastActiveContact == null || _originalContactSnapshot == null)
                return true;

            // The guard is set before the try, so the finally block always clears it, even when
            // the dialog or an upload throws.
            _isCheckingContactChanges = true;
            try
            {
                contactDGV.CausesValidation = false;
                addressDGV.CausesValidation = false;
                bool valid = true;
                try
                {
                    // CausesValidation temporär ausschalten, um harte Aborts zu verhindern
                    valid = this.ValidateChildren(ValidationConstraints.Enabled);

                    // Committing the cell edit and the binding source edit writes a value still
                    // being typed into _lastActiveContact, so the comparison below includes it.
                    if (contactDGV.IsCurrentCellInEditMode) contactDGV.EndEdit();
                    contactBSource.EndEdit();
                }
                finally
                {
                    // Eigentliche Referenzen wieder herstellen
                    contactDGV.CausesValidation = true;
                    addressDGV.CausesValidation = true;
                }
                // A failed validation keeps the user on the contact without any dialog.
                if (!valid) return false;

                var currentContact = _lastActiveContact;

                // An empty ResourceName marks a contact that exists only in the local list and was
                // never created on Google.
                bool isNewContact = string.IsNullOrEmpty(currentContact.ResourceName);

                #region Änderungsprüfung
                bool hasRealChange = HasRealContactChanges(currentContact, _originalContactSnapshot);

                if (!hasRealChange)
                {
                    // An unchanged contact that was never uploaded is dropped from the list rather
                    // than kept as an empty entry.
                    if (isNewContact)
                    {
                        RemoveContactFromList(currentContact);
                    }
                    return true;
                }
                #endregion

                // TaskDialog
                var result = await AskSaveContactChangesAsync(isClosing);
                // This timestamp feeds the 500 ms debounce at the top, so grid events raised while
                // the dialog closes do not open it again.
                _lastDialogInteraction = DateTime.Now;

                if (result == DialogResult.Cancel)
                {
                    return false;
                }

                // Discard removes a never-uploaded contact. An existing one gets its values back
                // from the snapshot, and ResetCurrentItem refreshes the bound controls except
                // while the form is closing.
                if (result == DialogResult.No) // "Verwerfen"
                {
                    if (isNewContact)
                    {
                        RemoveContactFromList(currentContact);
                    }
                    else
                    {
                        currentContact.CopyFrom(_originalContactSnapshot);
                        if (!isClosing) contactBSource.ResetCurrentItem();
                    }
                }

                // Yes after a successful upload, and None when the dialog found nothing to list,
                // both let the caller move on.
                return true;
            }
            finally
            {
                _isCheckingContactChanges = false;
            }
        }

        /// <summary>
        /// Shows a question dialog that lists the changed fields and any photo change, with a
        /// detailed diff in its expander. Hochladen navigates to a progress page that uploads. The
        /// result is Yes after a successful upload, No for Verwerfen and Cancel otherwise. None
        /// comes back when there is no snapshot or nothing changed.
        /// </summary>
        private async Task<DialogResult> AskSaveContactChangesAsync(bool isClosing)
        {
            if (_originalContactSnapshot == null || _lastActiveContact == null) return DialogResult.None;

            var changedFields = _lastActiveContact.GetChangedFields(_originalContactSnapshot);
            bool hasPhotoChange = _pendingPhotoImage != null || _pendingPhotoDelete;

            if (changedFields.Count == 0 && !hasPhotoChange)
                return DialogResult.None;

            var nameParts = new[] { _lastActiveContact.Vorname, _lastActiveContact.Nachname }.Where(s => !string.IsNullOrWhiteSpace(s));
            string name = string.Join(" ", nameParts);

            // Example: two changed fields plus a deleted photo give totalChanges 3, the plural
            // "Änderungen" and the text "3 Bereiche wurden geändert:" followed by three bullets.
            int totalChanges = changedFields.Count + (hasPhotoChange ? 1 : 0);
            string mainInstruction = $"Möchtet du die Änderung{(totalChanges > 1 ? "en" : "")} speichern?";

            // Capitalises only the first letter, e.g. "nachname" becomes "• Nachname"; each field
            // name must be non-empty because f[0] is read.
            string changeList = string.Join("\n", changedFields.Select(f => $"• {char.ToUpper(f[0]) + f.Substring(1)}"));
            // A pending delete is listed in place of a pending new image.
            if (_pendingPhotoDelete) changeList += "\n• Foto (gelöscht)";
            else if (_pendingPhotoImage != null) changeList += "\n• Foto (geändert)";

            string content = totalChanges == 1
                    ? "Ein Bereich wurde geändert:\n" + changeList
                    : $"{totalChanges} Bereiche wurden geändert:\n{changeList}";

            string detailedDiff = Adressen.cls.Utils.GenerateDetailedDiff(_lastActiveContact, _originalContactSnapshot, this.dataFields);

            // AllowCloseDialog false keeps Hochladen from closing the dialog; its Click handler
            // navigates to the progress page instead.
            var btnSave = new TaskDialogButton("&Hochladen", true, true) { AllowCloseDialog = false };
            var btnDiscard = new TaskDialogButton("&Verwerfen", true, true);
            var btnCancel = TaskDialogButton.Cancel;

            // The bitmap and icon are disposed only after ShowDialog below returns, because the
            // blocking call happens inside both using blocks.
            using (Bitmap qest32 = Properties.Resources.question32)
            {
                using (TaskDialogIcon icon = new(qest32))
                {
                    var pageMain = new TaskDialogPage
                    {
                        Caption = "Google Kontakte",
                        Heading = mainInstruction,
                        Text = content,
                        Icon = icon,
                        Buttons = { btnSave, btnDiscard, btnCancel },
                        DefaultButton = btnSave,
                        AllowCancel = true,
                        Expander = new TaskDialogExpander
                        {
                            Text = detailedDiff,
                            Position = TaskDialogExpanderPosition.AfterText,
                        }
                    };

                    bool saveSuccess = false;

                    // Neues CTS
                    _googleCts?.Dispose();
                    // The previous token source is disposed and replaced. Cancelling the source
                    // stored in _googleCts makes ExecuteGoogleSaveAsync throw
                    // OperationCanceledException.
                    _googleCts = new CancellationTokenSource();
                    var token = _googleCts.Token;

                    var pageProgress = new TaskDialogPage
                    {
                        Caption = "Google Kontakte",
                        Heading = "Bitte warten…",
                        Text = $"Daten werden an Google übertragen.",
                        Icon = TaskDialogIcon.Information,
                        Buttons = { TaskDialogButton.Close },
                        ProgressBar = new TaskDialogProgressBar
                        {
                            State = TaskDialogProgressBarState.Marquee
                        }
                    };
                    // With Close disabled the progress page cannot be dismissed during the upload;
                    // only the Created handler closes it.
                    pageProgress.Buttons[0].Enabled = false;

                    btnSave.Click += (s, e) =>
                    {
                        pageMain.Navigate(pageProgress);
                    };

                    // Every outcome closes the dialog, but saveSuccess is set only after a full
                    // upload. That flag, not the dialog result, decides the return value below.
                    pageProgress.Created += async (s, e) =>
                    {
                        try
                        {
                            await ExecuteGoogleSaveAsync(_lastActiveContact, changedFields, token);
                            saveSuccess = true;
                            pageProgress.BoundDialog?.Close();
                        }
                        catch (OperationCanceledException)
                        {
                            pageProgress.BoundDialog?.Close();
                        }
                        catch (Exception ex)
                        {
                            pageProgress.BoundDialog?.Close();
                            this.Invoke(() => MsgTaskDlg(this.Handle, $"Fehler beim Kopieren", ex.Message));
                        }
                    };

                    // After a failed or cancelled upload the dialog is closed by code, so
                    // qestResult is not btnDiscard and the method returns Cancel, keeping the user
                    // on the contact.
                    var qestResult = TaskDialog.ShowDialog(this.Handle, pageMain, TaskDialogStartupLocation.CenterOwner);

                    if (saveSuccess)
                    {
                        // Once uploaded, the save toolbar button is disabled, except while the
                        // form is closing.
                        if (!isClosing) saveTSButton.Enabled = false;
                        return DialogResult.Yes;
                    }
                    else if (qestResult == btnDiscard)
                    {
                        // Discarding drops the pending photo change and shows the contact's
                        // existing photo again.
                        ClearPendingPhoto();
                        ShowPhotoInPictureBox(_lastActiveContact);
                        return DialogResult.No;
                    }
                    else // cancel
                    {
                        return DialogResult.Cancel;
                    }
                }
            }
        }

        /// <summary>
        /// A new contact, one without ResourceName, is created with its pending photo in one call.
        /// An existing contact gets its changed text fields updated with conflict retries, then the
        /// photo is deleted or replaced and PhotoUrl and ETag are refreshed. On success the pending
        /// photo is cleared and a fresh snapshot is taken, so later checks compare against the
        /// uploaded state.
        /// </summary>
        private async Task ExecuteGoogleSaveAsync(Adressen.cls.Contact contactToSave, List<string> changedFields, CancellationToken token)
        {
            // Bricht sofort ab, wenn der Benutzer auf "Abbrechen" geklickt hat
            token.ThrowIfCancellationRequested();

            // The manager is created for each save from the stored client secret path and token
            // directory.
            var manager = new Adressen.cls.GooglePeopleManager(secretPath, tokenDir);

            // A. Neuer Kontakt (ResourceName Is Null): Textdaten erstellen, danach Foto hochladen
            if (string.IsNullOrEmpty(contactToSave.ResourceName))
            {
                await manager.CreateContactAsync(contactToSave, _pendingPhotoImage, _pendingPhotoFormat, token);
            }
            else
            {
                // B. Textdaten updaten
                if (changedFields.Count > 0)
                {
                    // A conflict the user decides to overwrite loads the current online state and
                    // runs the update again. The loop ends on success; a decline throws
                    // OperationCanceledException, and any other error is rethrown.
                    bool retry;
                    do
                    {
                        retry = false;
                        try
                        {
                            // The original snapshot and the group dictionary go along with the
                            // changed fields, so the manager can map them onto the stored Google
                            // person.
                            await manager.UpdateContactAsync(contactToSave, changedFields, contactGroupsDict, _originalContactSnapshot, true, token);
                        }
                        catch (GoogleApiException ex) when (ex.HttpStatusCode == HttpStatusCode.PreconditionFailed ||
                                                         ex.HttpStatusCode == HttpStatusCode.BadRequest ||
                                                         ex.HttpStatusCode == HttpStatusCode.Conflict)
                        {
                            // Tiefere Klärung, ob es wirklich ein ETag-Mismatch ist
                            if (ex.Message.Contains("etag", StringComparison.OrdinalIgnoreCase)
                             || ex.Message.Contains("precondition", StringComparison.OrdinalIgnoreCase))
                            {
                                // Only 412, 400 or 409 errors whose message mentions "etag" or
                                // "precondition" count as a conflict; any other error with these
                                // codes is rethrown unchanged.
                                bool overwrite = false;

                                // Invoke runs the question on the form's thread and waits for the
                                // answer; Item1 of the returned tuple is taken as the decision to
                                // overwrite.
                                this.Invoke(() =>
                                {
                                    overwrite = Adressen.cls.Utils.YesNo_TaskDialog(this, "Konflikt beim Speichern",
                                        "Dieser Kontakt wurde in der Zwischenzeit online (z. B. auf einem Smartphone) geändert.",
                                        "Möchtest du das Speichern erzwingen und die Online-Version mit deinen lokalen Eingaben überschreiben?").Item1;
                                });
                                if (overwrite)
                                {
                                    // ETag neu laden quasi forcieren
                                    var freshPerson = await manager.GetRawPersonAsync(contactToSave.ResourceName, token);
                                    // Only the raw person and ETag are replaced; the local field
                                    // values in contactToSave stay as typed, so the retried update
                                    // writes them over the online version.
                                    contactToSave.RawGooglePerson = freshPerson; // Damit UpdateContactAsync den Stand prüfen kann
                                    contactToSave.ETag = freshPerson.ETag;

                                    retry = true; // Erneuter Durchlauf der do-while-Schleife
                                }
                                else
                                {
                                    // User hat abgebrochen: nothing was uploaded, so the save does not count as done
                                    ClearPendingPhoto();
                                    // This exception reaches the progress handler's quiet-close
                                    // branch, so AskSaveContactChangesAsync returns Cancel and the
                                    // user stays on the contact.
                                    throw new OperationCanceledException();
                                }
                            }
                            else throw;
                        }
                    } while (retry);
                }

                // Alte URL speichern, bevor sie im Update des Kontakts überschrieben wird
                var oldPhotoUrl = contactToSave.PhotoUrl;

                // C. Foto Update
                if (_pendingPhotoDelete)
                {
                    // After a delete the old URL is dropped from the photo cache. When the call
                    // returns no ETag, the person is fetched again so the next update starts from
                    // a current ETag.
                    var (newPhotoUrl, etag) = await manager.DeleteContactPhotoAsync(contactToSave.ResourceName, token);
                    Adressen.cls.Contact.RemoveFromPhotoCache(oldPhotoUrl);
                    contactToSave.PhotoUrl = newPhotoUrl;
                    if (!string.IsNullOrEmpty(etag)) contactToSave.ETag = etag;
                    else
                    {
                        var updatedPerson = await manager.GetRawPersonAsync(contactToSave.ResourceName, token);
                        contactToSave.ETag = updatedPerson.ETag;
                        contactToSave.RawGooglePerson = updatedPerson;
                    }

                }
                else if (_pendingPhotoImage != null && _pendingPhotoFormat != null)
                {
                    // The new URL replaces PhotoUrl only when one was returned; a missing ETag is
                    // again filled by reloading the person.
                    var (newPhotoUrl, etag) = await manager.UpdateContactPhotoAsync(contactToSave.ResourceName, _pendingPhotoImage, _pendingPhotoFormat, token);
                    if (!string.IsNullOrEmpty(newPhotoUrl)) contactToSave.PhotoUrl = newPhotoUrl;
                    if (!string.IsNullOrEmpty(etag)) contactToSave.ETag = etag;
                    else
                    {
                        var updatedPerson = await manager.GetRawPersonAsync(contactToSave.ResourceName, token);
                        contactToSave.ETag = updatedPerson.ETag;
                        contactToSave.RawGooglePerson = updatedPerson;
                    }
                }
                // A cancellation requested during the photo step throws here, before the pending
                // photo is cleared and the snapshot refreshed.
                token.ThrowIfCancellationRequested();
            }

            // Foto-Status bereinigen
            ClearPendingPhoto();
            // Cloning the saved contact as the new snapshot makes HasRealContactChanges report no
            // changes until the next edit.
            _originalContactSnapshot = (Adressen.cls.Contact)contactToSave.Clone();
            contactToSave.ResetSearchCache();
            return;
        }

        // Löscht nur den Kontakt aus der (Cache-)Datensatzliste
        private void RemoveContactFromList(Adressen.cls.Contact contact)
        {
            // The flag makes ContactDGV_RowValidating return early while the row disappears, so
            // removing the contact does not start another change check.
            isSelectionChanging = true;
            try
            {
                contactBSource.Remove(contact);
                ClearPendingPhoto();
                // With both references cleared, the next ContactChanges_Check returns true at
                // once.
                this._lastActiveContact = null;
                this._originalContactSnapshot = null;
            }
            finally
            {
                isSelectionChanging = false;
            }
        }

        // Vergleicht die Datenfelder, Gruppen und ausstehende Fotoänderungen
        private bool HasRealContactChanges(Adressen.cls.Contact? current, Adressen.cls.Contact? original)
        {
            // The same reference, including both null, means no change, and exactly one null means
            // a change. A pending photo change counts before any field is compared. Strings are
            // compared ordinally with null equal to empty: null and "" match, but "Anna" and
            // "anna" differ.
            if (ReferenceEquals(current, original)) return false;
            if (current == null || original == null) return true;
            if (_pendingPhotoImage != null || _pendingPhotoDelete) return true;

            Type contactType = typeof(Adressen.cls.Contact);
            foreach (string field in dataFields)
            {
                PropertyInfo? prop = contactType.GetProperty(field);
                // Names in dataFields without a matching Contact property are skipped.
                if (prop == null) continue;

                object? currentValue = prop.GetValue(current);
                object? originalValue = prop.GetValue(original);

                if (prop.PropertyType == typeof(string))
                {
                    // null und leer gelten als gleich
                    string currentText = currentValue as string ?? string.Empty;
                    string originalText = originalValue as string ?? string.Empty;
                    if (!string.Equals(currentText, originalText, StringComparison.Ordinal)) return true;
                }
                else if (!object.Equals(currentValue, originalValue))
                {
                    // Non-string values use object.Equals, so boxed numbers or dates compare by
                    // value.
                    return true;
                }
            }

            var currentGroups = current.GroupNames ?? new List<string>();
            var originalGroups = original.GroupNames ?? new List<string>();
            // Groups are compared as sorted lists: ["B","A"] equals ["A","B"], while ["A","A"]
            // differs from ["A","B"] despite the equal counts.
            if (currentGroups.Count != originalGroups.Count) return true;
            if (!currentGroups.OrderBy(x => x).SequenceEqual(originalGroups.OrderBy(x => x))) return true;

            return false;
        }

        #region Google Kopieren
        // Variante mit 'Progress, der sich löscht, sobald der Task fertig ist; Handling der Exceptions im Calling Code
        private async Task<bool> CopyLocalToGoogleAsync(Adressen.cls.Adresse localAddress)
        {
            // Maps the address to a new Contact through same-named writable properties and group
            // names, then creates it on Google inside a progress dialog. It returns true only when
            // the dialog reports success and a contact came back; mapping errors are shown and
            // give false.
            Adressen.cls.Contact? createdContact = null;

            // Objekt erstellen (synchron & schnell)
            Adressen.cls.Contact newGoogleContact = new Adressen.cls.Contact();
            try
            {
                // Adresse (local) → Contact (Google)
                Type localType = typeof(Adressen.cls.Adresse);
                Type googleType = typeof(Adressen.cls.Contact);
                foreach (string key in dataFields)
                {
                    // A key missing on Adresse yields null, which is still written to a matching
                    // Contact property; for a value-type property SetValue throws and the catch
                    // below returns false.
                    object? localValue = localType.GetProperty(key)?.GetValue(localAddress);

                    // Exakt gleichen Namen in Google suchen
                    PropertyInfo? googleProp = googleType.GetProperty(key);

                    // Prüfen, ob Zielfeld existiert und setzbar ist
                    if (googleProp != null && googleProp.CanWrite)
                    {
                        googleProp.SetValue(newGoogleContact, localValue);
                    }
                }
                // Gruppen (3.)
                if (localAddress.Gruppen != null)
                {
                    // Only the group names are carried over; Google-side group handling is left to
                    // CreateContactAsync.
                    newGoogleContact.GroupNames = localAddress.Gruppen.Select(g => g.Name).ToList();
                }
            }
            catch (Exception ex)
            {
                // Fehler beim Mapping (z.B. falsche Typen) hier fangen
                Adressen.cls.Utils.ErrTaskDlg(this.Handle, ex);
                return false;
            }
            // Bild-Objekt erst im Worker laden, nicht im UI-Thread!

            bool upload = await Adressen.cls.Utils.RunWithProgressDialogAsync(
            this,
            "Google Upload",
            "Kontakt wird erstellt…",
            async token =>
            {
                // Runs as the worker delegate of RunWithProgressDialogAsync. Unreadable photo
                // bytes are ignored, so the contact is created without a photo and a null format.
                // The bitmap is disposed in the finally block once the upload returns, and the
                // result is kept in the captured createdContact for use after the dialog.
                Image? imageToUpload = null;
                try
                {
                    // Foto; Image-Objekt erstellen (im Worker!)
                    if (localAddress.Foto?.Fotodaten != null && localAddress.Foto.Fotodaten.Length > 0)
                    {
                        try
                        {
                            var ms = new MemoryStream(localAddress.Foto.Fotodaten);
                            imageToUpload = new Bitmap(ms);
                        }
                        catch { } // Bildfehler ignorieren, damit Upload trotzdem klappt
                    }

                    // GooglePeopleManager erzeugen
                    var googleAccountManager = new Adressen.cls.GooglePeopleManager(secretPath, tokenDir);

                    // Erstellung auf Google Server
                    // createdContact an outer Variable zuweisen
                    createdContact = await googleAccountManager.CreateContactAsync(newGoogleContact, imageToUpload, imageToUpload?.RawFormat, token);
                }
                finally
                {
                    // aufräumen
                    imageToUpload?.Dispose();
                }
            });

            if (upload && createdContact != null)
            {
                try
                {
                    // When the full list exists, the new contact is sorted in, the list is rebound
                    // and the position comes from IndexOf after sorting; otherwise it is appended
                    // to the binding source and selected at the end.
                    _allGoogleContacts?.Add(createdContact);

                    if (_allGoogleContacts != null)
                    {
                        Adressen.cls.Utils.SortContacts(_allGoogleContacts);
                        contactBSource.DataSource = _allGoogleContacts;
                        contactBSource.ResetBindings(false);
                        int index = _allGoogleContacts.IndexOf(createdContact);
                        if (index >= 0) contactBSource.Position = index;
                    }
                    else
                    {
                        contactBSource.Add(createdContact);
                        contactBSource.Position = contactBSource.Count - 1;
                    }
                    // Setting both the active contact and its snapshot makes the new contact count
                    // as unchanged.
                    _lastActiveContact = createdContact;
                    _originalContactSnapshot = (Adressen.cls.Contact)createdContact.Clone();
                    return true;
                }
                catch (Exception ex)
                {
                    Adressen.cls.Utils.ErrTaskDlg(this.Handle, ex);
                    return false;
                }
            }
            return false;
        }
        #endregion


        private void ContactBindingSource_ListChanged(object? sender, ListChangedEventArgs e)
        {
            // Every change in the contact list refreshes the save button state.
            UpdateSaveButton();
        }

        private async void ContactDGV_RowValidating(object? sender, DataGridViewCellCancelEventArgs e)
        {
            // Programmatic selection changes and validations while the grid lacks focus skip the
            // change check.
            if (isSelectionChanging || !contactDGV.ContainsFocus) return;

            bool mayLeave = await ContactChanges_Check();
            // A false result from ContactChanges_Check sets e.Cancel.
            if (!mayLeave) e.Cancel = true;
        }

        private void ContactDGV_DataError(object? sender, DataGridViewDataErrorEventArgs e)
        {
            // Index and argument data errors are suppressed without an exception; all other errors
            // keep the grid's default handling.
            if (e.Exception is System.IndexOutOfRangeException || e.Exception is ArgumentException)
            {
                e.Cancel = true;
                e.ThrowException = false;
            }
        }

        private void ContactDGV_Scroll(object? sender, ScrollEventArgs? e)
        {
            // Nur vertikales Scrollen wichtig
            if (e.ScrollOrientation == ScrollOrientation.VerticalScroll)
            {
                // The top visible row is kept so ContactDGV_DataBindingComplete can scroll back to
                // it after a rebind.
                this._savedContactScrollIndex = contactDGV.FirstDisplayedScrollingRowIndex;
            }
        }

        private void ContactDGV_SelectionChanged(object? sender, EventArgs e)
        {
            // Letzten Scroll-Stand speichern
            if (contactDGV.FirstDisplayedScrollingRowIndex >= 0)
            {
                // A negative index means no row is displayed; the saved value is then left
                // unchanged.
                _savedContactScrollIndex = contactDGV.FirstDisplayedScrollingRowIndex;
            }
        }

        private void ContactDGV_DataBindingComplete(object? sender, DataGridViewBindingCompleteEventArgs e)
        {
            // The restore is queued with InvokeAsync to run after binding finishes. The index is
            // checked again there because the row count may have changed, and any scrolling error
            // is ignored.
            if (_savedContactScrollIndex >= 0 && _savedContactScrollIndex < contactDGV.RowCount)
            {
                contactDGV.InvokeAsync(() =>
                {
                    // Nochmals prüfen, ob contactDGV inzwischen gefüllt wurde
                    try
                    {
                        if (_savedContactScrollIndex < contactDGV.RowCount)
                            contactDGV.FirstDisplayedScrollingRowIndex = _savedContactScrollIndex;
                    }
                    catch { }
                });
            }
        }
        #region Tags
        /// <summary>
        /// Rebuilds the set of all memberships from "★" plus the distinct group names in the SQLite
        /// context; both addressBSource and _context must exist. UnionWith drops names already in
        /// the set.
        /// </summary>
        private void PopulateMemberships()
        {
            // Für die Anzeige oder Filter die __lokale__ Datenbank nutzen
            if (addressBSource == null || _context == null) return;

            allAddressMemberships.Clear();
            allAddressMemberships.Add("★");

            // Daten aus SQLite holen
            var dbGroups = _context.Gruppen
                                    .Select(g => g.Name)
                                    .Distinct()
                                    .ToList();

            allAddressMemberships.UnionWith(dbGroups);
            UpdateTagComboBoxDataSource();
        }


        /// <summary>
        /// Fills the current-address memberships from the Gruppen of the selected address; with no
        /// current address the set stays empty, and the tags and combo box are refreshed either
        /// way.
        /// </summary>
        private void LoadGroupsForCurrentAddress()
        {
            // 1. Daten löschen
            curAddressMemberships.Clear();

            var current = addressBSource.Current as Adressen.cls.Adresse;
            if (current != null)
            {
                foreach (var g in current.Gruppen) curAddressMemberships.Add(g.Name);
            }

            UpdateMembershipTags();
            UpdateTagComboBoxDataSource();
        }

        // Update displayed membership tags
        private void UpdateMembershipTags()
        {
            // The tab is read once per rebuild, and each delete handler captures that value, so a
            // tag always edits the set of the tab it was built for.
            bool isContactTab = tabControl.SelectedTab == contactTabPage;
            SortedSet<string> currentTags = isContactTab ? curContactMemberships : curAddressMemberships;

            // The panel is rebuilt completely on each call from the sorted set, so tags appear in
            // sorted order.
            flowLayoutPanel.Controls.Clear();

            foreach (string t in currentTags)
            {
                Adressen.cls.TagControl tag = new Adressen.cls.TagControl { Text = t, Membership = t };

                tag.DeleteClick += (sender, e) =>
                {
                    if (sender is Adressen.cls.TagControl tagSender)
                    {
                        string? membershipToRemove = tagSender.Membership;
                        if (string.IsNullOrEmpty(membershipToRemove)) return;

                        // On the contact tab the set is edited first, then pushed to the contact
                        // by UpdateCurrentContactMemberships.
                        if (isContactTab)
                        {
                            curContactMemberships.Remove(membershipToRemove);
                            UpdateMembershipTags();
                            UpdateCurrentContactMemberships();
                            UpdateSaveButton();
                        }
                        else
                        {
                            if (addressBSource.Current is Adressen.cls.Adresse currentAddr)
                            {
                                // On the address tab the group is matched case-insensitively and
                                // removed from the entity's Gruppen; the set and the display
                                // change only when such a group was found.
                                var groupToRemove = currentAddr.Gruppen.FirstOrDefault(g => g.Name.Equals(membershipToRemove, StringComparison.OrdinalIgnoreCase));
                                if (groupToRemove != null)
                                {
                                    currentAddr.Gruppen.Remove(groupToRemove);
                                    curAddressMemberships.Remove(membershipToRemove);
                                    UpdateMembershipTags();
                                    UpdateTagComboBoxDataSource();
                                    UpdatePlaceholderVis();
                                    UpdateSaveButton();
                                }
                            }
                        }
                    }
                };
                flowLayoutPanel.Controls.Add(tag);
            }
            // The placeholder visibility follows the number of tags just added.
            UpdatePlaceholderVis();
        }
        #endregion
    }
}
