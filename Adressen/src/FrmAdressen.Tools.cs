/*
 * Holds the main form's tool-menu handlers. They cover the copy-scheme settings dialog, copying a
 * cell to the clipboard, the HTML print export, the single-record print preview, vCard export and
 * import, writing mail through a mailto link, the birthday reminder and the incoming-call monitor.
 * Most handlers pick the local address tab or the contact tab from tabControl.SelectedTab and then
 * work on the matching BindingSource and DataGridView. The handlers share _settings, which is
 * written to disk through SettingsManager.Save. They also share the isSelectionChanging flag,
 * which is set around programmatic position changes, and _lastBirthdayReminderDate, which limits
 * the automatic reminder to one check per day.
 */
using Adressen.cls;
using Adressen.frm;
using Google.Apis.PeopleService.v1.Data;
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
using System.Runtime.InteropServices;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Threading;
using System.Windows.Forms;
using File = System.IO.File;
using static Adressen.cls.Utils;

namespace Adressen;

public partial class FrmAdressen : Form
{
    #region Methods

    /// <summary>
    /// Edits the copy scheme on the copy returned by DeepClone, so cancelling the dialog leaves the
    /// live _settings untouched. Only OK swaps the copy in, records the dialog bounds and saves to
    /// disk.
    /// </summary>
    private void ClipboardTSMenuItem_Click(object sender, EventArgs e)
    {
        // Sprachspezifische Liste für Textmarken generieren
        FillWordProcessingDictionary();

        // Erstelle eine Arbeitskopie der Einstellungen
        var workingSettings = _settings.DeepClone();

        // The bookmark dictionary is refilled just before this, so the dialog receives the current
        // language-specific bookmark list.
        using (var frm = new FrmCopyScheme(workingSettings, bookmarkTextDictionary))
        {
            // Prüfen, ob Größe gespeichert wurde
            if (_settings.CopyWindowPosition != null)
            {
                // Manual placement is needed for the restored bounds to take effect; otherwise the
                // form's default start position would decide where it opens. Without a stored
                // position the default placement is kept.
                frm.StartPosition = FormStartPosition.Manual;
            }
            // Wiederherstellung Größe
            Utils.RestoreWindowBounds(frm, _settings.CopyWindowPosition);

            // On Cancel nothing is saved, including the window position, because the bounds are
            // written only into the accepted settings.
            if (frm.ShowDialog() == DialogResult.OK)
            {
                // Nur bei OK übernehmen wir die Änderungen in die echten Settings
                _settings = workingSettings; 

                // Speicherung im Form-Kontext
                var bounds = frm.WindowState == FormWindowState.Normal ? frm.DesktopBounds : frm.RestoreBounds;
                // RestoreBounds is used when the dialog is maximized or minimized, so the normal
                // size is stored and not the maximized one.
                _settings.CopyWindowPosition = new WindowPlacement
                {
                    X = bounds.X,
                    Y = bounds.Y,
                    Width = bounds.Width,
                    Height = bounds.Height
                };

                // Sofort auf die Festplatte schreiben
                SettingsManager.Save(_settings, _settingsPath); 
            }
        }
    }

    /// <summary>
    /// Both the menu item and the toolbar button lead to the same envelope code.
    /// </summary>
    private void EnvelopeTSMenuItem_Click(object sender, EventArgs e)
    {
        EnvelopeTSButton_Click(sender, e);
    }

