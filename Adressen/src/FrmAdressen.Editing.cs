/*
 * Handles editing in the address and contact tabs of the form. Text and date handlers react only
 * to user typing in a focused control. They write bound values, refresh the save button, tooltips,
 * the age label and the mail autocomplete list, or create a record when nothing is selected. The
 * flags ignoreTextChange, isSelectionChanging and _isCreatingImplicitRecord stop programmatic text
 * and position changes from re-entering these handlers. New contacts get a clone in
 * _originalContactSnapshot, which the save handler later compares against before uploading. The
 * calendar dropdown is built on first use, and the copy menu moves an entry between the two grids.
 */
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Adressen.cls;

namespace Adressen;

public partial class FrmAdressen : Form
{
    /// <summary>
    /// Runs for every edit control on both tabs. It either starts an implicit record, or writes the
    /// binding and updates the save button, the tooltip, the age label and the mail suggestions, in
    /// that order.
    /// </summary>
    void TextBox_TextChanged(object? sender, EventArgs e)
    {
        // The focus test drops changes made by data binding when another record is shown.
        // ignoreTextChange drops text set by code, and the handler also returns while _isFiltering
        // is set.
        if (!(sender is Control senderControl
            && senderControl.Focused
            && !ignoreTextChange
            && !_isFiltering))
        {
            return;
        }

        bool isAddressTabSelected = tabControl.SelectedTab == addressTabPage;
        bool isContactTabSelected = tabControl.SelectedTab == contactTabPage;

        if (!(isAddressTabSelected || isContactTabSelected))
            return;

        // True when the visible tab's binding source has a data source but no entity of that tab's
        // type is current, for example an empty or fully filtered list. On the address tab it also
        // requires _context to be set.
        bool NoRowSelected()
            => (!isAddressTabSelected && contactBSource?.DataSource != null && contactBSource.Current is not cls.Contact)
                || (isAddressTabSelected && ((_context is not null
                && addressBSource?.DataSource != null && addressBSource.Current is not cls.Adresse)));

        //Beginne neuen Eintrag, wenn noch kein Record existiert UND keine bereits laufende Erstellung aktiv ist
        if (NoRowSelected() && !_isCreatingImplicitRecord)
        {
            //Hier wird auch der BindingSource Index verstellt.
            CreateRecordFromTyping(senderControl);
            // Returns at once, because CreateRecordFromTyping restores the typed text, writes the
            // binding and updates the save button itself.
            return;
        }

        // The two mail boxes are not written back on each keystroke here. Their text is used below
        // to drive the autocomplete list.
        bool isEmailControl = senderControl == tbMail1 || senderControl == tbMail2;

        if (isAddressTabSelected && !isEmailControl)
        {
            senderControl.DataBindings["Text"]?.WriteValue();
        }

        // On the contact tab, nothing further is done unless a Contact is current.
        if (isContactTabSelected && !(contactBSource != null && contactBSource.Current is cls.Contact))
        {
            return;
        }

        UpdateSaveButton();

        //Bei Anzeige von Placeholdertexten darf kein Hint-Text erscheinen
        toolTip.SetToolTip(senderControl, !_settings.ShowPlaceholderText && string.IsNullOrEmpty(senderControl.Text)
                                          ? senderControl.Tag?.ToString() : "");

        //Nachdem ein Grabstein gesetzt wird, muss sich das Mindestalter auf "verstorben" ändern.
        if ((senderControl == tbBetreff && DeathDateRegex().IsMatch(senderControl.Text))
            || ageLabel.Text.EndsWith("verstorben"))
        {
            // The date comes from the current entity's Geburtstag, not from the masked box. The
            // age label is only recomputed when a birthday is set. Because the condition also
            // matches a label already ending in "verstorben", every edit of such a record
            // recomputes it.
            DateOnly? date = null;

            if (isAddressTabSelected && addressBSource != null
                && addressBSource.Current is cls.Adresse currentAddr)
            {
                date = currentAddr.Geburtstag;
            }
            else if (isContactTabSelected && contactBSource != null
                     && contactBSource.Current is cls.Contact currentContact)
            {
                date = currentContact.Geburtstag;
            }

            if (date != null)
            {
                AgeLabel_MaskedTB_Set((DateOnly)date);
            }
        }

        if (isEmailControl)
        {
            //Mail-AutoVervollständigung Setup
            TextBox? tbMail = sender as TextBox;

            // Only a TextBox carries the AutoCompleteCustomSource used below.
            if (tbMail is null)
            {
                return;
            }

            string text = tbMail.Text;

            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            // Before the first '@' there is no prefix, so any old suggestion list is emptied.
            int atIndex = text.IndexOf('@');

            if (atIndex < 0)
            {
                if (tbMail.AutoCompleteCustomSource.Count > 0)
                {
                    // BeginInvoke postpones changing the suggestion list until the current
                    // TextChanged has finished. The mode is switched to None around the change,
                    // and the caret is restored afterwards.
                    BeginInvoke(() =>
                    {
                        if (tbMail.IsDisposed)
                        {
                            return;
                        }

                        int pos = tbMail.SelectionStart;
                        tbMail.AutoCompleteMode = AutoCompleteMode.None;
                        tbMail.AutoCompleteCustomSource.Clear();
                        tbMail.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
                        tbMail.SelectionStart = pos;
                        tbMail.SelectionLength = 0;
                    });
                }

                return;
            }

            // The prefix keeps the '@'. For example, "max@" turns each domain d into the
            // suggestion "max@" + d.
            string prefix = text[..(atIndex + 1)];

            // The list is not rebuilt while the first suggestion still starts with the prefix.
            // Typing "max@g" after "max@" keeps the list, while editing the part before '@'
            // rebuilds it.
            if (tbMail.AutoCompleteCustomSource.Count > 0
                && tbMail.AutoCompleteCustomSource[0].StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            // _eMailDomains is filled by BuildEmailDomains, with the most frequent domains first.
            var suggestions = _eMailDomains.Select(d => prefix + d).ToArray();

            //base.BeginInvoke(), um die Darstellung zum korrekten Cursor zurückzugeben
            BeginInvoke(() =>
            {
                if (tbMail.IsDisposed)
                {
                    return;
                }

                int pos = tbMail.SelectionStart;
                tbMail.AutoCompleteMode = AutoCompleteMode.None;
                tbMail.AutoCompleteCustomSource.Clear();
                tbMail.AutoCompleteCustomSource.AddRange(suggestions);
                tbMail.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
                tbMail.SelectionStart = pos;
                tbMail.SelectionLength = 0;
            });
        }
    }
    /// <summary>
    /// Rebuilds _eMailDomains from Mail1 and Mail2 of every entry in the visible tab's binding
    /// source, then appends the standard domains. It empties both boxes' suggestion lists so that
    /// the next '@' typed builds a fresh list from the new domains.
    /// </summary>
    void BuildEmailDomains()
    {
        //Ermittle welche Datensatz-Auflistung derzeit eingesehen wird - nach LINQ Extraktion aller Adressen und Mail-Domänen
        var mailAddresses = (tabControl.SelectedTab == contactTabPage)
            ? contactBSource.OfType<cls.Contact>().SelectMany(c => new[] { c.Mail1, c.Mail2 })
            : addressBSource.OfType<cls.Adresse>().SelectMany(a => new[] { a.Mail1, a.Mail2 });
        //Weiter LINQ Filter
        var frequentDomains = mailAddresses
            .Where(m => !string.IsNullOrWhiteSpace(m) && m.Contains('@'))
            .Select(m =>
            {
                int at = m.IndexOf('@');

                //Theoretisch darf das TrueFLag nie aufgeworfen werden
                return at < 0 ? null : m[(at + 1)..].ToLowerInvariant().Trim();
            })
            .Where(d => d != null && d.Contains('.') && d.Length > 3)
            .GroupBy(d => d, StringComparer.OrdinalIgnoreCase)
            .OrderByDescending(g => g.Count())
            .Select(g => g.Key);

        // Distinct keeps the first occurrence. A standard domain that also appears in the data
        // therefore keeps its frequency rank instead of its place in the standard list.
        _eMailDomains = frequentDomains
            .Concat(_eMailDomainsStandard)
            .Distinct(StringComparer.OrdinalIgnoreCase)
            .ToArray();

        // Only boxes that already hold suggestions are reset. The list is rebuilt when the user
        // next types there.
        foreach (TextBox tb in new TextBox[] { tbMail1, tbMail2 })
        {
            if (tb != null && tb.AutoCompleteCustomSource.Count > 0)
            {
                tb.AutoCompleteMode = AutoCompleteMode.None;
                tb.AutoCompleteCustomSource.Clear();
                tb.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            }
        }
    }

    /// <summary>
    /// Checks the typed birthday. Text is colored red for a future or unparseable date, the age
    /// label is filled for a valid one, and on the address tab a complete valid date is written to
    /// the binding.
    /// </summary>
    void MaskedTextBox_TextChanged(object? sender, EventArgs e)
    {
        //Ein Edit Ereignis läuft normal immer zweimal ab. Einmal durch die Aktivität und einmal durch die Databinding nach LostFocus. In ersterem ist der Control im Fokus.
        if (!(maskedTextBox.Focused && !ignoreTextChange))
        {
            return;
        }

        // The color is reset first, so a red mark from an earlier state disappears while the date
        // is still being typed.
        maskedTextBox.ForeColor = (_isDarkMode) ? Color.White : Color.Black;

        if (maskedTextBox.MaskFull)
        {
            // Parsing uses the form's formats and culture fields. The write-back further down uses
            // the fixed pattern "dd.MM.yyyy".
            if (DateOnly.TryParseExact(maskedTextBox.Text, formats,
                culture, DateTimeStyles.None, out DateOnly typed))
            {
                DateOnly today = DateOnly.FromDateTime(DateTime.Today);

                if (typed > today)
                {
                    maskedTextBox.ForeColor = Color.Red;
                }
                else
                {
                    maskedTextBox.ForeColor = (_isDarkMode) ? Color.White : Color.Black;

                    //Berechnung Alter
                    int age = today.Year - typed.Year;

                    // Subtracts a year when this year's birthday is still ahead. Born 15 August
                    // and today 10 March gives a year difference of n. today.AddYears(-n) is 10
                    // March of the birth year, which lies before 15 August, so the age becomes n −
                    // 1.
                    if (typed > today.AddYears(-age))
                    {
                        age--;
                    }

                    ageLabel.Text = $"Alter: {age} Jahre";
                    // A valid past date enables both the reset button and the reminder checkbox.
                    btnResetDate.Enabled = ckbReminding.Enabled = true;
                }
            }
            else
            {
                // A full mask that does not parse, such as day 31 in a short month, is shown in
                // red and the age is cleared.
                maskedTextBox.ForeColor = Color.Red;
                AgeLabel_MaskedTB_Clear();
            }
        }
        else
        {
            // While the mask is incomplete, the age is cleared only once nothing but dots,
            // underscores and spaces remain, meaning all digits have been deleted.
            if (string.IsNullOrWhiteSpace(maskedTextBox.Text.Replace(".", "").Replace("_", "").Trim()))
            {
                AgeLabel_MaskedTB_Clear();
            }
        }

        // Only the address tab writes the masked box to its binding here.
        if (maskedTextBox.MaskFull && tabControl.SelectedTab == addressTabPage)
        {
            //Erfüllt die Textbox eine vollständige gültige Maske
            if (DateOnly.TryParseExact(maskedTextBox.Text, "dd.MM.yyyy", out _))
            {
                maskedTextBox.DataBindings["Text"]?.WriteValue();
            }
        }

        UpdateSaveButton();
    }
    #region CALENDAR

    /// <summary>
    /// Öffnet den Kalender an der Unterseite des Kalender-Buttons.
    /// </summary>
    void OpenCalendar()
    {
        EnsureCalendar();

        if (Utils.TryParseInput(maskedTextBox.Text, out DateTime result))
        {
            monthCalendar!.SetDate(result);
        }
        else
        {
            monthCalendar!.SetDate(DateTime.Today);
        }

        // A negative x aligns the calendar's right edge with the button's right edge, and y places
        // it directly below the button.
        Point dropPoint = new(btnCalendar.Width - monthCalendar!.Width, btnCalendar.Height);

        calendarDropdown!.Show(btnCalendar, (dropPoint));
    }

    /// <summary>
    /// Kalender-Komponenten nur anlegen wenn benötigt um Ressourcen zu sparen.
    /// </summary>
    void EnsureCalendar()
    {
        if (monthCalendar is null)
        {
            monthCalendar = new MonthCalendar { MaxSelectionCount = 1, ShowTodayCircle = true };
            monthCalendar.DateSelected += MonthCalendar_DateSelected;
        }

        if (calendarDropdown is null)
        {
            // The host takes the calendar's exact size with no padding, so the dropdown fits
            // tightly around it.
            ToolStripControlHost calendarHost = new(monthCalendar)
            {
                Margin = Padding.Empty,
                Padding = Padding.Empty,
                AutoSize = false,
                Size = monthCalendar.Size
            };

            calendarDropdown = new ToolStripDropDown
            {
                AutoClose = true,                   //reagiert Klicks außerhalb / Escape
                DropShadowEnabled = true,
                Padding = Padding.Empty
            };

            _ = calendarDropdown.Items.Add(calendarHost);

            // Focus returns to the masked box however the dropdown closes: by a date pick, by a
            // click outside or by Escape.
            calendarDropdown.Closed += (_, _) =>
            {
                if (!maskedTextBox.Focused)
                {
                    _ = maskedTextBox.Focus();
                }
            };
        }
    }

    void MonthCalendar_DateSelected(object? sender, DateRangeEventArgs e)
    {
        //Wert in das Textfeld anwenden (im Format dd.MM.yyyy)
        DateTime selected = e.Start;
        // Setting Text goes through MaskedTextBox_TextChanged, which acts only while the masked
        // box has focus.
        maskedTextBox.Text = selected.ToString("dd.MM.yyyy", CultureInfo.GetCultureInfo("de-DE"));

        calendarDropdown?.Close();

        // Enables the same buttons as a valid typed date does.
        btnResetDate.Enabled = ckbReminding.Enabled = true;
    }

    void BtnCalendar_Click(object? sender, EventArgs e) => OpenCalendar();
    #endregion CALENDAR

    #region EDITIERMODUS, ILLEGALE DATUMSEINGABE, UNLESBARE BILDER STARTEN
    /// <summary>
    /// Applies the same tooltip rule as TextBox_TextChanged to every control in
    /// editControlsDictionary.
    /// </summary>
    void UpdateEditControlTooltips()
    {
        foreach (var (c, _) in editControlsDictionary)
        {
            //Bei Anzeige von Placeholdertexten darf kein Hint-Text erscheinen
            toolTip.SetToolTip(c, !_settings.ShowPlaceholderText && string.IsNullOrEmpty(c.Text)
                                  ? c.Tag?.ToString() : "");
        }
    }

    /// <summary>
    /// Adds a gray "Label" placeholder only when the group panel is empty. An existing placeholder
    /// or group label is left unchanged.
    /// </summary>
    void UpdatePlaceholderVis()
    {
        if (flowLayoutPanel.Controls.Count == 0)
        {
            Label lblPlaceholder = new()
            {
                Text = "Label",
                AutoSize = true,
                ForeColor = Color.Gray,
                BackColor = Color.Transparent,
                Name = "lblPlaceholder",
                Location = new Point(0, 0)
            };

            flowLayoutPanel.Controls.Add(lblPlaceholder);

        }
    }

    /// <summary>
    /// Writes the reminder flag to the binding and refreshes the save button, but only for clicks
    /// by the user.
    /// </summary>
    void CkbReminding_CheckedChanged(object? sender, EventArgs e)
    {
        //Nur bei Benutzeraktion auslösen.
        if (!ckbReminding.Focused)
        {
            return;
        }

        ckbReminding.DataBindings["Checked"]?.WriteValue();

        UpdateSaveButton();
    }

    void PanelBirthdayClearRemind_Resize(object? sender, EventArgs e) => AdaptReminderLayout();

    void CkbReminding_EnabledChanged(object? sender, EventArgs e) => AdaptReminderLayout();

    /// <summary>
    /// Globale Methode für die beiden Events, ob Checkbox aktiv ist.
    /// </summary>
    void AdaptReminderLayout()
    {
        // A disabled box is unchecked and loses its caption. The resulting CheckedChanged is not
        // written back, because a disabled box cannot have focus.
        if (!ckbReminding.Enabled)
        {
            ckbReminding.Checked = false;
            ckbReminding.Text = string.Empty;
        }
        else
        {
            // Panels 200 pixels wide or less get the shorter caption.
            ckbReminding.Text = (panelBirthdayClearRemind.Width > 200) ? "Erinnerung" : "remind";
        }
    }
    #endregion EDITIERMODUS, ILLEGALE DATUMSEINGABE, UNLESBARE BILDER STARTEN

    #region NAVIGATIONS- UND DATENMANIPULATIONSBUTTONS
    /// <summary>
    /// Speichern
    /// </summary>
    async void SaveTSButton_Click(object? sender, EventArgs e)
    {
        if (tabControl.SelectedTab == addressTabPage)
        {
            if (addressBSource?.Current is cls.Adresse)
            {
                DialogResult dr = await SaveSQLDatabaseAsync(false, true, false);

                // The save button is disabled only for a Yes or None result. Other results leave
                // it enabled.
                if (dr == DialogResult.Yes || dr == DialogResult.None)
                {
                    saveTSButton.Enabled = false;
                }

                searchTSTextBox.Focus();

                return;
            }
        }

        // Also reached on the address tab when no Adresse is current. A contact is saved only if
        // it is the one that was last activated, whose snapshot is held.
        if (tabControl.SelectedTab != contactTabPage || contactBSource.Current != _lastActiveContact)
        {
            Console.Beep();
            return;
        }

        var contactToSave = _lastActiveContact;

        if (contactToSave == null || _originalContactSnapshot == null)
            return;

        // EndEdit commits pending binding values before the comparison with the snapshot. Mono's
        // EndEdit does not pull them from the controls, so the box still being typed in (Ctrl+S)
        // is written first.
        foreach (Binding binding in contactBSource.CurrencyManager.Bindings)
            if (binding.DataSourceUpdateMode != DataSourceUpdateMode.Never) binding.WriteValue();
        contactBSource.EndEdit();

        var changedFields = contactToSave.GetChangedFields(_originalContactSnapshot);

        //Nur Zurückschreiben, wenn etwas geändert wurde ODER Änderung des Photos (einschl. Clearing) gewünscht.
        if (changedFields.Count == 0 && _pendingPhotoImage == null
            && !_pendingPhotoDelete && !string.IsNullOrEmpty(contactToSave.ResourceName))
        {
            saveTSButton.Enabled = false;
            return;
        }

        // The save button is disabled and the grid refreshed only when the progress dialog reports
        // success. After a failure the button stays enabled.
        if (await Utils.RunWithProgressDialogAsync(
            this,
            "Google Kontakte",
            "Daten werden an Google übertragen.",
            async token => await ExecuteGoogleSaveAsync(contactToSave, changedFields, token)))
        {
            saveTSButton.Enabled = false;
            contactBSource.ResetBindings(false);
        }
    }

    /// <summary>
    /// Neuen Adressatz oder Kontakt in den Bindingsourcelisten hinzufügen.
    /// </summary>
    async void NewTSButton_Click(object? sender, EventArgs e)
    {
        if (!string.IsNullOrEmpty(searchTSTextBox.Text) || filterRemoveToolStripMenuItem.Visible)
        {
            await Clear_Search_Remove_Filter();
        }

        if (tabControl.SelectedTab == contactTabPage)
        {
            // Pending changes to the current contact are checked first. If that check returns
            // false, no contact is added.
            if (!await ContactChanges_Check(false))
            {
                return;
            }

            // Set while the position changes and reset in finally, so that selection handling that
            // reads it can skip this change.
            isSelectionChanging = true;

            try
            {
                cls.Contact newC = new();

                contactBSource.Add(newC);

                contactBSource.ResetBindings(false);

                int index = contactBSource.IndexOf(newC);

                if (index >= 0)
                {
                    contactBSource.Position = index;

                    if (contactDGV.RowCount > index)
                    {
                        contactDGV.FirstDisplayedScrollingRowIndex = index;

                        contactDGV.Rows[index].Selected = true;
                    }
                }

                _lastProcessedEntry = null;

                _lastActiveContact = newC;

                // The snapshot is a clone of the empty contact. A later save therefore reports
                // every filled field as changed.
                _originalContactSnapshot = (cls.Contact)newC.Clone();

                // Clearing the masked box would otherwise run MaskedTextBox_TextChanged and its
                // age logic.
                ignoreTextChange = true;

                try
                {
                    maskedTextBox.Clear();

                    AgeLabel_MaskedTB_Clear();
                }
                finally
                {
                    ignoreTextChange = false;
                }

                ShowPhotoInPictureBox(newC);

                newC.GroupNames.Clear();

                flowLayoutPanel.Controls.Clear();

                UpdateSaveButton();
            }
            finally
            {
                isSelectionChanging = false;
            }

            if (cbAnrede.CanFocus)
            {
                _ = cbAnrede.Focus();
            }

            return;
        }
        else if (tabControl.SelectedTab == addressTabPage && addressBSource != null)
        {
            isSelectionChanging = true;

            try
            {
                _lastProcessedEntry = null;

                object newItem = addressBSource.AddNew();

                addressBSource.EndEdit();
                // Mono's BindingSource.EndEdit does not commit the new row to the list (and so to EF).
                (addressBSource.List as System.ComponentModel.ICancelAddNew)?.EndNew(addressBSource.IndexOf(newItem));

                // The index is looked up only after EndEdit and EndNew have committed the row.
                int index = addressBSource.IndexOf(newItem);

                if (index >= 0)
                {
                    addressBSource.Position = index;

                    if (addressDGV.RowCount > index)
                    {
                        addressDGV.FirstDisplayedScrollingRowIndex = index;

                        addressDGV.Rows[index].Selected = true;
                    }
                }

                UpdateSaveButton();
            }
            finally
            {
                isSelectionChanging = false;
            }

            if (cbAnrede.CanFocus)
            {
                _ = cbAnrede.Focus();
            }

            return;

        }
    }
    #endregion NAVIGATIONS- UND DATENMANIPULATIONSBUTTONS

    /// <summary>
    /// Wird ausgelöst, wenn der Benutzer beim Ansehen von Entweder der addressDGV oder der contactDGV bei einem angezeigten, noch nicht gespeicherten Datensatz Tippt.
    /// </summary>
    async void CreateRecordFromTyping(Control senderControl)
    {
        //Zusätzlicher Schutz vor einem fehlerhaften Datensatz.
        if (_isCreatingImplicitRecord)
            return;

        bool isAddressTab = tabControl.SelectedTab == addressTabPage;

        _isCreatingImplicitRecord = true;

        try
        {
            string typedText = senderControl.Text;
            // Controls without a selection use the end of the text. For example, typing "M" into
            // an empty box gives text "M" and caret 1.
            int caret = senderControl is TextBoxBase tb ? tb.SelectionStart
                       : senderControl is ComboBox cb ? cb.SelectionStart
                       : typedText.Length;

            //Vor dem Hinzufügen (bei vorhandenem Suchtext / Filter) zuerst aufräumen
            if (!string.IsNullOrEmpty(searchTSTextBox.Text) || filterRemoveToolStripMenuItem.Visible)
            {
                // This await lets other events run, which is why the flag is set before it.
                await Clear_Search_Remove_Filter();
            }

            isSelectionChanging = true;

            try
            {
                _lastProcessedEntry = null;

                if (isAddressTab)
                {
                    object newItem = addressBSource.AddNew();

                    addressBSource.EndEdit();
                    (addressBSource.List as System.ComponentModel.ICancelAddNew)?.EndNew(addressBSource.IndexOf(newItem));

                    SelectNewRow(addressBSource, addressDGV, newItem);
                }
                else
                {
                    cls.Contact newContact = new();

                    contactBSource.Add(newContact);

                    contactBSource.ResetBindings(false);

                    SelectNewRow(contactBSource, contactDGV, newContact);

                    _lastActiveContact = newContact;

                    _originalContactSnapshot = (cls.Contact)newContact.Clone();

                    ignoreTextChange = true;

                    try
                    {
                        maskedTextBox.Clear();
                        AgeLabel_MaskedTB_Clear();
                    }
                    finally
                    {
                        ignoreTextChange = false;
                    }

                    ShowPhotoInPictureBox(newContact);

                    newContact.GroupNames.Clear();
                    flowLayoutPanel.Controls.Clear();
                }
            }
            finally
            {
                isSelectionChanging = false;
            }

            //Tippe weiter in den gerade getippten Control hinein, ohne AddNew() auszulösen
            ignoreTextChange = true;

            try
            {
                // Setting the text back would otherwise reach TextBox_TextChanged and start
                // another record.
                senderControl.Text = typedText;
            }
            finally
            {
                ignoreTextChange = false;
            }

            //Binding nun haben wir wieder einen gültigen Record
            senderControl.DataBindings["Text"]?.WriteValue();

            if (senderControl.CanFocus)
            {
                _ = senderControl.Focus();
            }

            //Caret an Einfügeposition zurück
            if (senderControl is TextBoxBase textBox)
            { textBox.SelectionStart = Math.Min(caret, textBox.TextLength); textBox.SelectionLength = 0; }

            else if (senderControl is ComboBox comboBox)
            { comboBox.SelectionStart = Math.Min(caret, comboBox.Text.Length); comboBox.SelectionLength = 0; }

            UpdateSaveButton();
        }
        catch (Exception ex)
        {
            // Any exception is shown in a task dialog. The flag is then reset in finally so that
            // typing can create a record again.
            Utils.ErrTaskDlg(Handle, ex);
        }
        finally
        {
            _isCreatingImplicitRecord = false;
        }
    }

    /// <summary>
    /// Moves the binding position to newItem and scrolls the grid to it. Nothing happens if the
    /// item is null or not in the list, and the row is selected only when the grid already has that
    /// row.
    /// </summary>
    static void SelectNewRow(BindingSource bs, DataGridView dgv, object? newItem)
    {
        if (newItem is null)
            return;

        int index = bs.IndexOf(newItem);

        if (index < 0)
            return;

        bs.Position = index;

        if (dgv.RowCount > index)
        {
            dgv.FirstDisplayedScrollingRowIndex = index;
            dgv.Rows[index].Selected = true;
        }
    }

    /// <summary>
    /// Event für zusätzliche ContextMenuStrip Funktion. Kontakt aus Google Contacts zur lokalen Adressverwaltung oder umgekehrt.
    /// </summary>
    async void CopyToOtherDGVMenuItem_Click(object? sender, EventArgs e)
    {
        if (tabControl.SelectedTab == contactTabPage)
        {
            if (contactBSource.Current is not cls.Contact selectedGoogleContact)
            {
                Console.Beep();

                return;
            }

            // Unsaved contact edits are checked before the tab is switched away.
            if (!await ContactChanges_Check(false))
            {
                return;
            }

            tabControl.SelectedTab = addressTabPage;

            if (!string.IsNullOrEmpty(searchTSTextBox.Text) || filterRemoveToolStripMenuItem.Visible)
            {
                await Clear_Search_Remove_Filter();
            }

            if (await CopyContactToAddressAsync(selectedGoogleContact))
            {
                if (addressDGV.RowCount > 0)
                {
                    // The row to show is taken from the address binding source's Position after
                    // the copy.
                    int index = addressBSource.Position;

                    if (index >= 0 && index < addressDGV.RowCount)
                    {
                        addressDGV.FirstDisplayedScrollingRowIndex = index;

                        addressDGV.Rows[index].Selected = true;

                        DataGridViewColumn? firstVisibleColumn = addressDGV.Columns.GetFirstColumn(DataGridViewElementStates.Visible);

                        if (firstVisibleColumn != null)
                        {
                            addressDGV.CurrentCell = addressDGV.Rows[index].Cells[firstVisibleColumn.Index];
                        }
                    }
                }

                _ = cbAnrede.Focus();

                // The copied entry is new on the local side, so saving is enabled.
                saveTSButton.Enabled = true;
            }
            else
            {
                tabControl.SelectedTab = contactTabPage;
            }
        }
        else if (tabControl.SelectedTab == addressTabPage)
        {
            if (addressBSource.Current is not cls.Adresse selectedLocalAddress)
            {
                Console.Beep();

                return;
            }

            tabControl.SelectedTab = contactTabPage;

            if (!string.IsNullOrEmpty(searchTSTextBox.Text) || filterRemoveToolStripMenuItem.Visible)
            {
                await Clear_Search_Remove_Filter();
            }

            if (await CopyLocalToGoogleAsync(selectedLocalAddress))
            {
                if (contactDGV.RowCount > 0)
                {
                    int index = contactBSource.Position;

                    if (index >= 0 && index < contactDGV.RowCount)
                    {
                        contactDGV.FirstDisplayedScrollingRowIndex = index;

                        contactDGV.Rows[index].Selected = true;

                        DataGridViewColumn? firstVisibleColumn = contactDGV.Columns.GetFirstColumn(DataGridViewElementStates.Visible);

                        if (firstVisibleColumn != null)
                        {
                            contactDGV.CurrentCell = contactDGV.Rows[index].Cells[firstVisibleColumn.Index];
                        }
                    }
                }

                _ = cbAnrede.Focus();

                // Here the save button is disabled and the result is shown in the status bar.
                saveTSButton.Enabled = false;

                toolStripStatusLabel.Text = "Kontakt erfolgreich zu Google kopiert.";
            }
            else
            {
                tabControl.SelectedTab = addressTabPage;
            }
        }
        else
        {
            // Beeps when neither tab is selected.
            Console.Beep();
        }
    }
}
