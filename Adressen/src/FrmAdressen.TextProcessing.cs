/*
 * Passes the address currently shown in the form to a word processor and prepares mail merge and
 * envelope printing. FillWordProcessingDictionary copies the trimmed form fields into
 * bookmarkTextDictionary, and every path that sends data calls it first. Word receives the
 * dictionary through WordManager. LibreOffice receives it as a JSON argument for a helper
 * executable, or is started or brought to the front when no Writer window exists. Mail merge
 * either connects a Word template to a CSV or writes an .odb data source for Writer. Choices such
 * as the template path, the hint visibility and the print window position are persisted with
 * SettingsManager.Save.
 */
using Adressen.cls;
using Adressen.frm;
using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.Json;
using System.Windows.Forms;

namespace Adressen;

partial class FrmAdressen
{
    /// <summary>
    /// Because &amp;&amp; binds tighter than ||, the condition pairs each tab with its own grid's
    /// selection.
    /// </summary>
    private void WordTSButton_Click(object sender, EventArgs e)
    {
        // Each tab needs a selected row in its own grid.
        if (tabControl.SelectedTab == addressTabPage && addressDGV.SelectedRows.Count > 0
        || tabControl.SelectedTab == contactTabPage && contactDGV.SelectedRows.Count > 0)
        {
            // The stored setting decides when it is set; otherwise the user is asked, and that
            // answer is not stored here. A null answer cancels, true means Word and false means
            // LibreOffice.
            bool? useWord = _settings.WordProcessorProgram ?? cls.Utils.AskWordProcessingProgram(Handle);
            if (useWord.HasValue == false) return;

            if (useWord == true)
            {
                if (WordManager.IsWordInstalled == false)
                {
                    cls.Utils.MsgTaskDlg(Handle, "Word fehlt", "Microsoft Word wurde nicht gefunden. Bitte installiere es.");
                    return;
                }
                WordProcess();
            }
            else
            {
                if (WordManager.IsLibreOfficeInstalled == false)
                {
                    cls.Utils.MsgTaskDlg(Handle, "LibreOffice fehlt", "LibreOffice Writer wurde nicht gefunden. Bitte installiere es.");
                    return;
                }
                LibreProcess();
            }
        }
        else
        {
            cls.Utils.MsgTaskDlg(Handle, "Keine Auswahl", "Es könne keine Daten übertragen werden.");
        }
    }

