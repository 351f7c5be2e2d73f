/*
 * Event handlers for the main form, which shows addresses from a database and Google contacts on
 * two tabs. They keep the address grid, its binding source and the detail panel in step, using
 * shared fields (_lastProcessedEntry, _savedAddressScrollIndex, _isFiltering) that several
 * handlers set and read. On a tab change, the search text, the data binding and the documents tab
 * are swapped between the two lists. Predefined filters run one predicate over the list of the tab
 * shown. Detail controls get focus colours, date checking and link starting. The mail merge writes
 * the shown addresses to a CSV file.
 */
using System.Diagnostics;
using System.IO;
using Adressen.cls;
using Adressen.frm;
using Microsoft.EntityFrameworkCore;

namespace Adressen;

/// <summary>
/// Event handlers wired by the Designer: the address grid, the tabs, the filter menu, the detail
/// panel and the view menu.
/// </summary>
public partial class FrmAdressen
{
    #region Adressliste

    /// <summary>
    /// Skips changes raised while a filter runs or a selection is being set, and repeats for the
    /// entry already handled; the detail load goes through ScheduleDetailLoad rather than running
    /// here.
    /// </summary>
    private void AddressBindingSource_CurrentChanged(object? sender, EventArgs e)
    {
        if (_isFiltering || isSelectionChanging) return;
        // A repeat is the same object by reference; handlers that set _lastProcessedEntry to null
        // make the next change count as new.
        if (ReferenceEquals(_lastProcessedEntry, addressBSource.Current)) return;
        _lastProcessedEntry = addressBSource.Current;
        ScheduleDetailLoad(LoadCurrentAddressDetails);
    }

    /// <summary>
    /// Passing the grid as sender makes the column chooser work on this grid rather than fall back
    /// to the one of the tab shown.
    /// </summary>
    private void AddressDGV_ColumnHeaderMouseClick(object? sender, DataGridViewCellMouseEventArgs e)
    {
        if (e.Button == MouseButtons.Right) ColumnSelectToolStripMenuItem_Click(addressDGV, e);
    }

    /// <summary>
    /// Puts back the first visible row remembered by the Scroll and SelectionChanged handlers, once
    /// the grid has been bound again.
    /// </summary>
    private void AddressDGV_DataBindingComplete(object? sender, DataGridViewBindingCompleteEventArgs e)
    {
        if (_savedAddressScrollIndex >= 0 && _savedAddressScrollIndex < addressDGV.RowCount)
        {
            // Posted so it runs after binding finishes; the row count is checked again inside,
            // because rows may have gone in between, and any failure is ignored.
            addressDGV.InvokeAsync(() =>
            {
                try
                {
                    if (_savedAddressScrollIndex < addressDGV.RowCount)
                        addressDGV.FirstDisplayedScrollingRowIndex = _savedAddressScrollIndex;
                }
                catch { }
            });
        }
    }

    /// <summary>
    /// Only index and argument errors are silenced; every other data error keeps the grid's default
    /// handling.
    /// </summary>
    private void AddressDGV_DataError(object? sender, DataGridViewDataErrorEventArgs e)
    {
        if (e.Exception is IndexOutOfRangeException || e.Exception is ArgumentException)
        {
            e.Cancel = true;
            e.ThrowException = false;
        }
    }

    /// <summary>
    /// The grid is bound again after a database was opened or saved: columns, edit bindings,
    /// groups and the current-changed handler come back with it.
    /// </summary>
    private void AddressDGV_DataSourceChanged(object? sender, EventArgs e)
    {
        // Without a bound list and an open context there is nothing to set up.
        if (addressDGV.DataSource == null || _context == null) return;
        ApplyColumnSettings(addressDGV);
        if (tabControl.SelectedTab == addressTabPage) SwitchDataBinding(addressBSource);
        // Removing before adding keeps exactly one subscription, however often the data source
        // changes.
        addressBSource.CurrentChanged -= AddressBindingSource_CurrentChanged;
        addressBSource.CurrentChanged += AddressBindingSource_CurrentChanged;
        PopulateMemberships();
        StartSearchCacheWarmup();
        BuildEmailDomains();
        SetCommonButtonState(addressBSource.Count > 0);
        UpdateAddressStatusBar();
        // Cleared so the next current-changed event for this entry is not skipped as a repeat of
        // an earlier one.
        _lastProcessedEntry = null;
        LoadCurrentAddressDetails();
    }