    private void CopyCellToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // Wähle das passende DataGridView je nach aktivem Tab
        if (tabControl.SelectedTab == addressTabPage)
        {
            // The return stops the contact-tab check from running as well. When neither tab is
            // selected, nothing is copied.
            CopyCurrentCellToClipboard(addressDGV);
            return;
        }
        if (tabControl.SelectedTab == contactTabPage)
        {
            CopyCurrentCellToClipboard(contactDGV);
        }
    }

    /// <summary>
    /// Copies only string cell values. The `as string` cast turns numbers, dates and other
    /// non-string values into null, so those are skipped along with blank text.
    /// </summary>
    private void CopyCurrentCellToClipboard(DataGridView myDataGridView)
    {
        // Erst prüfen, ob dort überhaupt ein CurrentCell existiert
        if (myDataGridView.CurrentCell != null)
        {
            // Wert der aktuellen Zelle
            var cellValue = myDataGridView.CurrentCell.Value as string;

            // Nur nicht-leere Strings
            if (!string.IsNullOrWhiteSpace(cellValue))
            {
                // A failure while setting the clipboard is shown in an error dialog instead of
                // ending the handler.
                try
                {
                    // Zwischenablage setzen
                    Utils.SetClipboardText(cellValue);
                }
                catch (Exception ex)
                {
                    // Fehlermeldung
                    Utils.ErrTaskDlg(Handle, ex);
                }
            }
        }
    }

    /// <summary>
    /// The toolbar button reuses the menu handler, so both paths work on a cloned copy of the
    /// settings in the same way.
    /// </summary>
    private void ClipboardTSButton_Click(object sender, EventArgs e)
    {
        ClipboardTSMenuItem_Click(sender, e);
    }

    private void PrintToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // Any tab other than the contact tab falls back to the address grid.
        var dgv = (tabControl.SelectedTab == contactTabPage) ? contactDGV : addressDGV;
        // The title is used in the dialog text, in the warning and as the base of the export name,
        // for example "Adressenliste" or "Kontaktliste".
        var title = (dgv == contactDGV) ? "Kontakte" : "Adressen";

        // An empty grid shows a warning instead of the export dialog.
        if (dgv.Rows.Count > 0)
        {
            // The ampersand makes E the keyboard mnemonic. The button is enabled and closes the
            // dialog when clicked.
            var btnProceed = new TaskDialogButton("&Exportieren", true, true);

            var page = new TaskDialogPage()
            {
                Caption = appName,
                Heading = "HTML-Export (Drucken / Als PDF speichern)",
                Text = $"Der Export berücksichtigt deine (1.) Filter- und (2.) Spalten-" +
                      $"\neinstellungen.\n" +
                      $"\nIn der kompakten Darstellung werden zusammengehörige" +
                      $"\nDatenfelder gruppiert.\n" +
                      $"\nDie Spaltenauswahl erreichst du durch Rechtsklick auf die" +
                      $"\n{title}-Tabellenkopfzeile oder über das Ansicht-Menü." +
                      $"\n" +
                      $"\nWenn du einen vordefinierten Filter auswählst, kannst du" +
                      $"\ndas Ergebnis nach Gruppenzugehörigkeit feinfiltern.",
                Icon = new TaskDialogIcon(Properties.Resources.PrintArea32),
                AllowCancel = true,
                SizeToContent = true,
                Verification = new TaskDialogVerificationCheckBox
                {
                    Text = "Kompakte Darstellung",
                    Checked = true
                },
                Buttons = { btnProceed, TaskDialogButton.Cancel }
            };

            // The returned button is compared by reference. Escape, the close box and Cancel all
            // return something other than btnProceed, so only the export button starts the export.
            var result = TaskDialog.ShowDialog(this, page, TaskDialogStartupLocation.CenterParent);

            if (result == btnProceed)
            {
                // The verification checkbox is read after the dialog closes. Its state chooses the
                // compact, grouped layout.
                HtmlPrintService.ExportToHtmlAndPrint(dgv, $"{title}liste", page.Verification.Checked);
            }
        } else
        {
            Utils.MsgTaskDlg(Handle, "Keine Daten", $"Es sind keine {title} zum Drucken vorhanden.", TaskDialogIcon.Warning);
        }
    }

    /// <summary>
    /// Fills the preview from the edit controls on the form, not from the current list object.
    /// Unsaved edits therefore appear in the print. The current object is only checked for null.
    /// </summary>
    private void PrintSingleToolStripMenuItem_Click(object sender, EventArgs e)
    {
        // Every tab other than the address tab is treated as the contact tab.
        bool isLocal = (tabControl.SelectedTab == addressTabPage);
        object? current = isLocal ? addressBSource.Current : contactBSource.Current;

        // With no current record, the preview is not opened.
        if (current == null) {
            Utils.MsgTaskDlg(
                Handle, 
                "Keine Daten", 
                "Es ist kein Datensatz zum Drucken ausgewählt.",
                TaskDialogIcon.Warning);
            return;
        }
        using (var preview = new FrmSinglePrintPreview(this.Height)) {
            // Combined fields are joined with a space and then trimmed, so an empty part leaves no
            // stray space. For example, "Herr" with an empty prefix becomes "Herr", not "Herr ".
            // Group lists are copied with ToList.
            var data = new FrmSinglePrintPreview.AddressPrintData {
                Title = isLocal ? "Lokale Adresse" : "Google Kontakt",
                Groups = isLocal ? curAddressMemberships.ToList() : curContactMemberships.ToList(),
                NameFields = [
                    ("Anrede/Titel", $"{cbAnrede.Text} {cbPraefix.Text}".Trim()),
                    ("Vorname", tbVorname.Text.Trim()),
                    ("Zwischenname", tbZwischenname.Text.Trim()),
                    ("Nachname", tbNachname.Text.Trim()),
                    ("Suffix", tbSuffix.Text.Trim()),
                    ("Nickname", tbNickname.Text.Trim())],
                AnschriftFields = [
                    ("Unternehmen", tbFirma.Text.Trim()),
                    ("Position", tbPosition.Text.Trim()),
                    ("Adresse", tbStrasse.Text.Trim()),
                    ("Postfach", tbPostfach.Text.Trim()),
                    ("PLZ/Ort", $"{cbPLZ.Text} {cbOrt.Text}".Trim()),
                    ("Land", cbLand.Text.Trim())],
                KommFields = [
                    ("Telefon 1", tbTelefon1.Text.Trim()),
                    ("Telefon 2", tbTelefon2.Text.Trim()),
                    ("Mobil", tbMobil.Text.Trim()),
                    ("Fax", tbFax.Text.Trim()),
                    ("E-Mail 1", tbMail1.Text.Trim()),
                    ("E-Mail 2", tbMail2.Text.Trim()),
                    ("Webseite", tbInternet.Text.Trim())],
                Notes = tbNotizen.Text.Trim()
            };
            // The data is assigned before ShowDialog so the preview has it when it opens.
            preview.AddressData = data;
            preview.ShowDialog(this);
        }
    }

    /// <summary>
    /// Builds the vCard text first and offers the save dialog afterwards. A cancelled photo
    /// question therefore ends the export without any file dialog.
    /// </summary>
    private void VcardExportToolStripMenuItem_Click(object sender, EventArgs e)
    {
        bool isLocal = (tabControl.SelectedTab == addressTabPage);
        object? currentItem = isLocal ? addressBSource.Current : contactBSource.Current;

        if (currentItem == null) {
            Utils.MsgTaskDlg(
                Handle, 
                "Export nicht möglich",
                "Bitte wähle zuerst einen Datensatz zum Exportieren aus.",
                TaskDialogIcon.Warning);
            return;
        }

        // The text is built before the save dialog opens; null means the photo question was cancelled.
        string? vCardText = CreateVcardText(currentItem, isLocal, out string fileName);
        if (vCardText == null) return;

        // The using block disposes the dialog on every path, including when writing fails.
        using (var sfd = new SaveFileDialog {
            Filter = "vCard-Datei (*.vcf)|*.vcf|Alle Dateien (*.*)|*.*",
            Title = "Als vCard exportieren",
            DefaultExt = "vcf"
        })
        {
            // The name proposed in the dialog comes from CreateVcardText and may be changed by the
            // user.
            sfd.FileName = fileName;

            if (sfd.ShowDialog(this) == DialogResult.OK)
            {
                try
                {
                    // UTF8Encoding(false) writes UTF-8 without a byte order mark.
                    File.WriteAllText(sfd.FileName, vCardText, new UTF8Encoding(false));
                }
                catch (Exception ex)
                {
                    // Write errors such as a locked file or a missing folder are shown instead of
                    // being thrown.
                    Utils.ErrTaskDlg(Handle, ex);
                }
            }
        }
    }

    /// <summary>
    /// The vCard text of the shown record and its proposed file name; null when the photo question
    /// is cancelled.
    /// </summary>
    private string? CreateVcardText(object currentItem, bool isLocal, out string fileName)
    {
        // Both outputs start empty so the out parameter is assigned on every path. An item that
        // matches neither branch gives an empty string, not null; only the cancelled photo
        // question returns null.
        fileName = string.Empty;
        string vCardText = string.Empty;
        if (isLocal && currentItem is Adresse adresse)
        {
            // Trim('_') removes a leading underscore when the first name is empty; for example,
            // "_Meier.vcf" becomes "Meier.vcf". A trailing underscore stays, because the string
            // always ends in ".vcf".
            fileName = Utils.SanitizeFileName($"{adresse.Vorname}_{adresse.Nachname}.vcf".Trim('_'));

            bool includePhoto = false;
            // The property pattern is false for a null photo, for null data and for an empty
            // array, so the question is asked only when there are real image bytes.
            if (adresse.Foto?.Fotodaten is { Length: > 0 })
            {
                var result = Utils.YesNo_TaskDialog(
                    this, 
                    "Als vCard exportieren", 
                    "Fotodaten einbetten?", 
                    "Dies vergrößert die Datei erheblich.",
                    "Ja, mit Foto",
                    "Nein, ohne Foto");

                // A cancelled dialog returns null, and the caller then stops before the save
                // dialog.
                if (result.Cancel) return null;
                includePhoto = result.Answer;
            }

            // The photo is embedded only when the user chose it.
            vCardText = VCardService.ExportAdresse(adresse, includePhoto);
        }
        else if (!isLocal && currentItem is Contact contact)
        {
            // The file name is built the same way as for local addresses.
            fileName = Utils.SanitizeFileName($"{contact.Vorname}_{contact.Nachname}.vcf".Trim('_'));

            bool includePhotoUrl = false;
            // Google contacts offer only the photo URL, not image bytes, and only when a URL is
            // present.
            if (!string.IsNullOrWhiteSpace(contact.PhotoUrl))
            {
                var result = Utils.YesNo_TaskDialog(
                    this, 
                    "Als vCard exportieren",
                    "Foto-URL einbetten?",
                    "Google-Foto-URLs sind in anderen Programmen" +
                    "\nund für andere Benutzer nicht sichtbar." +
                    "\nWenn du stattdessen echte Bilddaten exportieren" +
                    "\nmöchtest, musst du den Kontakt zu den lokalen" +
                    "\nAdressen kopieren und ihn dann exportieren.",
                    "Ja, mit URL",
                    "Nein, ohne Foto");

                // Cancelling here also returns null and ends the whole export.
                if (result.Cancel) return null;
                includePhotoUrl = result.Answer;
            }
            vCardText = VCardService.ExportContact(contact, includePhotoUrl);
        }
        return vCardText;
    }

    /// <summary>
    /// The handler is async void because it is an event handler. The local tab needs an open
    /// database (a DataSource). The contact tab needs a loaded, non-empty contact list. Before the
    /// file dialog, the contact tab also runs the unsaved-changes check, and a false result cancels
    /// the import.
    /// </summary>
    private async void VcardImportToolStripMenuItem_Click(object sender, EventArgs e)
    {
        bool isLocal = (tabControl.SelectedTab == addressTabPage);

        if (isLocal && addressBSource.DataSource == null)
        {
            Utils.MsgTaskDlg(Handle, "Import nicht möglich",
                        "Bitte öffne zuerst eine Datenbank.",
                        TaskDialogIcon.Warning);
            return;
        }

        if (!isLocal && (contactBSource.DataSource == null || contactBSource.Count == 0))
        {
            Utils.MsgTaskDlg(Handle, "Import nicht möglich",
                        "Bitte lade zuerst die Google-Kontakte.",
                        TaskDialogIcon.Warning);
            return;
        }

        // Ungespeicherte Änderungen prüfen, bevor wir den frischen Kontakt bekommen
        if (!isLocal && !await ContactChanges_Check(false)) return;


        using (var ofd = new OpenFileDialog
        {
            Filter = "vCard-Datei (*.vcf)|*.vcf|Alle Dateien (*.*)|*.*",
            Title = "vCard importieren"
        })
        {
            if (ofd.ShowDialog(this) == DialogResult.OK)
            {
                // The import is awaited inside the using block; ImportVcardFileAsync reports its
                // own errors in a dialog.
                await ImportVcardFileAsync(ofd.FileName, isLocal);
            }
        }
    }

    /// <summary>
    /// The import after the file dialog: the record of the vCard file joins the list shown, local
    /// addresses with their groups and photo.
    /// </summary>
    private async Task ImportVcardFileAsync(string fileName, bool isLocal)
    {
        // Clears search and filter first, when search text exists or the remove-filter item is
        // visible, so the inserted record is not hidden. Then it parses the file and adds the
        // result to the list of the active tab. The second Import argument is true on the contact
        // tab.
        try
        {
            // Alle aktiven Filter/Suchen aufheben, damit der neue Kontakt sichtbar ist
            if (!string.IsNullOrEmpty(searchTSTextBox.Text) ||
                filterRemoveToolStripMenuItem.Visible)
            {
                await Clear_Search_Remove_Filter();
            }

            var importResult = VCardService.Import(fileName, !isLocal);

            // The branch also requires the parser to have produced the object for the active tab;
            // otherwise nothing is added.
            if (isLocal && importResult.Adresse != null)
            {
                var adresse = importResult.Adresse;

                // 1. Gruppen verarbeiten und direkt in der Datenbank speichern
                if (_context != null)
                {
                    // Group names are matched case-insensitively. The tracked Local entities are
                    // checked first, then the whole Gruppen table. AsEnumerable makes that second
                    // comparison run in memory after loading every group row.
                    foreach (var gName in importResult.GruppenNamen)
                    {
                        // Blank group names in the vCard are skipped.
                        if (string.IsNullOrWhiteSpace(gName)) continue;

                        // Erst im Local-Cache schauen, dann in der DB
                        var dbGroup = _context.Gruppen.Local.FirstOrDefault(g => g.Name.Equals(gName, StringComparison.OrdinalIgnoreCase)) ??
                                       _context.Gruppen.AsEnumerable().FirstOrDefault(g => g.Name.Equals(gName, StringComparison.OrdinalIgnoreCase));

                        if (dbGroup == null)
                        {
                            // Add only marks the new group as added in the context; nothing in
                            // this method calls SaveChanges.
                            dbGroup = new Gruppe { Name = gName };
                            _context.Gruppen.Add(dbGroup);
                            // Synchronisiere auch den lokalen Gruppen-Cache der App
                            allAddressMemberships.Add(gName);
                        }

                        // Because new groups land in Local, a vCard listing "Familie" and
                        // "familie" resolves both to one Gruppe. Contains then prevents a
                        // duplicate membership.
                        if (!adresse.Gruppen.Contains(dbGroup))
                        {
                            adresse.Gruppen.Add(dbGroup);
                        }
                    }
                }

                // An empty or missing photo leaves Foto unchanged.
                if (importResult.FotoBytes != null && importResult.FotoBytes.Length > 0)
                {
                    adresse.Foto = new Foto { Fotodaten = importResult.FotoBytes };
                }

                // The flag stays set during the programmatic insert and selection, and the finally
                // block resets it even when a step throws.
                isSelectionChanging = true;
                try
                {
                    _lastProcessedEntry = null;

                    // Neuen Datensatz in der DataGridView an den korrekten, alphabetischen Index einfügen
                    int insertIndex = Utils.GetAddressInsertIndex(addressBSource, adresse);
                    // The index comes from GetAddressInsertIndex, and setting Position afterwards
                    // makes the new record the current one.
                    addressBSource.Insert(insertIndex, adresse);
                    addressBSource.Position = insertIndex;

                    // UI-Vorschaufoto für die neue Adresse binden
                    ShowPhotoInPictureBox(adresse);

                    // Den neuen Datensatz scharf schalten und sichtbar machen
                    if (addressDGV.RowCount > 0 && insertIndex < addressDGV.RowCount)
                    {
                        // Keeps up to two rows above the new record visible. Math.Max clamps at
                        // zero; for example, index 1 gives 0 and index 10 gives 8.
                        addressDGV.FirstDisplayedScrollingRowIndex = Math.Max(0, insertIndex - 2);
                        addressDGV.Rows[insertIndex].Selected = true;

                        // WinForms does not allow the current cell to be in a hidden column, so
                        // the first visible column is looked up.
                        var firstVisibleColumn = addressDGV.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
                        if (firstVisibleColumn != null)
                        {
                            addressDGV.CurrentCell = addressDGV.Rows[insertIndex].Cells[firstVisibleColumn.Index];
                        }
                    }

                    // The save button is enabled because the record is not yet stored, and focus
                    // moves to the first edit field.
                    saveTSButton.Enabled = true;
                    cbAnrede.Focus();
                }
                finally
                {
                    isSelectionChanging = false;
                }
            }
            else if (!isLocal && importResult.Contact != null)
            {
                // Unlike local addresses, the contact receives no group objects here; the names
                // only go into allContactMemberships.
                var contact = importResult.Contact;

                // Google-Gruppen-Membership-Namen zur Vereinheitlichung sofort sammeln
                foreach (var gName in importResult.GruppenNamen)
                {
                    if (!string.IsNullOrWhiteSpace(gName))
                        allContactMemberships.Add(gName);
                }

                // Foto zentral über den Photo-Manager anzeigen
                if (importResult.FotoBytes != null && importResult.FotoBytes.Length > 0)
                {
                    // A photo that cannot be decoded is ignored, so the contact is still imported
                    // without it.
                    try
                    {
                        // Image.FromStream needs its stream while the image lives. Both are
                        // disposed when ProcessGoogleContactPhoto returns, so anything kept from
                        // the image must be a copy. The bytes are always passed on as JPEG.
                        using (var ms = new MemoryStream(importResult.FotoBytes))
                        using (var img = Image.FromStream(ms))
                        {
                            ProcessGoogleContactPhoto(img, System.Drawing.Imaging.ImageFormat.Jpeg, contact);
                        }
                    }
                    catch (Exception) { }
                }

                isSelectionChanging = true;
                try
                {
                    _lastProcessedEntry = null;

                    // Neuen Datensatz an den korrekten alphabetischen Index in die Liste einfügen
                    if (_allGoogleContacts == null)
                    {
                        // A missing list is created so the contact has somewhere to go.
                        _allGoogleContacts = new BindingList<Contact>();
                    }
                    // The contact is appended, the list is sorted, and IndexOf then finds where it
                    // landed.
                    _allGoogleContacts.Add(contact);

                    // Liste sortieren, damit der neue Eintrag korrekt positioniert ist
                    Utils.SortContacts(_allGoogleContacts);

                    // Binding-Quelle vollständig aktualisieren
                    contactBSource.ResetBindings(false);

                    // The index in _allGoogleContacts is used as the binding position. A result of
                    // -1 skips positioning.
                    int idx = _allGoogleContacts.IndexOf(contact);
                    if (idx >= 0)
                    {
                        contactBSource.Position = idx;

                        if (contactDGV.RowCount > 0 && idx < contactDGV.RowCount)
                        {
                            // Same scrolling rule as for addresses: up to two rows above the
                            // contact stay visible, clamped at zero.
                            contactDGV.FirstDisplayedScrollingRowIndex = Math.Max(0, idx - 2);
                            contactDGV.Rows[idx].Selected = true;

                            // As for addresses, the current cell must be in a visible column.
                            var firstVisibleColumn = contactDGV.Columns.GetFirstColumn(DataGridViewElementStates.Visible);
                            if (firstVisibleColumn != null)
                            {
                                contactDGV.CurrentCell = contactDGV.Rows[idx].Cells[firstVisibleColumn.Index];
                            }
                        }
                    }

                    // Speicher-Tracking sofort aktualisieren (kein unnötiger "Änderungen speichern?" Dialog)
                    _lastActiveContact = contact;
                    _originalContactSnapshot = new Contact();

                    saveTSButton.Enabled = true; // "Auf den Wolken" muss klickbar sein
                    cbAnrede.Focus();
                }
                finally
                {
                    // The flag is reset even if sorting or positioning throws.
                    isSelectionChanging = false;
                }
            }
        }
        catch (Exception ex)
        {
            // Any failure in parsing, group lookup or the grid update ends here. Steps done before
            // the failure, such as an insert, are not undone.
            Utils.ErrTaskDlg(Handle, ex);
        }
    }

    /// <summary>
    /// Reads the addresses from the current list object, unlike the print preview, which reads the
    /// edit fields. It offers one button for each non-blank address and opens the chosen one
    /// through a mailto link.
    /// </summary>
    private void MailWriteToolStripMenuItem_Click(object sender, EventArgs e)
    {
        bool isLocal = (tabControl.SelectedTab == addressTabPage);

        // These stay null when Current is neither type, and then the warning below is shown.
        string? mail1 = null;
        string? mail2 = null;
        string? name = null;

        // 1. E-Mail-Adressen aus dem aktiven Listensatz auslesen
        if (isLocal && addressBSource.Current is Adresse adr)
        {
            mail1 = adr.Mail1;
            mail2 = adr.Mail2;
            name = adr.DisplayName;
        }
        else if (!isLocal && contactBSource.Current is Contact con)
        {
            mail1 = con.Mail1;
            mail2 = con.Mail2;
            name = con.DisplayName;
        }

        // Whitespace-only addresses count as missing.
        bool hasMail1 = !string.IsNullOrWhiteSpace(mail1);
        bool hasMail2 = !string.IsNullOrWhiteSpace(mail2);

        // 2. Validierung: Ist überhaupt eine Mail-Adresse vorhanden?
        if (!hasMail1 && !hasMail2)
        {
            Utils.MsgTaskDlg(Handle, "E-Mail schreiben",
                $"Für {name} ist keine E-Mail-Adresse hinterlegt.",
                TaskDialogIcon.Warning);
            // With no address at all, no dialog is built.
            return;
        }

        // 3. TaskDialog Buttons dynamisch generieren (Adaptives UI)
        TaskDialogCommandLinkButton? btn1 = hasMail1 ? new TaskDialogCommandLinkButton(mail1!, allowCloseDialog: true) : null;
        // The address itself is the button text. The null-forgiving operator is covered by the
        // hasMail checks.
        TaskDialogCommandLinkButton? btn2 = hasMail2 ? new TaskDialogCommandLinkButton(mail2!, allowCloseDialog: true) : null;

        var page = new TaskDialogPage
        {
            Caption = isLocal ? appName : appCont,
            Heading = $"E-Mail an {name} schreiben",
            Text = $"Wähle die zu verwendende E-Mail-Adresse:",
            AllowCancel = true,
            SizeToContent = true,
            Buttons = { TaskDialogButton.Cancel }
        };

        // Cancel is added first and the mail buttons are appended, so only existing addresses get
        // a button.
        if (btn1 != null) page.Buttons.Add(btn1);
        if (btn2 != null) page.Buttons.Add(btn2);


        // 4. Dialog öffnen und Auswahl verarbeiten
        var result = TaskDialog.ShowDialog(this, page, TaskDialogStartupLocation.CenterParent);

        // Escape and the close box also return Cancel.
        if (result == TaskDialogButton.Cancel) return;

        string? selectedMail = null;
        if (result == btn1) selectedMail = mail1;
        else if (result == btn2) selectedMail = mail2;

        // Any other result leaves selectedMail null and ends the handler.
        if (selectedMail == null) return;

        // 5. mailto:-Link generieren und Standard-Mail-Client öffnen
        try
        {
            // Uri.EscapeDataString kodiert Sonderzeichen für das Windows-Betriebssystem korrekt
            string uri = $"mailto:{Uri.EscapeDataString(selectedMail)}";
            // EscapeDataString percent-encodes every reserved character, so the @ sign becomes
            // %40. A failure to open the mail client is shown as an error.
            Utils.ShellOpen(uri);
        }
        catch (Exception ex)
        {
            Utils.ErrTaskDlg(Handle, ex);
        }
    }

    /// <summary>
    /// The menu call passes showIfEmpty true, so the dialog opens even when the reminder is
    /// switched off or no birthday is near.
    /// </summary>
    private void BirthdaysToolStripMenuItem_Click(object sender, EventArgs e)
    {
        bool isLocal = (tabControl.SelectedTab == addressTabPage);
        var dgv = isLocal ? addressDGV : contactDGV;

        BirthdayReminder(dgv, true);
    }

    /// <summary>
    /// showIfEmpty overrides the disabled setting and the empty check. Local data comes from
    /// _context.Adressen.Local, which holds only the entities the context tracks, and contacts come
    /// from _allGoogleContacts.
    /// </summary>
    private void BirthdayReminder(DataGridView dgv, bool showIfEmpty = false)
    {
        // A BindingSource is required because it is used later to jump to the chosen record.
        if (dgv.DataSource is not BindingSource bs) return;

        // Any grid other than addressDGV is treated as the contact grid.
        bool isLocal = (dgv == addressDGV);

        // 1. Prüfen, ob die Geburtstags-Erinnerung für diesen Kontakt-Typ aktiviert ist
        bool isEnabled = isLocal ? _settings.BirthdayAddressShow : _settings.BirthdayContactShow;
        // The automatic call stops here when the reminder for this list type is off.
        if (!showIfEmpty && !isEnabled) return;

        // 2. Quelle bestimmen und alle prüfen
        IEnumerable<IContactEntity>? contacts = isLocal
            ? _context?.Adressen.Local
            : _allGoogleContacts;


        // A null source, meaning no database or no contacts loaded, always ends the method. An
        // empty source ends it only in automatic mode.
        if (contacts == null || (!contacts.Any() && !showIfEmpty)) return;

        // The two reminder settings are passed through unchanged; the result is the list shown in
        // the dialog.
        var foundBirthdays = Utils.CalculateUpcomingBirthdays(contacts, _settings.BirthdayRemindAfter, _settings.BirthdayRemindLimit);

        // 3. Dialog anzeigen, wenn Geburtstage vorliegen
        if (foundBirthdays.Count > 0 | showIfEmpty)
        {
            // The date is stored before the dialog opens, so the daily check does not show it
            // again today.
            _lastBirthdayReminderDate = DateOnly.FromDateTime(DateTime.Today);
            using (var frmBirthdays = new FrmBirthdays(_settings, foundBirthdays, isLocal))
            {
                // The dialog receives _settings, so its changes go to the live settings object.
                var result = frmBirthdays.ShowDialog(this);


                // Only OK switches the tab, saves the settings and jumps to the chosen record.
                if (result == DialogResult.OK)
                {
                    // Tab wechseln
                    tabControl.SelectedTab = isLocal ? addressTabPage : contactTabPage;

                    // Einstellungen speichern (inkl. BirthdayRemindDaily)
                    SettingsManager.Save(_settings, _settingsPath);

                    // Automatisch zum Kontakt springen
                    if (frmBirthdays.SelectionIndex >= 0)
                    {
                        // SelectionIndex indexes foundBirthdays, and Item5 holds the UniqueId used
                        // for the lookup.
                        string selectedId = foundBirthdays[frmBirthdays.SelectionIndex].Item5;

                        // Find the exact object in the BindingSource / BindingList
                        var targetObj = bs.List.Cast<IContactEntity>().FirstOrDefault(x => x.UniqueId == selectedId);
                        // A record that the current filter hides is not in bs.List, so no jump
                        // happens.
                        if (targetObj != null)
                        {
                            bs.Position = bs.IndexOf(targetObj);
                            if (dgv.CurrentRow != null)
                            {
                                // Scrolls so that the selected row is the first one displayed.
                                dgv.FirstDisplayedScrollingRowIndex = dgv.CurrentRow.Index;
                            }
                        }
                    }
                }
                // Focus returns to the search box after the dialog, whatever the result.
                searchTSTextBox.Focus();
            } // using
        }
    }

    /// <summary>
    /// Runs the automatic reminder at most once per calendar day, and only when the daily option is
    /// on.
    /// </summary>
    private void CheckBirthdayReminderDaily()
    {
        // 1. Prüfen, ob die Funktion überhaupt aktiviert ist
        if (!_settings.BirthdayRemindDaily) return;

        // 2. Ist heute schon ein Datum weiter als beim letzten Mal gecheckt (inkl. Systemuhr-Trick)?
        var today = DateOnly.FromDateTime(DateTime.Today);
        // The >= test also returns when the clock was set back. For example, with day 10 stored
        // and today being day 9, nothing runs until day 11.
        if (_lastBirthdayReminderDate >= today) return;

        // 3. Update speichern, damit frühestens morgen wieder gecheckt wird
        _lastBirthdayReminderDate = today;

        // 4. Checks triggern, falls Daten geladen und Erinnerung aktiviert ist
        if (_settings.BirthdayAddressShow && _context != null)
            BirthdayReminder(this.addressDGV);

        // Each list is checked only when its setting is on and its data is loaded.
        // BirthdayReminder then runs with showIfEmpty false, so no empty dialog appears.
        if (_settings.BirthdayContactShow && _allGoogleContacts != null)
            BirthdayReminder(this.contactDGV);
    }

    /// <summary>
    /// Replaces any running monitor. Handlers are removed before Dispose so no further events reach
    /// the form. The button is reset to its hidden off state and the called-number filter is
    /// rebuilt. A new monitor is started only when enabled, so the method can be called again after
    /// a settings change.
    /// </summary>
    private void InitFritzMonitor()
    {
        if (_fritzMonitor != null)
        {
            _fritzMonitor.CallEventReceived -= FritzMonitor_CallEventReceived;
            _fritzMonitor.ConnectionChanged -= FritzMonitor_ConnectionChanged;
            _fritzMonitor.Dispose();
            _fritzMonitor = null;
        }
        // The button starts hidden with the off icon.
        tsBtnFritzMonitor.Visible = false;
        tsBtnFritzMonitor.Image = Adressen.Properties.Resources.telephoneOff16;
        tsBtnFritzMonitor.Text = $"FRITZ!Box-Anrufmonitor aktiv";

        // Angerufene Nummern-Filter wird immer neu aus Einstellungen gebaut
        // (egal ob Monitor läuft) – so wirkt Toggle des Anschlussschalters
        // in den Einstellungen sofort, bis hin zur Listen-Warnfarbe.
        _fritzCalledNumberFilter = BuildCalledNumberFilter();

        // When the monitor is disabled, the filter is still rebuilt but no monitor is created.
        if (!_settings.FritzMonitorEnabled) return;

        // A null host setting falls back to the fixed default address.
        _fritzMonitor = new FritzCallMonitor(
            _settings.FritzBoxHost ?? "192.168.178.1",
            1012);

        _fritzMonitor.CallEventReceived += FritzMonitor_CallEventReceived;
        _fritzMonitor.ConnectionChanged += FritzMonitor_ConnectionChanged;

        // Start comes after both subscriptions, so early events are not lost.
        _fritzMonitor.Start();
    }
    
    /// <summary>
    /// Events may arrive on another thread. The handler re-posts itself to the UI thread with
    /// BeginInvoke and does nothing once the form is disposed or has no handle.
    /// </summary>
    private void FritzMonitor_CallEventReceived(object? sender, FritzCallEvent evt)
    {
        if (IsDisposed || !IsHandleCreated) return;

        if (InvokeRequired)
        {
            _ = BeginInvoke(new Action(() => FritzMonitor_CallEventReceived(sender, evt)));
            return;
        }

        // Only incoming, non-anonymous calls pass. With filter numbers A and B, a call to C is
        // ignored; an empty filter accepts every called number.
        if (evt.Type != FritzCallEventType.Incoming || evt.IsAnonymous) return;
        // Nur Anrufe an mindestens einen der angezeigten Telefonanschlüsse
        // berücksichtigen; leerer Filter = kein Filter (bestehendes Verhalten).
        if (_fritzCalledNumberFilter.Count > 0 && !_fritzCalledNumberFilter.Contains(evt.CalledNumber)) return;

        // The newest call goes first. With more than ten entries, the one at index 10 is removed,
        // so at most ten remain.
        _recentCalls.Insert(0, evt);
        if (_recentCalls.Count > 10)
            _recentCalls.RemoveAt(10);

        // 1. Check reliable window state instead of just Visible
        if (!this.Visible)
        {
            // App is in the Tray -> RestoreFromTray
            RestoreFromTray();
        }
        else if (this.WindowState == FormWindowState.Minimized)
        {
            // App is open but minimized in taskbar -> Restore without Always-On-Top
            Adressen.cls.NativeMethods.ShowWindow(this.Handle, Adressen.cls.NativeMethods.SW_RESTORE);
        }

        // 2. Fetch OS focus (Now perfectly safe because the window is Visible/Restored)
        this.Activate();

        // The sound plays only when the setting is on.
        if (_settings.FritzMonitorPlaySound)
        {
            Adressen.cls.Utils.PlayIncomingCallSound(Application.StartupPath);
        }

        // The button shows the caller, the local time and the called number. Tag keeps the raw
        // caller number apart from the display text.
        tsBtnFritzMonitor.Image = Adressen.Properties.Resources.telephoneShare16;
        tsBtnFritzMonitor.Text = $"{evt.CallerNumber} ({DateTime.Now:HH:mm:ss}, {evt.CalledNumber})";
        tsBtnFritzMonitor.Tag = evt.CallerNumber;
    }
    #endregion
}