    /// <summary>
    /// Sends data only when a Writer window is already open. Otherwise it brings another
    /// LibreOffice window to the front, or starts soffice.exe from the registry's install path, and
    /// the user has to trigger the transfer again. A missing helper is reported before any window
    /// check is acted on.
    /// </summary>
    private void LibreProcess()
    {
        FillWordProcessingDictionary();
        // The dictionary becomes one quoted command-line argument with escaped inner quotes. For
        // example, {"Ort":"Köln"} is passed as "{\"Ort\":\"Köln\"}".
        string arguments = $"\"{JsonSerializer.Serialize(bookmarkTextDictionary).Replace("\"", "\\\"")}\"";
        string helperPath = Path.Combine(Path.GetDirectoryName(appPath) ?? string.Empty, "LibreHelper", "LibreOffice.exe");

        // Writer titles end with an en dash followed by "LibreOffice Writer". The plain
        // "LibreOffice" search also matches Writer windows, which is why the Writer check comes
        // first.
        nint hwndWriter = NativeMethods.GetLastVisibleHandleByTitleEnd("– LibreOffice Writer");
        nint hwndCalc = NativeMethods.GetLastVisibleHandleByTitleEnd("LibreOffice");

        if (!File.Exists(helperPath))
        {
            cls.Utils.MsgTaskDlg(Handle, "LibreHelper\\LibreOffice.exe nicht gefunden", helperPath, TaskDialogIcon.ShieldErrorRedBar);
        }
        else if (hwndWriter != nint.Zero)
        {
            Process.Start(new ProcessStartInfo
            {
                FileName = helperPath,
                Arguments = arguments,
                UseShellExecute = false,
                CreateNoWindow = true
            });
        }
        else if (hwndCalc != nint.Zero)
        {
            NativeMethods.SetForegroundWindow(hwndCalc);
            return;
        }
        else
        {
            try
            {
                string? path = string.Empty;

                // The install directory is read from the key's default value, hence
                // GetValue(null).
                using (RegistryKey? key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\LibreOffice\UNO\InstallPath"))
                {
                    path = key?.GetValue(null) as string;

                    if (!string.IsNullOrEmpty(path))
                    {
                        string program = Path.Combine(path, "soffice.exe");
                        if (File.Exists(program))
                        {
                            // Started without arguments here, unlike the --writer start in
                            // StartLibreOfficeWriter.
                            Process.Start(program);
                        }
                        else
                        {
                            cls.Utils.MsgTaskDlg(Handle, "soffice.exe wurde nicht gefunden", program);
                        }
                    }
                    else
                    {
                        cls.Utils.MsgTaskDlg(Handle, "LibreOffice-Installationspfad nicht gefunden.", @"Computer\HKEY_LOCAL_MACHINE\SOFTWARE\LibreOffice\UNO\InstallPath");
                    }
                }
            }
            catch (Exception ex)
            {
                cls.Utils.ErrTaskDlg(Handle, ex);
            }
        }
    }

    /// <summary>
    /// Async void so the settings dialog can be awaited; it opens only when
    /// TransferDataToActiveDocument returns true.
    /// </summary>
    private async void WordProcess()
    {
        FillWordProcessingDictionary();
        if (cls.WordManager.TransferDataToActiveDocument(bookmarkTextDictionary, Handle))
        {
            await OpenSettingsAsync(false);
        }
    }

    /// <summary>
    /// Prepares a Word mail merge from a CSV that was already written to csvPath, with count used
    /// only in the texts. Cancelling the file dialog leaves templatePath empty, which the title
    /// describes as starting a new document.
    /// </summary>
    private void WordSerienbrief(string csvPath, int count)
    {
        openFileDialog.Title = "Hauptdokument wählen (Abbrechen = neues Dokument)";
        openFileDialog.Filter = "Word-Dokumente|*.docx;*.docm;*.doc;*.dotx;*.dotm;*.dot|Alle Dateien (*.*)|*.*";
        openFileDialog.Multiselect = false;
        openFileDialog.CheckFileExists = true;

        // A remembered template preselects its folder and name, but only if the file still exists.
        string saved = _settings.MailMergeTemplatePath;
        if (!string.IsNullOrEmpty(saved) && File.Exists(saved))
        {
            openFileDialog.InitialDirectory = Path.GetDirectoryName(saved) ?? string.Empty;
            openFileDialog.FileName = Path.GetFileName(saved);
        }
        else openFileDialog.FileName = string.Empty;

        string templatePath = string.Empty;
        if (openFileDialog.ShowDialog(this) == DialogResult.OK)
        {
            templatePath = openFileDialog.FileName;
            // The chosen template is saved immediately, before the hint can cancel the merge.
            _settings.MailMergeTemplatePath = templatePath;
            SettingsManager.Save(_settings, _settingsPath);
        }
        #region Hinweis optional
        // The hint appears only while the setting is on; any answer other than the continue button
        // aborts before Word is contacted.
        if (_settings.ShowWordMailMergeHint && ShowWordMailMergeHint(templatePath, count) == false) return;
        #endregion

        toolStripStatusLabel.Text = $"Serienbrief: {count} Adressen als Datenquelle bereitgestellt.";
        cls.WordManager.ConnectMailMergeDataSource(templatePath, csvPath, Handle);
    }

    /// <summary>
    /// Returns true only when the continue button was clicked. The checkbox starts checked, and
    /// clearing it switches the hint off and saves the settings, unless the dialog was cancelled.
    /// </summary>
    private bool ShowWordMailMergeHint(string templatePath, int count)
    {
        TaskDialogButton okButton = new TaskDialogButton("&Weiter – Word öffnen", enabled: true, allowCloseDialog: true);
        TaskDialogButton cancelButton = TaskDialogButton.Cancel;
        using TaskDialogIcon icon = new(Properties.Resources.Word32);
        TaskDialogVerificationCheckBox verification = new()
        {
            Text = "Immer anzeigen",
            Checked = true
        };
        TaskDialogPage page = new()
        {
            Caption = Application.ProductName,
            Heading = "Serienbrief mit Microsoft Word",
            Text = count + " Adressen werden als Datenquelle mit "
            + (string.IsNullOrEmpty(templatePath) ? "einem neuen Haupt-\ndokument"
                                                  : $"dem Hauptdokument\n»{Path.GetFileName(templatePath)}«")
            + " verbunden.\n\n"
            + "Ein Word-Serienbrief nutzt Seriendruckfelder, keine Textmarken!\n"
            + "Klicke auf »Seriendruckfeld einfügen« um die Felder einzufügen.\n\n"
            + "Tipp: »Empfängerliste bearbeiten« erlaubt die Adressenauswahl.",
            Icon = icon,
            AllowCancel = true,
            SizeToContent = true,
            Buttons = { okButton, cancelButton },
            Verification = verification
        };
        // The page is told to size to its content again whenever the checkbox is toggled.
        verification.CheckedChanged += (sender, e) => { page.SizeToContent = true; };

        TaskDialogButton result = TaskDialog.ShowDialog(Handle, page);
        if (result != cancelButton && verification.Checked == false)
        {
            _settings.ShowWordMailMergeHint = false;
            SettingsManager.Save(_settings, _settingsPath);
        }
        return result == okButton;
    }

    /// <summary>
    /// Writes Serienbrief.odb beside the CSV and shows instructions for Writer's mail merge wizard.
    /// An in-use .odb stops the method; any other write error is reported, and the dialog is still
    /// shown with an empty path.
    /// </summary>
    private void LibreSerienbrief(string csvPath, int count)
    {
        string folder = Path.GetDirectoryName(csvPath) ?? string.Empty;
        string odbPath = Path.Combine(folder, "Serienbrief.odb");

        try
        {
            // Writes the .odb next to the CSV, with that folder as its second argument.
            MailMergeManager.WriteOdb(odbPath, folder);
        }
        catch (IOException ex) when ((ex.HResult & 0xFFFF) is 32 or 33)
        {
            // Codes 32 and 33 are the Windows sharing and lock violations. The message appears
            // only if TryFocusOpenWriter returns false, and the method ends either way.
            if (!Utils.TryFocusOpenWriter())
            {
                Utils.MsgTaskDlg(Handle, "Datenquelle in Verwendung",
                    "Die Datei »Serienbrief.odb« ist noch geöffnet.\nBitte schließe sie und versuche es erneut.",
                    TaskDialogIcon.ShieldWarningYellowBar);
            }
            return;
        }
        catch (Exception ex)
        {
            Utils.ErrTaskDlg(Handle, ex);
            // Clears the path so the dialog text shows no file name after a failed write.
            odbPath = string.Empty;
        }

        using TaskDialogIcon icon = new(Properties.Resources.mergeemail32);
        // AllowCloseDialog = false overrides the constructor argument, so clicking Writer or
        // Folder runs the action and keeps the dialog open; only Close or cancel ends it.
        TaskDialogButton writerButton = new("&Writer starten", enabled: true, allowCloseDialog: true) { AllowCloseDialog = false };
        TaskDialogButton folderButton = new("&Ordner öffnen", enabled: true, allowCloseDialog: true) { AllowCloseDialog = false };
        TaskDialogButton closeButton = TaskDialogButton.Close;
        TaskDialogPage page = new()
        {
            Icon = icon,
            Caption = "Seriendruck-Hinweis",
            Heading = "Serienbrief-Datenquelle für LibreOffice Writer",
            Text = $"{count} Adressen wurden in der Datenbankdatei gespeichert:\n{odbPath}\n\n"
            + "Starte im Writer-Menü »Extras« den »Seriendruck-Assistent«.\n"
            + "Klicke auf »Datenbank austauschen« oder »Adressliste aus-\n"
            + "wählen«, wähle »Serienbrief.odb« aus und dann »Adressen«.\n\n"
            + "Tipps: Drücke Strg+Umschalt+F4, um die Datenquelle anzu-\n"
            + "zeigen. Nun kannst du beliebig Spaltenköpfe der benötigten\n"
            + "Felder mit der Maus in das Augangsdokument ziehen.\n"
            + "Auf das Angebot eine Briefanrede zu erstellen, solltest du ver-\n"
            + "zichten und stattdessen das Feld »Grussformel« verwenden.",
            AllowCancel = true,
            SizeToContent = true,
            Buttons = { writerButton, folderButton, closeButton }
        };
        writerButton.Click += (s, e) => { StartLibreOfficeWriter(); };
        folderButton.Click += (s, e) => { cls.Utils.ShellOpen(folder); };
        page.Created += (s, e) => // TaskDialog wird oben angezeigt
        {
            nint hwnd = NativeMethods.GetActiveWindow();
            if (hwnd != nint.Zero)
            {
                NativeMethods.SetWindowPos(hwnd, NativeMethods.HWND_TOPMOST, 0, 0, 0, 0,
                    NativeMethods.SWP_NOMOVE | NativeMethods.SWP_NOSIZE | NativeMethods.SWP_NOACTIVATE);
            }
        };
        TaskDialog.ShowDialog(page);
    }

    /// <summary>
    /// Checks in order for a Writer window, then any LibreOffice window, and brings the first match
    /// to the front. Only when neither exists does it start soffice.exe with --writer from the
    /// registry install path. Every failure is shown as an error dialog instead of being thrown.
    /// </summary>
    private void StartLibreOfficeWriter()
    {
        try
        {
            // Prüfen, ob ein Dokument bereits offen ist
            nint hwnd = NativeMethods.GetLastVisibleHandleByTitleEnd("– LibreOffice Writer");
            if (hwnd != nint.Zero)
            {
                NativeMethods.SetForegroundWindow(hwnd);
                return;
            }

            // LibreOffice läuft bereits, aber nicht im Writer-Modus (z.B. nur Calc offen)
            // In diesem Fall das Fenster in den Vordergrund holen
            nint hwndCalc = NativeMethods.GetLastVisibleHandleByTitleEnd("LibreOffice");
            if (hwndCalc != nint.Zero)
            {
                NativeMethods.SetForegroundWindow(hwndCalc);
                return;
            }

            // 2. LibreOffice auf dem System finden
            using (RegistryKey? key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\LibreOffice\UNO\InstallPath"))
            {
                string? installPath = key?.GetValue(null) as string;

                if (!string.IsNullOrEmpty(installPath))
                {
                    string exePath = Path.Combine(installPath, "soffice.exe");
                    if (File.Exists(exePath))
                    {
                        var psi = new ProcessStartInfo
                        {
                            FileName = exePath,
                            Arguments = "--writer", // Wichtig: Startet LibreOffice Writer
                            UseShellExecute = true
                        };
                        Process.Start(psi);
                    }
                    else
                    {
                        cls.Utils.MsgTaskDlg(Handle, "soffice.exe wurde nicht gefunden", exePath);
                    }
                }
                else
                {
                    cls.Utils.MsgTaskDlg(Handle, "LibreOffice-Installationspfad nicht gefunden.", @"Computer\HKEY_LOCAL_MACHINE\SOFTWARE\LibreOffice\UNO\InstallPath");
                }
            }
        }
        catch (Exception ex)
        {
            cls.Utils.ErrTaskDlg(Handle, ex);
        }
    }

    /// <summary>
    /// Rebuilds bookmarkTextDictionary from the form's current texts. Each key is assigned again on
    /// every call, so stale values are overwritten and the key set stays the same.
    /// </summary>
    private void FillWordProcessingDictionary()
    {
        string anrede = cbAnrede.Text.Trim() ?? string.Empty;
        string praefix = cbPraefix.Text.Trim() ?? string.Empty;
        string vorname = tbVorname.Text.Trim() ?? string.Empty;
        string zwischenname = tbZwischenname.Text.Trim() ?? string.Empty;
        string nachname = tbNachname.Text.Trim() ?? string.Empty;
        string nickname = tbNickname.Text.Trim() ?? string.Empty;
        string suffix = tbSuffix.Text.Trim() ?? string.Empty;
        string firma = tbFirma.Text.Trim() ?? string.Empty;
        string position = tbPosition.Text.Trim() ?? string.Empty;
        string strasse = tbStrasse.Text.Trim() ?? string.Empty;
        string postfach = tbPostfach.Text.Trim() ?? string.Empty;
        string plz = cbPLZ.Text.Trim() ?? string.Empty;
        string ort = cbOrt.Text.Trim() ?? string.Empty;
        string land = cbLand.Text.Trim() ?? string.Empty;
        string betreff = tbBetreff.Text.Trim() ?? string.Empty;
        string grussformel = cbGrussformel.Text.Trim() ?? string.Empty;
        string schlussformel = cbSchlussformel.Text.Trim() ?? string.Empty;
        string geburtstag = maskedTextBox.Text.Trim() ?? string.Empty;
        string mail1 = tbMail1.Text.Trim() ?? string.Empty;
        string mail2 = tbMail2.Text.Trim() ?? string.Empty;
        string telefon1 = tbTelefon1.Text.Trim() ?? string.Empty;
        string telefon2 = tbTelefon2.Text.Trim() ?? string.Empty;
        string mobil = tbMobil.Text.Trim() ?? string.Empty;
        string fax = tbFax.Text.Trim() ?? string.Empty;
        string internet = tbInternet.Text.Trim() ?? string.Empty;

        // Keeps only the first letter of the middle name, so "Johann" becomes "J.".
        string? midInitial = string.IsNullOrEmpty(zwischenname) ? null : $"{zwischenname[0]}.";
        // Only "Herr", in any case, becomes "Herrn"; other salutations stay as typed.
        string anredeShort = string.Equals(anrede, "Herr", StringComparison.OrdinalIgnoreCase) ? "Herrn" : anrede;
        // Blank parts are dropped, so Herr, no prefix, Max and Muster give "Herrn Max Muster".
        string fullNameShort = string.Join(" ", new[] { anredeShort, praefix, vorname, nachname }.Where(s => !string.IsNullOrWhiteSpace(s)));
        // For example, "Dr.", "Max", "J.", "Muster" and "Jr." join to "Dr. Max J. Muster Jr.". The
        // salutation is not included.
        string fullNameLong = string.Join(" ", new[] { praefix, vorname, midInitial, nachname, suffix }.Where(s => !string.IsNullOrWhiteSpace(s)));
        // The postal code field wins; the PO box value takes its place only when the postal code
        // is empty.
        string zipCode = string.IsNullOrEmpty(plz) ? postfach : plz;


        // Sonderfälle
        bookmarkTextDictionary["NAMEN"] = string.IsNullOrEmpty(nachname) && !string.IsNullOrEmpty(firma) ? firma : fullNameLong;
        // The company name replaces the person only when the surname is empty and a company is
        // given.
        bookmarkTextDictionary["EMPFAENGER"] = string.IsNullOrEmpty(nachname) && !string.IsNullOrEmpty(firma) ? firma : fullNameShort;
        // Lines are joined with \v, which Word shows as a manual line break, giving for example
        // "Herrn Max Muster\vFirma\vHauptstr. 1\v12345 Köln". Empty lines are dropped, and Trim
        // removes the lone space when postal code or city is missing.
        bookmarkTextDictionary["ANSCHRIFT"] = string.Join("\v", new[] { fullNameShort, firma, strasse, (zipCode + " " + ort).Trim() }.Where(s => !string.IsNullOrWhiteSpace(s)));

        bookmarkTextDictionary["Anrede"] = anrede;
        bookmarkTextDictionary["Praefix"] = praefix;
        bookmarkTextDictionary["Vorname"] = vorname;
        bookmarkTextDictionary["Zwischenname"] = zwischenname;
        bookmarkTextDictionary["Nickname"] = nickname;
        bookmarkTextDictionary["Nachname"] = nachname;
        bookmarkTextDictionary["Suffix"] = suffix;
        bookmarkTextDictionary["Unternehmen"] = firma;
        bookmarkTextDictionary["Position"] = position;
        bookmarkTextDictionary["Adresse"] = strasse;
        bookmarkTextDictionary["PLZ"] = plz;
        bookmarkTextDictionary["Ort"] = ort;
        bookmarkTextDictionary["Postfach"] = postfach;
        bookmarkTextDictionary["Land"] = land;
        bookmarkTextDictionary["Betreff"] = betreff;
        bookmarkTextDictionary["Grussformel"] = grussformel;
        bookmarkTextDictionary["Schlussformel"] = schlussformel;
        bookmarkTextDictionary["Geburtstag"] = geburtstag;
        bookmarkTextDictionary["Mail1"] = mail1;
        bookmarkTextDictionary["Mail2"] = mail2;
        bookmarkTextDictionary["Telefon1"] = telefon1;
        bookmarkTextDictionary["Telefon2"] = telefon2;
        bookmarkTextDictionary["Mobil"] = mobil;
        bookmarkTextDictionary["Fax"] = fax;
        bookmarkTextDictionary["Internet"] = internet;
    }

    /// <summary>
    /// The dictionary is filled first so its keys can be listed as bookmark names. The settings
    /// dialog opens when the info dialog returns true.
    /// </summary>
    private async void WordHelpToolStripMenuItem_Click(object sender, EventArgs e)
    {
        FillWordProcessingDictionary();
        if (cls.WordManager.ShowWordBookmarksInfoDialog(Handle, [.. bookmarkTextDictionary.Keys], _settings.WordProcessorProgram))
        {
            await OpenSettingsAsync(false);
        }
    }

    private void WordToolStripMenuItem_Click(object sender, EventArgs e)
    {
        WordTSButton_Click(sender, e);
    }

    private void WordTSMenuItem_Click(object sender, EventArgs e)
    {
        WordTSButton_Click(sender, e);
    }

    /// <summary>
    /// The wait cursor covers filling the dictionary and building the print form, and is reset
    /// before that form is shown modally.
    /// </summary>
    private void EnvelopeTSButton_Click(object sender, EventArgs e)
    {
        this.Cursor = Cursors.WaitCursor;
        FillWordProcessingDictionary();
        using (FrmPrintSetting PrintSettingForm = new(_settings, bookmarkTextDictionary))
        {
            cls.Utils.RestoreWindowBounds(PrintSettingForm, _settings.PrintWindowPosition);
            this.Cursor = Cursors.Default;
            if (PrintSettingForm.ShowDialog() == DialogResult.OK)
            {
                // When the form is maximized or minimized, RestoreBounds supplies its normal size
                // and position instead of the screen-filling bounds.
                Rectangle bounds = (PrintSettingForm.WindowState == FormWindowState.Normal)
                    ? PrintSettingForm.DesktopBounds
                    : PrintSettingForm.RestoreBounds;

                // Position in der Settings-Instanz (für den Abgleich beim Speichern) 
                _settings.PrintWindowPosition = new cls.WindowPlacement
                {
                    X = bounds.X,
                    Y = bounds.Y,
                    Width = bounds.Width,
                    Height = bounds.Height
                };

                // Save
                SettingsManager.Save(_settings, _settingsPath);
            }
        }
    }

    private void EnvelopeToolStripMenuItem_Click(object sender, EventArgs e)
    {
        EnvelopeTSButton_Click(sender, e);
    }
}
