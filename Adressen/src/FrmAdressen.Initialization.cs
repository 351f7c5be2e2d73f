using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Adressen.cls;
using Adressen.frm;
using Adressen.Properties;
using Microsoft.EntityFrameworkCore;

namespace Adressen;

/// <summary>
/// Constructor, detail loading and grid helpers.
/// </summary>
public partial class FrmAdressen
{
    private Action? _pendingDetailLoad;
    private bool _isFreshlyCreatedDatabase;

    public FrmAdressen(string[]? args = null)
    {
        _splashScreen = new FrmSplashScreen { StartPosition = FormStartPosition.CenterScreen, TopMost = true };
        _splashScreen.Show();
        _splashScreen.Update();

        InitializeComponent();

        appName = "Adressen";
        appCont = "Google Kontakte";
        appLong = "Adressen & Kontakte";

        _settingsPath = SettingsManager.DefaultPath;
        string appData = Path.GetDirectoryName(_settingsPath)!;
        Directory.CreateDirectory(appData);
        _settings = SettingsManager.Load(_settingsPath);
        if (SettingsManager.LastLoadProblem is { } problem) Utils.MsgTaskDlg(IntPtr.Zero, "Einstellungen", problem, TaskDialogIcon.Warning);
        tokenDir = Path.Combine(appData, "Token");
        secretPath = Path.Combine(appData, "client_secret.json");

        culture = new CultureInfo("de-DE");
        formats = ["dd.MM.yyyy", "d.M.yyyy"];
        documentTypes = ["*.doc", "*.docx", "*.odt", "*.rtf", "*.txt", "*.pdf"];
        imageTypes = ["*.jpg", "*.jpeg", "*.png", "*.gif", "*.bmp", "*.tif"];
        pictureBoxExtensions = [".jpg", ".jpeg", ".png", ".gif", ".bmp"];
        grussformelList =
        [
            "Liebe #vorname", "Lieber #vorname", "Hallo #vorname", "Hallo #nickname",
            "Sehr geehrte Frau #titel #nachname", "Sehr geehrter Herr #titel #nachname",
            "Sehr geehrte Damen und Herren"
        ];
        bookmarkTextDictionary = [];
        FillWordProcessingDictionary(); // all bookmark names from the start (F11 lists its keys)
        allAddressMemberships = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
        curAddressMemberships = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
        allContactMemberships = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
        curContactMemberships = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
        _searchManager = new TextBoxSearchManager();
        _firstTimeNotify = true;

        editControlsDictionary = new Dictionary<Control, string>
        {
            { cbAnrede, "Anrede" }, { cbPraefix, "Praefix" }, { tbVorname, "Vorname" },
            { tbZwischenname, "Zwischenname" }, { tbNachname, "Nachname" }, { tbNickname, "Nickname" },
            { tbSuffix, "Suffix" }, { tbFirma, "Firma" }, { tbPosition, "Position" },
            { tbStrasse, "Strasse" }, { tbPostfach, "Postfach" }, { cbPLZ, "PLZ" }, { cbOrt, "Ort" },
            { cbLand, "Land" }, { tbBetreff, "Betreff" }, { cbGrussformel, "Grussformel" },
            { cbSchlussformel, "Schlussformel" }, { tbMail1, "Mail1" }, { tbMail2, "Mail2" },
            { tbTelefon1, "Telefon1" }, { tbTelefon2, "Telefon2" }, { tbMobil, "Mobil" }, { tbFax, "Fax" },
            { tbInternet, "Internet" }, { tbNotizen, "Notizen" }
        };
        dataFields = ["Id", .. editControlsDictionary.Values, "Geburtstag", "Erinnerung"];

        // Command line: a database file to open, and "/min" to start in the tray.
        foreach (string arg in args ?? [])
        {
            if (arg.Equals("/min", StringComparison.OrdinalIgnoreCase) || arg.Equals("-min", StringComparison.OrdinalIgnoreCase))
                _startMinToTray = true;
            else if (File.Exists(arg))
            {
                _databaseFilePath = Path.GetFullPath(arg);
                databaseFromArgs = true;
            }
        }

        ApplyMenuImages();
        InitializeSpecialCharactersMenu();
        min2TrayTSButton.Paint += Min2TrayTSButton_Paint;
        min2TrayTSButton.MouseEnter += ResetTrayButtonColorToLayout;
        min2TrayTSButton.MouseMove += ShowTrayButtonHover;
        min2TrayTSButton.MouseLeave += ResetTrayButtonColorToToolStrip;
        min2TrayTSButton.MouseUp += ClearTrayButtonHover;
        editToolStripMenuItem.DropDown.Opening += EditToolStripMenuItem_DropDownOpening;

        if (_settings.MainWindowPosition is { Width: > 0, Height: > 0 } pos)
        {
            StartPosition = FormStartPosition.Manual;
            Utils.RestoreWindowBounds(this, pos);
        }
        if (_settings.WindowMaximized) WindowState = FormWindowState.Maximized;

        UpdateAppearanceStatus();
        SetColorScheme();
        DisplayPlaceholderText(_settings.ShowPlaceholderText);
        CloseDatabaseConnection();
        UpdateFileName(string.Empty, true);
    }