    private void AddressDGV_KeyDown(object? sender, KeyEventArgs e)
    {
        // Shift+F10 and the menu key open the row menu at the current row (Mono raises no
        // RowContextMenuStripNeeded).
        if ((e.KeyData == (Keys.Shift | Keys.F10) || e.KeyCode == Keys.Apps) && addressDGV.CurrentRow != null)
        {
            // The menu opens at the top-left corner of the current row's visible rectangle.
            contextDgvMenu.Show(addressDGV, addressDGV.GetRowDisplayRectangle(addressDGV.CurrentRow.Index, false).Location);
            e.Handled = true;
            return;
        }
        // All other keys go to the contact grid's key handler, so both grids share one key
        // behaviour.
        ContactDGV_KeyDown(addressDGV, e);
    }

    /// <summary>
    /// A right-click on a cell makes its row the current one, so the menu acts on that row, and opens
    /// the row menu, as the Google list does (Mono's grid then makes the cell under the pointer current).
    /// </summary>
    private void AddressDGV_MouseDown(object? sender, MouseEventArgs e)
    {
        // Setting the binding source position, not just the grid cell, raises CurrentChanged, so
        // the detail panel follows the right-clicked row.
        if (e.Button != MouseButtons.Right) return;
        var hit = addressDGV.HitTest(e.X, e.Y);
        if (hit.Type != DataGridViewHitTestType.Cell) return;
        addressBSource.Position = hit.RowIndex;
        contextDgvMenu.Show(addressDGV, e.Location);
    }

    /// <summary>
    /// Selected rows take the grid's selection colours; other rows alternate by index parity, for
    /// example row 4 gets the base colour and row 5 the alternate one. The row's own selection
    /// colours are set as well, so its style overrides the grid defaults in both states.
    /// </summary>
    private void AddressDGV_RowPrePaint(object? sender, DataGridViewRowPrePaintEventArgs e)
    {
        if (e.RowIndex < 0) return;
        bool isSelected = e.State.HasFlag(DataGridViewElementStates.Selected);
        Color rowBack, rowFore;
        if (isSelected)
        {
            rowBack = addressDGV.DefaultCellStyle.SelectionBackColor;
            rowFore = addressDGV.DefaultCellStyle.SelectionForeColor;
        }
        else
        {
            Color baseColor = _isDarkMode ? Color.FromArgb(45, 40, 35) : Color.FloralWhite;
            Color altColor = _isDarkMode ? Color.FromArgb(30, 28, 25) : Color.White;
            rowBack = e.RowIndex % 2 == 0 ? baseColor : altColor;
            rowFore = addressDGV.DefaultCellStyle.ForeColor;
        }
        var row = addressDGV.Rows[e.RowIndex];
        row.DefaultCellStyle.BackColor = rowBack;
        row.DefaultCellStyle.SelectionBackColor = rowBack;
        row.DefaultCellStyle.SelectionForeColor = rowFore;
    }

    private void AddressDGV_RowsAdded(object? sender, DataGridViewRowsAddedEventArgs e) => AddressRowsChanged();

    private void AddressDGV_RowsRemoved(object? sender, DataGridViewRowsRemovedEventArgs e) => AddressRowsChanged();

    /// <summary>
    /// Skipped while filtering and while the contact tab is shown, where the address status bar and
    /// buttons are not in use.
    /// </summary>
    private void AddressRowsChanged()
    {
        if (_isFiltering || tabControl.SelectedTab != addressTabPage) return;
        UpdateAddressStatusBar();
        // The list, not the grid: Mono's grid is empty for a moment while ResetBindings rebuilds it.
        SetCommonButtonState(addressBSource.Count > 0);
    }

    /// <summary>
    /// Only vertical scrolling changes the row remembered for the restore after rebinding.
    /// </summary>
    private void AddressDGV_Scroll(object? sender, ScrollEventArgs e)
    {
        if (e.ScrollOrientation == ScrollOrientation.VerticalScroll)
            _savedAddressScrollIndex = addressDGV.FirstDisplayedScrollingRowIndex;
    }

    private void AddressDGV_SelectionChanged(object? sender, EventArgs e)
    {
        // The index is -1 when no row is displayed; that value is not kept.
        if (addressDGV.FirstDisplayedScrollingRowIndex >= 0)
            _savedAddressScrollIndex = addressDGV.FirstDisplayedScrollingRowIndex;
    }

    /// <summary>
    /// Shared by grids: a right-click on a data cell, not a header, leaves that row as the only
    /// selection and makes the cell current.
    /// </summary>
    private void DGV_CellMouseDown_SelectRow(object? sender, DataGridViewCellMouseEventArgs e)
    {
        if (e.Button != MouseButtons.Right || e.RowIndex < 0 || e.ColumnIndex < 0 || sender is not DataGridView dgv) return;
        dgv.ClearSelection();
        dgv.Rows[e.RowIndex].Selected = true;
        dgv.CurrentCell = dgv.Rows[e.RowIndex].Cells[e.ColumnIndex];
    }

    #endregion

    #region Registerkarten

    /// <summary>
    /// Leaving the contact tab with unsaved changes cancels the switch at once, before the await,
    /// since the event args are only read synchronously. After a positive ContactChanges_Check, the
    /// switch is done again programmatically, and the flag checked first lets that second switch
    /// pass.
    /// </summary>
    private async void TabControl_Selecting(object? sender, TabControlCancelEventArgs e)
    {
        if (_isTabSwitchingProgrammatically) return;
        _previousTab = tabControl.SelectedTab;
        if (_previousTab == contactTabPage && HasRealContactChanges(_lastActiveContact, _originalContactSnapshot))
        {
            e.Cancel = true;
            var target = e.TabPage;
            if (await ContactChanges_Check(false)) SelectTabProgrammatically(target);
        }
    }

    private void TabControl_SelectedIndexChanged(object? sender, EventArgs e)
    {
        // Each tab keeps its own search text: the text of the tab left is stored and the one kept
        // for the entered tab is restored without triggering a search.
        bool isAddressTab = tabControl.SelectedTab == addressTabPage;
        if (isAddressTab)
        {
            lastContactSearch = searchTSTextBox.Text;
            SetSearchTextIgnoreChange(lastAddressSearch ?? string.Empty);
            // The documents page is taken out of the detail tabs on the contact tab and re-added
            // when addresses are shown again, at the end of the tab row.
            if (deactivatedPage != null && !tabulation.TabPages.Contains(deactivatedPage))
            {
                tabulation.TabPages.Add(deactivatedPage);
                deactivatedPage = null;
            }
            SwitchDataBinding(addressBSource);
            UpdateFileName(_databaseFilePath, true);
            btnEditContact.Visible = false;
            duplicateToolStripMenuItem.Enabled = addressBSource.Count > 0;
            SetCommonButtonState(addressBSource.Count > 0);
            UpdateAddressStatusBar();
            // Cleared so the details are reloaded, and the next change of the current entry is not
            // mistaken for a repeat.
            _lastProcessedEntry = null;
            LoadCurrentAddressDetails();
        }
        else
        {
            lastAddressSearch = searchTSTextBox.Text;
            SetSearchTextIgnoreChange(lastContactSearch ?? string.Empty);
            if (tabulation.TabPages.Contains(tabPageDoku))
            {
                deactivatedPage = tabPageDoku;
                tabulation.TabPages.Remove(tabPageDoku);
            }
            SwitchDataBinding(contactBSource);
            UpdateFileName(_databaseFilePath, false);
            // The edit button only shows when a contact is current.
            btnEditContact.Visible = contactBSource.Current is Contact;
            SetCommonButtonState(contactBSource.Count > 0);
            duplicateToolStripMenuItem.Enabled = false;
            // Without loaded Google contacts, the status bar is emptied instead of counting them.
            if (_allGoogleContacts != null) UpdateContactStatusBar();
            else toolStripStatusLabel.Text = string.Empty;
            LoadCurrentContactDetails();
        }
        BuildEmailDomains();
        UpdateTagComboBoxDataSource();
        UpdateFilterUIState();
        UpdateSaveButton();
        // Set last, after all state for the new tab is in place.
        _previousTab = tabControl.SelectedTab;
    }