    #region Hilfsmethoden

    private async Task Clear_Search_Remove_Filter()
    {
        searchTimer.Stop();
        if (filterRemoveToolStripMenuItem.Visible)
        {
            FilterRemoveToolStripMenuItem_Click(null!, EventArgs.Empty);
            await Task.Yield();
        }
        _advancedSearchCriteria = null;
        SetSearchTextIgnoreChange(string.Empty);
        UpdateFilterUIState();
    }

    private void SetSearchTextIgnoreChange(string text)
    {
        ignoreSearchChange = true;
        try
        {
            searchTSTextBox.Text = text;
        }
        finally
        {
            ignoreSearchChange = false;
        }
        tsClearLabel.Visible = !string.IsNullOrEmpty(text);
    }

    private void SyncGridToPosition(DataGridView dgv, BindingSource bs, int index, bool focusGrid)
    {
        if (index < 0 || index >= bs.Count || index >= dgv.Rows.Count) return;
        bs.Position = index;
        // Mono's GetFirstColumn always returns null, and without a current cell the grid would
        // keep marking the old row.
        var firstCol = dgv.Columns.Cast<DataGridViewColumn>().Where(c => c.Visible).OrderBy(c => c.DisplayIndex).FirstOrDefault();
        if (firstCol != null) dgv.CurrentCell = dgv.Rows[index].Cells[firstCol.Index];
        dgv.Rows[index].Selected = true;
        if (!Utils.RowIsVisible(dgv, dgv.Rows[index])) dgv.FirstDisplayedScrollingRowIndex = index;
        if (focusGrid) dgv.Focus();
    }

    private void SelectFirstAddressRow() => SyncGridToPosition(addressDGV, addressBSource, 0, !searchTSTextBox.Focused);

    private void ScheduleDetailLoad(Action loader)
    {
        var now = DateTime.Now;
        bool rapid = (now - _lastCurrentChanged).TotalMilliseconds < RapidNavigationMs;
        _lastCurrentChanged = now;
        detailTimer.Stop();
        if (rapid)
        {
            _pendingDetailLoad = loader;
            detailTimer.Start();
        }
        else
        {
            _pendingDetailLoad = null;
            loader();
        }
    }

    private void DetailTimer_Tick(object? sender, EventArgs e)
    {
        detailTimer.Stop();
        if (_isClosing) return;
        var loader = _pendingDetailLoad;
        _pendingDetailLoad = null;
        loader?.Invoke();
    }

    private void LoadCurrentAddressDetails()
    {
        if (_isFiltering || isSelectionChanging) return;

        if (addressBSource.Current is not Adresse cur)
        {
            topAlignZoomPictureBox.Image = Resources.Avatar150;
            delPictboxToolStripButton.Enabled = false;
            AgeLabel_MaskedTB_Clear();
            ClearEditControls();
            labelLastMod.Text = string.Empty;
            flowLayoutPanel.Controls.Clear();
            curAddressMemberships.Clear();
            dokuListView.Items.Clear();
            UpdateTagComboBoxDataSource();
            return;
        }

        ignoreTextChange = true;
        try
        {
            ShowPhotoInPictureBox(cur);
            ErzeugeGrussformeln();
            if (cur.Geburtstag.HasValue) AgeLabel_MaskedTB_Set(cur.Geburtstag.Value);
            else AgeLabel_MaskedTB_Clear();
            labelLastMod.Text = cur.LastModified.HasValue ? cur.LastModified.Value.ToLocalTime().ToString("d.M.yyyy HH:mm") : string.Empty;
            LoadGroupsForCurrentAddress();
            UpdatePlaceholderVis();
            UpdateDocumentListView(cur);
            LinkLabel_Enabled();
            UpdateEditControlTooltips();
        }
        catch (Exception ex)
        {
            Utils.ErrTaskDlg(Handle, ex);
        }
        finally
        {
            ignoreTextChange = false;
        }
    }

    private void UpdateAddressStatusBar()
    {
        if (_context == null)
        {
            toolStripStatusLabel.Text = string.Empty;
            return;
        }
        // The bound list, not Local: an added row reaches Local only after the list has reported it.
        int allCount = _context.Adressen.Local.ToBindingList().Count;
        int visCount = addressBSource.Count;
        toolStripStatusLabel.Text = visCount == allCount ? $"{allCount} Adressen" : $"{visCount}/{allCount} Adressen";
    }

    /// <summary>
    /// Title: program name and database file, and which list is shown (the save path calls this for both
    /// lists in turn, the contact list last). A call for the local list (isLocal) also resets its editing
    /// state: no row for adding (the open path allows it for a new file afterwards), "Neu" while a
    /// database is open.
    /// </summary>
    private void UpdateFileName(string file, bool isLocal)
    {
        string name = string.IsNullOrEmpty(file) ? "(keine Datenbank)" : Path.GetFileName(file);
        Text = tabControl.SelectedTab != contactTabPage ? $"{appName} - {name}" : $"{appName} - {name} ({appCont})";
        if (!isLocal) return;
        addressDGV.AllowUserToAddRows = false;
        newTSButton.Enabled = !string.IsNullOrEmpty(file);
    }

    private void ApplyColumnSettings(DataGridView dgv)
    {
        foreach (DataGridViewColumn col in dgv.Columns)
        {
            // Only the fields of the edit panel, the birthday and the group list are shown as columns.
            col.Visible = editControlsDictionary.ContainsValue(col.DataPropertyName) || col.DataPropertyName == "Geburtstag";
            if (col.ValueType == typeof(DateOnly?) || col.ValueType == typeof(DateOnly)) col.DefaultCellStyle.Format = "dd.MM.yyyy";
        }
        HideOptionalColumns(dgv);
    }

    private void HideOptionalColumns(DataGridView dgv)
    {
        string[] optional = ["Praefix", "Zwischenname", "Nickname", "Suffix", "Position", "Postfach", "Land", "Betreff",
            "Grussformel", "Schlussformel", "Mail2", "Telefon2", "Fax", "Internet", "Notizen"];
        foreach (var name in optional)
            if (dgv.Columns[name] is { } col) col.Visible = false;
    }