    #endregion

    #region Filter

    /// <summary>
    /// Runs one predefined filter over the list of the tab shown.
    /// </summary>
    private void ApplyFieldFilter(Func<Adresse, bool>? addressPredicate, Func<Contact, bool>? contactPredicate, string statusText)
    {
        // A null predicate, a closed database or unloaded contacts makes the filter do nothing on
        // that tab; the letter filters, for example, pass null for contacts.
        if (tabControl.SelectedTab == addressTabPage && _context != null && addressPredicate != null)
            ExecuteFilter(_context.Adressen.Local, addressBSource, addressDGV, addressPredicate, statusText, "Adressen");
        else if (tabControl.SelectedTab == contactTabPage && _allGoogleContacts != null && contactPredicate != null)
            ExecuteFilter(_allGoogleContacts, contactBSource, contactDGV, contactPredicate, statusText, "Google Kontakte");
    }

    private static bool Has(string? value) => !string.IsNullOrWhiteSpace(value);

    /// <summary>
    /// A postal address counts as complete with a street or a post box plus both postcode and town;
    /// a post box with postcode but no town yields false.
    /// </summary>
    private static bool CompleteAddress(string? strasse, string? postfach, string? plz, string? ort)
        => (Has(strasse) || Has(postfach)) && Has(plz) && Has(ort);