    /// <summary>
    /// Fits the columns of the list shown, unless the open file's view state keeps widths for it.
    /// </summary>
    private void AutoFitColumnsForCurrentTab()
    {
        var dgv = tabControl.SelectedTab == contactTabPage ? contactDGV : addressDGV;
        if (_context?.Ansicht[dgv == contactDGV ? "Contact" : "Address"]?.Dgv?.ColumnWidths is { Length: > 0 }) return;
        dgv.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells);
    }

    /// <summary>
    /// Binds the edit controls to the list shown: text boxes by field name, the birthday box
    /// through dd.MM.yyyy text, the reminder check box.
    /// </summary>
    private void SwitchDataBinding(BindingSource bs)
    {
        ignoreTextChange = true;
        try
        {
            foreach (var (control, field) in editControlsDictionary)
            {
                Unbind(control);
                control.Text = string.Empty; // Mono's binding keeps the old text while its list has no current record
                control.DataBindings.Add("Text", bs, field, true, DataSourceUpdateMode.OnValidation, string.Empty);
            }

            Unbind(maskedTextBox);
            maskedTextBox.Mask = @"00\.00\.0000";
            var birthday = new Binding("Text", bs, "Geburtstag", true, DataSourceUpdateMode.Never);
            birthday.Format += (s, e) => e.Value = e.Value is DateOnly d ? d.ToString("dd.MM.yyyy") : string.Empty;
            birthday.Parse += (s, e) => e.Value = DateOnly.TryParseExact(e.Value as string ?? string.Empty, "dd.MM.yyyy", out DateOnly d) ? d : null;
            maskedTextBox.DataBindings.Add(birthday);

            Unbind(ckbReminding);
            ckbReminding.DataBindings.Add("Checked", bs, "Erinnerung", true, DataSourceUpdateMode.Never, false);
        }
        finally
        {
            ignoreTextChange = false;
        }

        // Mono's DataBindings.Clear leaves a removed binding hooked to its box and its list: it would
        // still write the box's text into that list's record on validation and show that record
        // when the list moves. It is switched off before it is removed.
        static void Unbind(Control control)
        {
            foreach (Binding old in control.DataBindings)
            {
                old.DataSourceUpdateMode = DataSourceUpdateMode.Never;
                old.ControlUpdateMode = ControlUpdateMode.Never;
            }
            control.DataBindings.Clear();
        }
    }

    private void SetCommonButtonState(bool hasRows)
    {
        deleteTSButton.Enabled = copyTSButton.Enabled = clipboardTSButton.Enabled = wordTSButton.Enabled
            = envelopeTSButton.Enabled = hasRows;
        deleteToolStripMenuItem.Enabled = duplicateToolStripMenuItem.Enabled = clipboardTSMenuItem.Enabled
            = wordToolStripMenuItem.Enabled = envelopeToolStripMenuItem.Enabled = printSingleToolStripMenuItem.Enabled
            = mailWriteToolStripMenuItem.Enabled = vcardExportToolStripMenuItem.Enabled = hasRows;
        addPictboxToolStripButton.Enabled = tagComboBox.Enabled = tagButton.Enabled = hasRows;
    }

    private void LinkLabel_Enabled()
    {
        mail1LinkLabel.Enabled = !string.IsNullOrWhiteSpace(tbMail1.Text);
        mail2LinkLabel.Enabled = !string.IsNullOrWhiteSpace(tbMail2.Text);
        tel1LinkLabel.Enabled = !string.IsNullOrWhiteSpace(tbTelefon1.Text);
        tel2LinkLabel.Enabled = !string.IsNullOrWhiteSpace(tbTelefon2.Text);
        mobilLinkLabel.Enabled = !string.IsNullOrWhiteSpace(tbMobil.Text);
        internetLinkLabel.Enabled = !string.IsNullOrWhiteSpace(tbInternet.Text);
    }

    /// <summary>
    /// Fills the greeting suggestions from the templates with the names of the record shown.
    /// </summary>
    private void ErzeugeGrussformeln()
    {
        var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            ["vorname"] = tbVorname.Text.Trim(),
            ["nickname"] = tbNickname.Text.Trim(),
            ["nachname"] = tbNachname.Text.Trim(),
            ["titel"] = cbPraefix.Text.Trim()
        };
        var suggestions = new AutoCompleteStringCollection();
        foreach (var template in grussformelList)
        {
            bool complete = true;
            string text = PlaceholderRegex().Replace(template, m =>
            {
                string v = values[m.Groups[1].Value];
                if (v.Length == 0 && !m.Groups[1].Value.Equals("titel", StringComparison.OrdinalIgnoreCase)) complete = false;
                return v;
            });
            if (complete) suggestions.Add(Regex.Replace(text, @"\s+", " ").Trim());
        }
        cbGrussformel.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
        cbGrussformel.AutoCompleteSource = AutoCompleteSource.CustomSource;
        cbGrussformel.AutoCompleteCustomSource = suggestions;
    }

    private void AgeLabel_MaskedTB_Set(DateOnly birthday)
    {
        DateOnly today = DateOnly.FromDateTime(DateTime.Today);
        if (DeathDateRegex().IsMatch(tbBetreff.Text))
        {
            ageLabel.Text = "verstorben";
        }
        else if (birthday > today)
        {
            ageLabel.Text = string.Empty;
        }
        else
        {
            int age = today.Year - birthday.Year;
            if (birthday > today.AddYears(-age)) age--;
            ageLabel.Text = $"Alter: {age} Jahre";
        }
        btnResetDate.Enabled = ckbReminding.Enabled = true;
    }

    private void AgeLabel_MaskedTB_Clear()
    {
        ageLabel.Text = string.Empty;
        btnResetDate.Enabled = ckbReminding.Enabled = false;
    }

    /// <summary>
    /// Empties the bound edit controls of a list without a current record (Mono's bindings keep the last record's
    /// text and state there; .NET's empty them).
    /// </summary>
    private void ClearEditControls()
    {
        ignoreTextChange = true;
        foreach (var control in editControlsDictionary.Keys.Append(maskedTextBox)) control.Text = string.Empty;
        ckbReminding.Checked = false;
        ignoreTextChange = false;
    }

    /// <summary>
    /// Shows the field names (the controls' Tag) as grey hints inside empty boxes, or removes them.
    /// </summary>
    private void DisplayPlaceholderText(bool show)
    {
        foreach (var box in editControlsDictionary.Keys.OfType<PaddedTextBox>())
            box.PlaceholderText = show ? box.Tag?.ToString() ?? string.Empty : string.Empty;
        UpdateEditControlTooltips();
    }

    #region Auswahl speichern

    /// <summary>
    /// A new, empty database file with the program's schema (made as CreateNewDatabase makes one).
    /// </summary>
    private void CreateDatabaseWithSchemaFrom(string targetPath, AdressenDbContext source) => CreateNewDatabase(targetPath);

    /// <summary>
    /// Copies the addresses shown (filtered and sorted as in the list) with their groups, photo and
    /// documents into the database at targetPath.
    /// </summary>
    private void CopyShownAddressesTo(string targetPath, AdressenDbContext source)
    {
        var shown = addressBSource.OfType<Adresse>().ToList();
        using var target = new AdressenDbContext(targetPath);
        var groups = new Dictionary<string, Gruppe>(StringComparer.OrdinalIgnoreCase);
        foreach (var address in shown)
        {
            var copy = new Adresse();
            foreach (var field in dataFields.Where(f => f != "Id"))
            {
                var property = typeof(Adresse).GetProperty(field);
                if (property is { CanWrite: true }) property.SetValue(copy, property.GetValue(address));
            }
            if (address.Foto?.Fotodaten is { Length: > 0 } photo) copy.Foto = new Foto { Fotodaten = photo };
            foreach (var group in address.Gruppen)
            {
                if (!groups.TryGetValue(group.Name, out var shared)) groups[group.Name] = shared = new Gruppe { Name = group.Name };
                copy.Gruppen.Add(shared);
            }
            foreach (var document in address.Dokumente) copy.Dokumente.Add(new Dokument { Dateipfad = document.Dateipfad });
            target.Adressen.Add(copy);
        }
        target.SaveChanges();
    }

    /// <summary>
    /// The contacts shown become the addresses of a new database at targetPath.
    /// </summary>
    private void SaveShownContactsAsDatabase(string targetPath, AdressenDbContext? source) => SaveGoogleContactsLocal(targetPath).GetAwaiter().GetResult();

    #endregion

    #endregion
}

/// <summary>
/// Bodies of the [GeneratedRegex] methods, built from the pattern in their own attribute
/// (net48 has no regex source generator), and the form's unqualified InvokeAsync.
/// </summary>
public partial class FrmAdressen
{
    private static readonly Dictionary<string, Regex> _generatedRegexes = [];

    private static partial Regex DeathDateRegex() => RegexFromAttribute(nameof(DeathDateRegex));

    private static partial Regex PlaceholderRegex() => RegexFromAttribute(nameof(PlaceholderRegex));

    private static Regex RegexFromAttribute(string methodName)
    {
        lock (_generatedRegexes)
        {
            if (!_generatedRegexes.TryGetValue(methodName, out var regex))
            {
                var attribute = typeof(FrmAdressen).GetMethod(methodName, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static)!
                    .GetCustomAttributes(typeof(GeneratedRegexAttribute), false).Cast<GeneratedRegexAttribute>().First();
                _generatedRegexes[methodName] = regex = new Regex(attribute.Pattern, attribute.Options);
            }
            return regex;
        }
    }

    /// <summary>
    /// True for the document and image types the letter folder is watched for ("*.pdf" and the like).
    /// </summary>
    private bool IsWatchedFileType(string? path)
        => path != null && documentTypes.Concat(imageTypes).Any(p => path.EndsWith(p.TrimStart('*'), StringComparison.OrdinalIgnoreCase));

    private Task InvokeAsync(Action callback) => ((Control)this).InvokeAsync(callback);
}