    private void AdressenMitBriefToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => a.Dokumente.Count > 0, null, "mit Briefen");
    private void AdressenOhneBriefToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => a.Dokumente.Count == 0, null, "ohne Briefe");
    /// <summary>
    /// Photos are loaded first so the address predicate sees Foto filled in for every address with
    /// a stored photo.
    /// </summary>
    private void PhotoPlusFilterToolStripMenuItem_Click(object? sender, EventArgs e) { LoadPhotos(); ApplyFieldFilter(a => a.Foto?.Fotodaten is { Length: > 0 }, c => Has(c.PhotoUrl), "mit Bild"); }
    private void PhotoMinusFilterToolStripMenuItem_Click(object? sender, EventArgs e) { LoadPhotos(); ApplyFieldFilter(a => a.Foto?.Fotodaten is not { Length: > 0 }, c => !Has(c.PhotoUrl), "ohne Bild"); }
    private void MailPlusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => Has(a.Mail1) || Has(a.Mail2), c => Has(c.Mail1) || Has(c.Mail2), "mit E-Mail-Adresse");
    private void MailMinusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !Has(a.Mail1) && !Has(a.Mail2), c => !Has(c.Mail1) && !Has(c.Mail2), "ohne E-Mail-Adresse");
    private void TelephonePlusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => Has(a.Telefon1) || Has(a.Telefon2), c => Has(c.Telefon1) || Has(c.Telefon2), "mit Telefonnummer");
    private void TelephoneMinusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !Has(a.Telefon1) && !Has(a.Telefon2), c => !Has(c.Telefon1) && !Has(c.Telefon2), "ohne Telefonnummer");
    private void MobilePlusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => Has(a.Mobil), c => Has(c.Mobil), "mit Mobiltelefonnummer");
    private void MobileMinusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !Has(a.Mobil), c => !Has(c.Mobil), "ohne Mobiltelefonnummer");
    private void FaxPlusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => Has(a.Fax), c => Has(c.Fax), "mit Faxnummer");
    private void FaxMinusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !Has(a.Fax), c => !Has(c.Fax), "ohne Faxnummer");
    private void InternetPlusToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => Has(a.Internet), c => Has(c.Internet), "mit Internetadresse");
    private void InternetMinusToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !Has(a.Internet), c => !Has(c.Internet), "ohne Internetadresse");
    private void CompanyPlusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => Has(a.Firma), c => Has(c.Firma), "mit Unternehmensangabe");
    private void CompanyMinusFilterToolStripMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !Has(a.Firma), c => !Has(c.Firma), "ohne Unternehmensangabe");
    private void DatePlusFilterMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => a.Geburtstag.HasValue, c => c.Geburtstag.HasValue, "mit Geburtsdatum");
    private void DateMinusFilterMenuItem_Click(object? sender, EventArgs e) => ApplyFieldFilter(a => !a.Geburtstag.HasValue, c => !c.Geburtstag.HasValue, "ohne Geburtsdatum");
    private void AddressCompletePlusToolStripMenuItem_Click(object? sender, EventArgs e)
        => ApplyFieldFilter(a => CompleteAddress(a.Strasse, a.Postfach, a.PLZ, a.Ort), c => CompleteAddress(c.Strasse, c.Postfach, c.PLZ, c.Ort), "mit kompletter Anschrift");
    private void AddressCompleteMinusToolStripMenuItem_Click(object? sender, EventArgs e)
        => ApplyFieldFilter(a => !CompleteAddress(a.Strasse, a.Postfach, a.PLZ, a.Ort), c => !CompleteAddress(c.Strasse, c.Postfach, c.PLZ, c.Ort), "mit unvollständiger Anschrift");
    private void TodayModifiedToolStripMenuItem_Click(object? sender, EventArgs e) => ModifiedSince(DateTime.Today, "heute bearbeitet");
    private void ModifiedLast7DaysToolStripMenuItem_Click(object? sender, EventArgs e) => ModifiedSince(DateTime.Today.AddDays(-7), "in den letzten 7 Tagen bearbeitet");
    private void ModifiedLast30DaysToolStripMenuItem_Click(object? sender, EventArgs e) => ModifiedSince(DateTime.Today.AddDays(-30), "in den letzten 30 Tagen bearbeitet");

    /// <summary>
    /// Times are compared in local time against midnight of the cutoff day; for seven days that
    /// covers today and the seven days before it. A null LastModified makes the lifted comparison
    /// false, so such entries never match.
    /// </summary>
    private void ModifiedSince(DateTime cutoff, string statusText)
        => ApplyFieldFilter(a => a.LastModified?.ToLocalTime() >= cutoff, c => c.LastModified?.ToLocalTime() >= cutoff, statusText);

    /// <summary>
    /// Photos are loaded on demand; the photo filters need them for every address. Loaded
    /// synchronously: EF Core's asynchronous queries fail under Mono (two ValueTask types meet).
    /// </summary>
    private void LoadPhotos()
    {
        if (tabControl.SelectedTab != addressTabPage || _context == null) return;
        // Only saved addresses (Id above zero) whose Foto is not loaded are queried. Include loads
        // the photos into the entities already tracked, so the Local list sees them.
        var ids = _context.Adressen.Local.Where(a => a.Id > 0 && a.Foto == null).Select(a => a.Id).ToList();
        if (ids.Count > 0) _context.Adressen.Where(a => ids.Contains(a.Id)).Include(a => a.Foto).Load();
    }

    #endregion

    #region Ansicht

    private void ColumnSelectToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        // From a header click the sender is the grid; from the menu it is a menu item, so the grid
        // of the tab shown is used.
        var dgv = sender as DataGridView ?? (tabControl.SelectedTab == contactTabPage ? contactDGV : addressDGV);
        if (dgv.Columns.Count == 0) return;
        using var dialog = new FrmColumnSelect(dgv);
        dialog.ShowDialog(this);
    }

    private void ColumnWidthsResetToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        // The kept widths are dropped, so the fit applies; closing keeps the fitted ones.
        _context?.Ansicht[tabControl.SelectedTab == contactTabPage ? "Contact" : "Address"]?.Dgv?.ColumnWidths = [];
        AutoFitColumnsForCurrentTab();
    }

    #endregion

    #region Detailbereich

    /// <summary>
    /// Highlights the focused control and remembers the last address field for later place lookups.
    /// Text is selected only when focus came by keyboard; the flag is then reset, so every entry is
    /// judged on its own.
    /// </summary>
    private void TextBox_Enter(object? sender, EventArgs e)
    {
        if (sender is not Control box) return;
        box.BackColor = _isDarkMode ? Color.FromArgb(80, 80, 0) : Color.LightYellow;
        if (box == cbPLZ || box == cbOrt || box == tbStrasse || box == cbLand) _lastFocusedGeoControl = box;
        // Posted so the selection is applied after the control's own focus handling.
        if (box is TextBoxBase tb && !_lastFocusWasMouse) BeginInvoke(() => tb.SelectAll());
        _lastFocusWasMouse = false;
    }

    private void TbNotizen_Enter(object? sender, EventArgs e)
    {
        tbNotizen.BackColor = _isDarkMode ? Color.FromArgb(80, 80, 0) : Color.LightYellow;
        // Posted so the caret lands at the end of the notes after focus handling, instead of
        // selecting the text.
        BeginInvoke(() => tbNotizen.Select(tbNotizen.TextLength, 0));
    }

    private void TextBox_Leave(object? sender, EventArgs e)
    {
        if (sender is not Control box) return;
        box.BackColor = _isDarkMode ? Color.FromArgb(45, 45, 45) : Color.White;
        // On the address tab only the mail boxes push their value to the bound entity when left;
        // on the contact tab any box does while a contact is current.
        if ((box == tbMail1 || box == tbMail2) && tabControl.SelectedTab == addressTabPage && box.Focused == false)
        {
            box.DataBindings["Text"]?.WriteValue();
            UpdateSaveButton();
        }
        else if (tabControl.SelectedTab == contactTabPage && contactBSource.Current is Contact)
        {
            box.DataBindings["Text"]?.WriteValue();
            UpdateSaveButton();
        }
        // Changing any name part or the prefix rebuilds the greetings.
        if (box == tbVorname || box == tbNachname || box == tbNickname || box == cbPraefix) ErzeugeGrussformeln();
        LinkLabel_Enabled();
        UpdateEditControlTooltips();
    }

    private void TextBox_KeyDown(object? sender, KeyEventArgs e)
    {
        // Plain Enter moves to the next tab stop, wrapping around, and is suppressed so the box
        // does not handle it as well.
        if (e.KeyCode == Keys.Enter && e.Modifiers == Keys.None && sender is Control box)
        {
            SelectNextControl(box, true, true, true, true);
            e.SuppressKeyPress = true;
        }
    }

    private void TbInternet_KeyDown(object? sender, KeyEventArgs e)
    {
        // Ctrl+Enter opens the web address; other keys behave as in the other text boxes.
        if (e.KeyCode == Keys.Enter && e.Control)
        {
            InternetLinkLabel_LinkClicked(sender, null);
            e.SuppressKeyPress = true;
            return;
        }
        TextBox_KeyDown(sender, e);
    }

    private void MaskedTextBox_Enter(object? sender, EventArgs e)
    {
        // Kept so Escape and a rejected entry can restore the text from the moment of entry.
        _previousMaskedText = maskedTextBox.Text;
        maskedTextBox.BackColor = _isDarkMode ? Color.FromArgb(80, 80, 0) : Color.LightYellow;
        if (!_maskedTbFocusClick)
        {
            BeginInvoke(() =>
            {
                // On keyboard entry the caret goes after the leading digits and dots; a text
                // starting with "12.0" followed by a non-digit gets position 4.
                int pos = maskedTextBox.Text.TakeWhile(c => char.IsDigit(c) || c == '.').Count();
                maskedTextBox.Select(Math.Min(pos, maskedTextBox.TextLength), 0);
            });
        }
        _maskedTbFocusClick = false;
    }

    private void MaskedTextBox_MouseDown(object? sender, MouseEventArgs e)
    {
        // MouseDown comes before Enter on an unfocused box, so the flag keeps Enter from moving
        // the caret away from the click.
        if (!maskedTextBox.Focused) _maskedTbFocusClick = true;
    }

    private void MaskedTextBox_KeyDown(object? sender, KeyEventArgs e)
    {
        switch (e.KeyCode)
        {
            case Keys.Enter:
                SelectNextControl(maskedTextBox, true, true, true, true);
                e.SuppressKeyPress = true;
                break;
            // Escape restores the text only once it has been recorded on entry.
            case Keys.Escape when _previousMaskedText != null:
                maskedTextBox.Text = _previousMaskedText;
                e.SuppressKeyPress = true;
                break;
            // F4 and Alt+Down both open the calendar.
            case Keys.F4:
            case Keys.Down when e.Alt:
                OpenCalendar();
                e.SuppressKeyPress = true;
                break;
        }
    }

    private void MaskedTextBox_Leave(object? sender, EventArgs e)
    {
        maskedTextBox.BackColor = _isDarkMode ? Color.FromArgb(45, 45, 45) : Color.White;
        // With the dots removed and trimmed, an empty result means the date was cleared.
        string digits = maskedTextBox.Text.Replace(".", "").Trim();
        object? current = tabControl.SelectedTab == addressTabPage ? addressBSource.Current : contactBSource.Current;
        // Only entries with a birthday field are written; for other entries the text is left as
        // typed.
        if (current is not IContactEntity) return;

        DateOnly? value;
        // A date is taken only from a full mask that parses exactly with the form's formats and
        // culture.
        if (digits.Length == 0) value = null;
        else if (maskedTextBox.MaskFull && DateOnly.TryParseExact(maskedTextBox.Text, formats, culture, System.Globalization.DateTimeStyles.None, out DateOnly d)) value = d;
        else
        {
            // Any other input restores the earlier text, with text changes ignored meanwhile, and
            // leaves the entry unchanged.
            ignoreTextChange = true;
            maskedTextBox.Text = _previousMaskedText ?? string.Empty;
            ignoreTextChange = false;
            return;
        }

        // The date is written to the entity directly, not through a binding, and the age label
        // follows it.
        if (current is Adresse a) a.Geburtstag = value;
        else if (current is Contact c) c.Geburtstag = value;
        if (value.HasValue) AgeLabel_MaskedTB_Set(value.Value);
        else AgeLabel_MaskedTB_Clear();
        maskedTextBox.ForeColor = _isDarkMode ? Color.White : Color.Black;
        UpdateSaveButton();
    }

    private void BtnResetDate_Click(object? sender, EventArgs e)
    {
        // The clear is wrapped in the ignore flag so the text-change handler does not react to it.
        ignoreTextChange = true;
        maskedTextBox.Clear();
        ignoreTextChange = false;
        if (tabControl.SelectedTab == addressTabPage && addressBSource.Current is Adresse a) a.Geburtstag = null;
        else if (tabControl.SelectedTab == contactTabPage && contactBSource.Current is Contact c) c.Geburtstag = null;
        AgeLabel_MaskedTB_Clear();
        UpdateSaveButton();
    }

    private void Mail1LinkLabel_LinkClicked(object? sender, LinkLabelLinkClickedEventArgs? e) => StartMail(tbMail1.Text);
    private void Mail2LinkLabel_LinkClicked(object? sender, LinkLabelLinkClickedEventArgs? e) => StartMail(tbMail2.Text);
    private void Tel1LinkLabel_LinkClicked(object? sender, LinkLabelLinkClickedEventArgs? e) => StartTel(tbTelefon1.Text);
    private void Tel2LinkLabel_LinkClicked(object? sender, LinkLabelLinkClickedEventArgs? e) => StartTel(tbTelefon2.Text);
    private void MobilLinkLabel_LinkClicked(object? sender, LinkLabelLinkClickedEventArgs? e) => StartTel(tbMobil.Text);

    private void InternetLinkLabel_LinkClicked(object? sender, LinkLabelLinkClickedEventArgs? e)
    {
        string url = tbInternet.Text.Trim();
        if (url.Length == 0) return;
        // A value without a scheme gets an https prefix before it is opened.
        if (!url.Contains("://")) url = "https://" + url;
        Utils.StartLink(Handle, url);
    }

    private void StartMail(string address)
    {
        if (string.IsNullOrWhiteSpace(address)) return;
        // The address is trimmed and percent-escaped before being joined to the mailto scheme.
        Utils.StartLink(Handle, "mailto:" + Uri.EscapeDataString(address.Trim()));
    }

    private void StartTel(string number)
    {
        if (string.IsNullOrWhiteSpace(number)) return;
        // The number goes through NormalizePhoneNumber before it forms the tel link.
        Utils.StartLink(Handle, "tel:" + Utils.NormalizePhoneNumber(number));
    }

    #endregion

    #region Suchfeld

    private void SearchTSTextBox_Enter(object? sender, EventArgs e)
    {
        searchTSTextBox.BackColor = _isDarkMode ? Color.FromArgb(80, 80, 0) : Color.LightYellow;
        // Posted so the selection survives the caret placement of the click that focused the box.
        BeginInvoke(() => searchTSTextBox.SelectAll());
    }

    private void SearchTSTextBox_Leave(object? sender, EventArgs e)
    {
        searchTSTextBox.BackColor = _isDarkMode ? Color.FromArgb(45, 45, 45) : Color.White;
    }

    #endregion

    #region Serienbrief

    /// <summary>
    /// Writes the addresses shown to a CSV file in the export's format and hands it to the mail
    /// merge of the chosen word processor.
    /// </summary>
    private async void SerienbriefToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        // Only the addresses shown on the address tab are used; contacts or an empty list stop
        // here with a message.
        if (tabControl.SelectedTab != addressTabPage || addressBSource.Count == 0)
        {
            Utils.MsgTaskDlg(Handle, "Serienbrief nicht möglich", "Es werden keine lokalen Adressen angezeigt.");
            return;
        }
        // A stored choice of word processor wins; otherwise the user is asked, and null means the
        // question was cancelled.
        bool? useWord = _settings.WordProcessorProgram ?? Utils.AskWordProcessingProgram(Handle);
        if (useWord == null) return;
        if (useWord == true ? !WordManager.IsWordInstalled : !WordManager.IsLibreOfficeInstalled)
        {
            Utils.MsgTaskDlg(Handle, useWord == true ? "Word fehlt" : "LibreOffice fehlt",
                (useWord == true ? "Microsoft Word" : "LibreOffice Writer") + " wurde nicht gefunden. Bitte installiere es.");
            return;
        }
        try
        {
            // The CSV file gets a fixed name in a temporary folder named after the application,
            // which is created when missing.
            string folder = Path.Combine(Path.GetTempPath(), appName + "_Serienbrief");
            Directory.CreateDirectory(folder);
            string csvPath = Path.Combine(folder, "Adressen.csv");
            // The addresses come in the binding source's order, so a running filter limits what is
            // exported.
            var addresses = addressBSource.OfType<Adresse>().ToList();
            await WriteAddressCsvAsync(csvPath, addresses, null);
            if (useWord == true) WordSerienbrief(csvPath, addresses.Count);
            else LibreSerienbrief(csvPath, addresses.Count);
        }
        catch (Exception ex)
        {
            // Errors are shown here because an async void handler has no caller to receive them.
            Utils.ErrTaskDlg(Handle, ex);
        }
    }

    #endregion
}
