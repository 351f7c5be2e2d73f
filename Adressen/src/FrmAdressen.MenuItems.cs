#pragma warning disable SYSLIB1054
using Adressen.cls;
using Adressen.frm;
using Adressen.Properties;
using System.Collections;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Text.Json;
using static Adressen.cls.Utils;


namespace Adressen
{
    partial class FrmAdressen
    {
        private void HideToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // ---  Adressen-DGVs (Sicherheitscheck: Ist _context nicht null?) ---
            if (tabControl.SelectedTab == addressTabPage && _context != null)
            {
                // Nothing is hidden when no address row is current.
                if (addressBSource.Current is not Adresse currentItem) return;

                HideCurrentItem(_context.Adressen.Local,
                                addressBSource,
                                addressDGV,
                                currentItem,
                                "Adressen");
            }
            else if (tabControl.SelectedTab == contactTabPage && _allGoogleContacts != null)
            {
                if (contactBSource.Current is not Contact currentItem) return;

                HideCurrentItem(_allGoogleContacts,
                                contactBSource,
                                contactDGV,
                                currentItem,
                                "Google Kontakte");
            }
        }

        /// <summary>
        /// Hides one entry by rebuilding the visible list without it; the source list itself is not
        /// changed, so removing the filter brings the entry back.
        /// </summary>
        private void HideCurrentItem<T>(
            IEnumerable<T> sourceList,
            BindingSource bs,
            DataGridView dgv,
            T currentItem,
            string entityName) where T : class
        {
            // 1. Position und Highlight-Items sichern
            int currentIndex = bs.Position;

            // 2. Alle anderen als Ziel-Liste markieren
            var newVisibleItems = bs.List.Cast<T>()
                                         .Where(item => item != currentItem)
                                         .ToHashSet();

            // 3. Filter via Predicate anwenden
            ExecuteFilter(sourceList,
                          bs,
                          dgv,
                          newVisibleItems.Contains,
                          "ausgeblendet",
                          entityName,
                          currentIndex);
        }

        private void FilterToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
        {
            // Menu entries are enabled only for the visible tab and only when its grid has rows.
            bool hasAddress = tabControl.SelectedTab == addressTabPage && addressDGV.Rows.Count > 0;
            bool hasContact = tabControl.SelectedTab == contactTabPage && contactDGV.Rows.Count > 0;
            bool hasAnyData = hasAddress || hasContact;

            foreach (ToolStripItem item in filterToolStripMenuItem.DropDownItems)
            {
                // This entry applies only to addresses, so it stays disabled on the contact tab
                // even when contacts are loaded.
                if(item == adressenMitBriefToolStripMenuItem)
                {
                    item.Enabled = hasAddress;
                }    
                else if (item is ToolStripMenuItem)
                {
                    item.Enabled = hasAnyData;
                }
            }
        }

        /// <summary>
        /// Eine Methode, um einen Filter alternativ zum Datenbank-Filter anzuwenden, der nur sehr selektiv aktualisiert (gering flicker).
        /// </summary>
        /// <typeparam name="T">Bindungstyp bzw. Datentyp.</typeparam>
        /// <param name="sourceList">Zu verwendende Source-Liste.</param>
        /// <param name="bs">Die aktuelle BindingSource.</param>
        /// <param name="dgv">Die zu benutzende DataGridView.</param>
        /// <param name="predicate">Prädikat.</param>
        /// <param name="statusText">Statustext.</param>
        /// <param name="entityName">Datentabellenname.</param>
        /// <param name="selectIndex">Wenn ungleich 0, dann der auszuwählende Index nach Filter/Status. Wird zum Beispiel beim Verstecken eines Kontakts verwendet.</param>
        private void ExecuteFilter<T>(
            IEnumerable<T>? sourceList,
            BindingSource bs,
            DataGridView dgv,
            Func<T, bool> predicate,
            string statusText,
            string entityName,
            int selectIndex = 0)
        {
            // Null source or binding source leaves grid, status text and the filtering flag
            // untouched, so nothing is reset for a call without data.
            if (sourceList == null || bs == null) return;
            // The search box is cleared without raising its change handling and the pending search
            // timer is stopped, so a delayed search cannot overwrite the filter result that
            // follows.
            SetSearchTextIgnoreChange(string.Empty);
            searchTimer.Stop();
            // While this flag is set, the current-changed handler and the detail loader return
            // early; it is reset in the finally block so a thrown exception cannot leave the
            // detail view frozen.
            _isFiltering = true;

            // Binding-Suspension für flackerfreies Update
            var cm = this.BindingContext?[bs] as CurrencyManager;
            // The scroll position is captured before the data source is replaced, because
            // replacing it resets the grid to the top.
            int firstRow = dgv.FirstDisplayedScrollingRowIndex;

            try
            {
                dgv.SuspendLayout();
                if (cm != null) cm.SuspendBinding();
                // Clearing the current cell first stops the grid from keeping a cell of a row that
                // no longer exists in the new list.
                dgv.CurrentCell = null;

                // Datenbank-freies Filtering
                var filtered = sourceList.Where(predicate).ToList();
                // The filtered result is a new detached list; edits to membership of the source
                // list do not show up here until the filter is run again or removed.
                // Mono keeps the old position when the list is replaced, and a position past the end
                // of the shorter list makes Current throw; the first row is selected below anyway.
                if (bs.Count > 0) bs.Position = 0;
                bs.DataSource = new BindingList<T>(filtered);

                // Status-Update
                int totalCount = sourceList.TryGetNonEnumeratedCount(out int count) ? count : sourceList.Count();
                int visCount = filtered.Count;

                // Example: 10 entries with 1 hidden gives "9/10 Adressen (ausgeblendet)"; with
                // nothing removed only "10 Adressen (...)" is shown.
                toolStripStatusLabel.Text = visCount == totalCount
                    ? $"{totalCount} {entityName}"
                    : $"{visCount}/{totalCount} {entityName}";

                toolStripStatusLabel.Text += $" ({statusText})";

                // Erste Zeile selektieren (Sicherheits-Check)
                if (visCount > 0 && dgv.Rows.Count > 0)
                    dgv.CurrentCell = dgv.Rows[0].Cells[0];
            }
            catch (ArgumentOutOfRangeException) { 
                // Keine Aktion.
            }
            catch (Exception) { 
                // Keine Aktion.
            }
            finally
            {
                // Binding and layout are resumed in the finally block so an exception inside the
                // filter still leaves the grid drawing and bound.
                if (cm != null) cm.ResumeBinding();
                // Mono's ResumeBinding pushes nothing, so the edit boxes would keep the record shown
                // before the filter; a reset binds them to the new current one.
                bs.ResetBindings(false);
                dgv.ResumeLayout();
                // The selection is restored only when a positive index was passed; index 0 keeps
                // the first-row selection made above.
                if (selectIndex > 0 && bs.Count > 0 && dgv.Rows.Count > 0)
                {
                    // Den letzten bekannten Anzeigebereich sauber wiederherstellen.
                    if (firstRow > 0)
                    {
                        // Clamped to the last row because the list just shrank; with firstRow 12
                        // and 10 remaining rows it scrolls to row 9.
                        dgv.FirstDisplayedScrollingRowIndex = Math.Min(firstRow, dgv.Rows.Count - 1);
                    }
                    // The old index now points at the item that followed the hidden one; with 5
                    // rows left and index 5 it is clamped to 4, the new last row.
                    SyncGridToPosition(dgv, bs, Math.Min(selectIndex, (bs.Count - 1)), !searchTSTextBox.Focused);
                }
                // The flag is reset before the details are loaded, since the loaders return
                // immediately while it is set.
                _isFiltering = false;
                if (typeof(T) == typeof(Adresse))
                {
                    LoadCurrentAddressDetails();
                }
                else if (typeof(T) == typeof(Contact))
                {
                    LoadCurrentContactDetails();
                }
                UpdateFilterUIState();
            }
        }

        private async void FilterRemoveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Unsaved contact edits are offered for saving first; a cancel in that check aborts
            // the whole reset.
            if (tabControl.SelectedTab == contactTabPage && HasRealContactChanges(_lastActiveContact, _originalContactSnapshot))
            {
                if (!await ContactChanges_Check(isClosing: false)) return;
            }
            // Zuerst die Bearbeitung im Grid beenden, um Datenverlust zu vermeiden
            if (contactDGV.IsCurrentCellInEditMode)
            {
                // An open cell edit is committed before the data source is swapped, otherwise the
                // typed value would be lost with the old list.
                contactDGV.EndEdit();
            }

            // Den Fokus aus dem gesamten Spiel nehmen, damit kein Rest-Rendering stattfindet
            contactDGV.CurrentCell = null;

            SetSearchTextIgnoreChange(string.Empty);
            searchTimer.Stop();
            _isFiltering = true;

            try
            {
                if (tabControl.SelectedTab == addressTabPage)
                {
                    // The return inside the try still runs the finally block, so the filtering
                    // flag is cleared.
                    if (_context == null) return;

                    ExecuteAndPreserveSelection<Adresse>(addressBSource, addressDGV, () =>
                    {
                        // Zurück zur direkten Verknüpfung mit dem Local-Cache
                        // ToBindingList() erzeugt eine dynamische Bindung, die neue Daten erkennt
                        addressBSource.DataSource = _context.Adressen.Local.ToBindingList();
                    });
                    UpdateAddressStatusBar();
                }
                else if (tabControl.SelectedTab == contactTabPage)
                {
                    if (_allGoogleContacts != null)
                    {
                        ExecuteAndPreserveSelection<Contact>(contactBSource, contactDGV, () =>
                        {
                            // Zurück zur vollen Kontaktliste
                            contactBSource.DataSource = _allGoogleContacts;
                        });
                    }
                    UpdateContactStatusBar();
                }
            }
            finally
            {
                _isFiltering = false;
            }

            // Fokus immer aufs Suchfeld
            searchTSTextBox.Focus();
            UpdateFilterUIState();
        }

        private void UpdateFilterUIState()
        {
            bool filteredTotal = false;

            if (tabControl.SelectedTab == addressTabPage && _context != null)
            {
                int allCount = _context.Adressen.Local.Count;
                // Fewer bound entries than the full list means a group filter or hidden entries
                // are active, even with an empty search box.
                filteredTotal = addressBSource.Count < allCount;
            }
            else if (tabControl.SelectedTab == contactTabPage && _allGoogleContacts != null)
            {
                int allCount = _allGoogleContacts.Count;
                filteredTotal = contactBSource.Count < allCount;
            }
            
            bool hasSearchText = !string.IsNullOrWhiteSpace(searchTSTextBox.Text);

            // 2. Filter-Zurücksetzen sichtbar machen, wenn entweder globale oder Suchfilterung aktiv ist
            filterRemoveToolStripMenuItem.Visible = (filteredTotal || hasSearchText);
            tsClearLabel.Visible = hasSearchText;
        }

        private void GroupFilterToolStripMenuItem_Click(object sender, EventArgs e)
        {
            FrmGroupFilter? frmFilter = null;
            SortedSet<string> sset;
            var options = new GroupFilter();
            bool filterActive = filterRemoveToolStripMenuItem.Visible;
            if (tabControl.SelectedTab == addressTabPage)
            {
                if (_context == null) return;
                // Group names are sorted ignoring case, so names differing only in case collapse
                // into one entry.
                sset = new SortedSet<string>(_context.Gruppen.Local.Select(g => g.Name), StringComparer.OrdinalIgnoreCase);
            }
            else
            {
                // The shared set is passed as is; the dialog receives the same instance that the
                // contact loader keeps filling.
                sset = allContactMemberships;
            }

            frmFilter = new FrmGroupFilter(sset, filterActive, _settings.ColorScheme);
            try
            {
                if (frmFilter.ShowDialog(this) != DialogResult.OK) return;

                options.included = frmFilter.IncludedGroups;
                options.excluded = frmFilter.ExcludedGroups;
                bool isRefinement = frmFilter.RefineExistingFilter;

                // Parameter laden
                if (options.included.Count == 0 && options.excluded.Count == 0)
                {
                    FilterRemoveToolStripMenuItem_Click(sender, e);
                    return;
                }

                string statTxt = isRefinement ? "mit kombiniertem Gruppenfilter" : "mit Gruppenfilter";

                // Filterausführung
                if (tabControl.SelectedTab == addressTabPage && _context != null)
                {
                    // A refinement filters only what is visible now (a copy: the filter replaces the
                    // shown list before it counts the source); otherwise the full list is filtered
                    // again and earlier filters are dropped.
                    IEnumerable<Adresse> source = isRefinement ? addressBSource.Cast<Adresse>().ToList() : _context.Adressen.Local;
                    ExecuteFilter(source, addressBSource, addressDGV, options.AddressPassesFilter, statTxt, "Adressen");
                }
                else if (tabControl.SelectedTab == contactTabPage && _allGoogleContacts != null)
                {
                    IEnumerable<Contact> source = isRefinement ? contactBSource.Cast<Contact>().ToList() : _allGoogleContacts;
                    ExecuteFilter(source, contactBSource, contactDGV, options.ContactPassesFilter, statTxt, "Google Kontakte");
                }
            }
            finally
            {
                // Disposed in the finally block, so the dialog is released on every return path,
                // including the early cancel.
                frmFilter.Dispose();
            }
        }

        private void SearchTimer_Tick(object sender, EventArgs e)
        {
            // The timer is one-shot: stopping it first keeps the search from repeating on every
            // tick.
            searchTimer.Stop();

            // "true" erzwingt die Sortierung der neu gefilterten Daten im Grid (OrderByCustom)
            ApplyGlobalSearch(searchTSTextBox.TextBox.Text, jumpToFirstRow: true);
        }

        private void GlobalSearchToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SearchTSButton_Click(sender, EventArgs.Empty);
        }

        private void UpdateContactStatusBar()
        {
            if (_allGoogleContacts == null)
                return;

            int allCount = _allGoogleContacts.Count;
            int visCount = contactBSource.Count;

            toolStripStatusLabel.Text = (visCount == allCount)
                ? $"{allCount} Google Kontakte"
                : $"{visCount}/{allCount} Google Kontakte";
        }

        private async Task LoadAndDisplayGoogleContactsAsync()
        {
            // 1. Aufräumen & Sicherstellung des korrekten Tabs (nur wenn im Adress-Tab)
            if (tabControl.SelectedTab == addressTabPage && addressBSource != null)
            {
                // Globalen Adressfilter aufheben
                if (filterRemoveToolStripMenuItem.Visible)
                {
                    // Clearing the address filter first keeps the address grid complete when the
                    // user returns to that tab.
                    FilterRemoveToolStripMenuItem_Click(null, EventArgs.Empty);
                }

                // Suche im Adress-Tab löschen
                if (searchTSTextBox.TextBox.TextLength > 0)
                {
                    // The text is saved so it can be restored when switching back to the address
                    // tab.
                    lastAddressSearch = searchTSTextBox.TextBox.Text;
                    SetSearchTextIgnoreChange(string.Empty);
                }

            }
            else
            {
                // Pending contact edits must be saved or discarded before the list is replaced; a
                // cancel stops the reload.
                if (!await ContactChanges_Check(false)) return;
                lastContactSearch = searchTSTextBox.TextBox.Text;
                SetSearchTextIgnoreChange(string.Empty);
            }

            if (!await GoogleConnectionCheckAsync(Handle, secretPath))
            {
                return;
            }
            // Platzhalterbild (Avatar) für ImageContainer
            topAlignZoomPictureBox.Image = Resources.Avatar150;

            // Cancellation steuern
            _googleCts?.Cancel();
            _googleCts?.Dispose();
            _googleCts = new CancellationTokenSource();
            var token = _googleCts.Token;

            // Set so binding changes while the list is being rebuilt do not trigger detail loads
            // for transient rows.
            _isFiltering = true;
            
            // 2. Laden und Connecting
            try
            {
                toolStripStatusLabel.Text = "Verbindung zu Google wird hergestellt...";

                toolStripProgressBar.Style = ProgressBarStyle.Continuous;
                toolStripProgressBar.Value = 15;
                toolStripProgressBar.Visible = true;

                var service = new GooglePeopleManager(secretPath, tokenDir);
                var result = await service.LoadContactsAsync(token);
                toolStripProgressBar.Value = 30;

                // Reset Geburtstagscheck bei Login/Authentifizierung
                if (service.LastAuthorizationWasInteractive)
                {
                    // After an interactive login the birthday reminder may run again in this load.
                    contactBirthdayFlag = false;
                }

                contactGroupsDict = result.GroupMap;
                allContactMemberships.Clear();
                flowLayoutPanel.Controls.Clear();
                foreach (var g in contactGroupsDict)
                {
                    // The system group "starred" is left out of the choice list; starred contacts
                    // are marked with the star symbol added below instead.
                    if (!g.Value.Equals("starred", StringComparison.OrdinalIgnoreCase))
                        allContactMemberships.Add(g.Value);
                }

                // Allen Kontakten wird in LoadContactsAsync der Stern (★) Markierung zugewiesen   
                // Acht auf den utf Wert beim späteren Suchfilter!
                allContactMemberships.Add("★");
                toolStripProgressBar.Value = 50;
                // The selection flag also makes the current-changed handler and the detail loader
                // return while the grid is being filled.
                isSelectionChanging = true;

                try
                {
                    // Grid & Namen-Sortierung füllen
                    ClearPendingPhoto();
                    _lastActiveContact = null;
                    _originalContactSnapshot = null;
                    var contacts = new BindingList<Contact>(result.Contacts.ToList());
                    if (contacts.Count == 0)
                    {
                        toolStripStatusLabel.Text = "Keine Kontakte gefunden.";
                        // An empty result leaves the previous full list in place, so a later
                        // filter removal can rebind old contacts.
                        contactDGV.DataSource = null; // Brute-Clear
                    }
                    else
                    {
                        _allGoogleContacts = contacts;
                        toolStripStatusLabel.Text = $"{contacts.Count} Kontakte";

                        contactBSource.DataSource = contacts;
                        contactDGV.DataSource = contactBSource;


                        toolStripProgressBar.Value = 80;

                        SwitchDataBinding(contactBSource);
                        // Index 1 is assumed to be the contact tab.
                        tabControl.SelectedIndex = 1;
                        ApplyColumnSettings(contactDGV); // after the tab is shown: Mono makes the columns again when the grid's window is created

                        BuildEmailDomains();

                        this.Text = "Kontakte - Google Kontakte";
                    }
                }
                finally
                {
                    isSelectionChanging = false;
                }

                // 3. UI SetCommonButtonState()
                bool hasRows = (contactDGV.Rows.Count > 0);
                SetCommonButtonState(hasRows);
                googlebackupToolStripMenuItem.Enabled = hasRows;
                duplicateToolStripMenuItem.Enabled = false;
                btnEditContact.Visible = true;

                // The loader returns early while _isFiltering is set, so it is cleared before the
                // first contact's details are loaded.
                _isFiltering = false;
                if (hasRows)
                {
                    contactDGV.ClearSelection();
                    contactDGV.FirstDisplayedScrollingRowIndex = 0;
                    contactDGV.Rows[0].Selected = true;
                    contactBSource.Position = 0;
                    // The details are loaded directly here; the selection flag is already reset,
                    // so the loader no longer returns early.
                    LoadCurrentContactDetails(); // jetzt synchron, da sonst hide row resync Fehler
                    contactBSource.ResetBindings(false);
                }
                else
                {
                    LoadCurrentContactDetails();
                }
                if (tabulation.TabPages.Contains(tabPageDoku))
                {
                    // The documentation page is kept in a field, so it can be added to the tab
                    // control again later.
                    deactivatedPage = tabPageDoku;
                    tabulation.TabPages.Remove(tabPageDoku);
                }
                if (!contactBirthdayFlag && _settings.BirthdayContactShow && !_startMinToTray)
                {
                    toolStripProgressBar.Visible = false;
                    _ = InvokeAsync(() => BirthdayReminder(contactDGV, false));
                }
                // Geburtstagsflag erhalten (für Wartungslogik)
                contactBirthdayFlag = true;
                toolStripProgressBar.Value = 100;

                Utils.StartSearchCacheWarmup(_allGoogleContacts);
                UpdateTagComboBoxDataSource();
                UpdatePlaceholderVis();

            }
            catch (UnauthorizedAccessException)
            {
                // The reminder is allowed to run again on the next successful load after a fresh
                // authorization.
                contactBirthdayFlag = false;
                MsgTaskDlg(Handle, "Autorisierung erforderlich", "Das Zugriffstoken ist abgelaufen. Bitte im Browser erneut anmelden.", TaskDialogIcon.Information);
                return;
            }
            catch (Exception ex) when (!IsDisposed)
            {
                ErrTaskDlg(Handle, ex);
                return;
            }
            finally
            {
                _isFiltering = false;

                // The short delay keeps the full progress bar visible before it is hidden; the
                // form may be closed meanwhile, hence the check below.
                await Task.Delay(400);

                if (!IsDisposed && toolStripProgressBar != null)
                {
                    toolStripProgressBar.Visible = false;
                    toolStripStatusLabel.Visible = true;
                }
            }
        }

        private async Task DeleteGoogleContactAsync(Contact? contact, CancellationToken token)
        {
            if (contact == null)
                return;

            // Contacts without a resource name are skipped, since the delete request has no target
            // for them.
            if (string.IsNullOrEmpty(contact.ResourceName))
                return;



            var service = new GooglePeopleManager(secretPath, tokenDir);
            await service.DeleteContactAsync(contact.ResourceName, token);
        }

        private async void GoogleTSButton_Click(object sender, EventArgs e)
        {
            await LoadAndDisplayGoogleContactsAsync();
        }
        private async void ContactDGV_CellClick(object? sender, DataGridViewCellEventArgs e)
        {
            // 1. Validierung: Nur bei gültiger Zeile/Spalte
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;

            // Prüfen, ob STRG gedrückt ist (System.Windows.Forms.Control.ModifierKeys)
            bool strgPressed = ((ModifierKeys & Keys.Control) == Keys.Control);
            if (strgPressed)
            {
                string colName = contactDGV.Columns[e.ColumnIndex].Name;
                contactDGV.Rows[e.RowIndex].Selected = true;
                // Yielding lets the row selection and current-row change finish before focus is
                // moved to the edit control.
                await Task.Yield();

                // 2. Mapping-Suche im Dictionary
                // Sucht einen Eintrag, dessen Value dem Spaltennamen entspricht
                var targetEntry = editControlsDictionary.FirstOrDefault(x =>
                    string.Equals(x.Value, colName, StringComparison.OrdinalIgnoreCase));

                Control? targetControl = targetEntry.Key;

                // 4. Fokus setzen
                if (targetControl != null)
                {
                    targetControl.Focus();
                    if (targetControl is TextBoxBase tb)
                    {
                        tb.SelectAll();
                    }
                    else if (targetControl is ComboBox cb)
                    {
                        // Combo boxes are opened instead of having their text selected.
                        cb.DroppedDown = true;
                    }
                }
            }
        }

        private void ContactBindingSource_CurrentChanged(object? sender, EventArgs e)
        {
            // While a filter or a selection change rebuilds the list, nothing is tracked or loaded.
            if (_isFiltering || isSelectionChanging) return;
            if(contactBSource.Current is Contact nowSelected)
            {
                _lastActiveContact = nowSelected;
                // The clone serves as the baseline for detecting unsaved changes to this contact.
                _originalContactSnapshot = (Contact)nowSelected.Clone();
            }
            else
            {
                _lastActiveContact = null;
                _originalContactSnapshot = null;
            }
            ScheduleDetailLoad(LoadCurrentContactDetails);
        }

        private void LoadCurrentContactDetails()
        {
            // Without a current contact every detail field, tag and button is reset so nothing
            // from the previous contact remains.
            if (_isFiltering || isSelectionChanging) return;
            // CurrentItem (!) Garantiert das aktuelle Objekt der Binding-Liste

            if (contactBSource.Current is not Contact cur)
            {
                ClearPendingPhoto(); // damit kein Zwischenspeichern stattfindet (redundant in Gridview CurrentChanged-Ereignis?!)
                _lastActiveContact = null;
                _originalContactSnapshot = null;
                topAlignZoomPictureBox.Image = Resources.Avatar150;
                delPictboxToolStripButton.Enabled = false;
                AgeLabel_MaskedTB_Clear();
                ClearEditControls();
                labelLastMod.Text = string.Empty;

                // manuell die Gruppentags löschen, wenn kein Kontakt extrahierbar ist
                flowLayoutPanel.Controls.Clear();

                // Memberships leeren
                curContactMemberships.Clear();

                btnEditContact.Visible = false;
                saveTSButton.Enabled = false;

                // UI-Steuerung bleibt ungebunden hier
                UpdateTagComboBoxDataSource();
                return;
            }

            // Set so that filling the fields does not count as a user edit; reset in the finally
            // block.
            ignoreTextChange = true;

            try
            {
                // The snapshot is only replaced on a real contact change, keeping the baseline
                // when the same contact is reloaded.
                if (!ReferenceEquals(_lastActiveContact, cur))
                {
                    _lastActiveContact = cur;
                    _originalContactSnapshot = (Contact)_lastActiveContact.Clone();
                }

                ShowPhotoInPictureBox(cur);
                ErzeugeGrussformeln();




                if (cur.Geburtstag.HasValue)
                {
                    AgeLabel_MaskedTB_Set(cur.Geburtstag.Value);
                }
                else
                {
                    AgeLabel_MaskedTB_Clear();
                }

                // Example output: "5.3.2024 14:07", day and month without leading zeros, time in
                // local time.
                labelLastMod.Text = cur.LastModified.HasValue ? cur.LastModified.Value.ToLocalTime().ToString("d.M.yyyy HH:mm") : string.Empty;

                // SortiertesSet aus der aktuellen Kontakt-Liste erstellen (Case-Insensitive Sortierung)
                curContactMemberships = new SortedSet<string>(
                    cur.GroupNames ?? new List<string>(),
                    StringComparer.OrdinalIgnoreCase);

                // UI-Elemente (Tags/Chips) füllen
                if (curContactMemberships.Count > 0)
                {
                    // Neue Gruppen im aktuellen Kontakt in allContactMemberships aufnehmen
                    // SortedSet.UnionWith ist extrem schnell (O(M + N))
                    allContactMemberships.UnionWith(curContactMemberships);

                    UpdateMembershipTags();
                }
                else

                {
                    // Leerer Zustand für Kontakte ohne Gruppe
                    flowLayoutPanel.Controls.Clear();

                    // Wichtig: Auch bei Kontakten ohne Gruppe den Platzhalter prüfen
                    UpdatePlaceholderVis();
                }
                // Aktualisiert die Anzeige im tmpComboBox direkt beim Kontaktwechsel
                UpdateTagComboBoxDataSource();

                LinkLabel_Enabled();
                btnEditContact.Visible = true;
                // Freshly loaded data has no changes, so saving stays disabled until an edit.
                saveTSButton.Enabled = false;
                // Einmaliger Tooltip-Setzen am Ende der Kontaktursprungsladung
                UpdateEditControlTooltips();
            }
            catch (Exception ex)
            {
                ErrTaskDlg(Handle, ex);
            }
            finally
            {
                ignoreTextChange = false;
            }
        }

        private void AuthentMenuItem_Click(object sender, EventArgs e)
        {
            using var icon = Resources.question32;
            using var iIcon = new TaskDialogIcon(icon);
            var opt = new TaskDialogPage
            {
                Caption = appCont,
                Heading = "Möchtest du die Zugangsdaten löschen?",
                Text = """
                        Wenn du den Request-Token löschst, können Google-
                        Kontakte nur nach erneuter Autorisierung herunter-
                        geladen werden. Hierzu öffnet sich beim nächsten Versuch automatisch die Google-Anmeldeseite.
                        """,
                Buttons = { TaskDialogButton.Yes, TaskDialogButton.No },
                Icon = iIcon,
                DefaultButton = TaskDialogButton.No,
            };

            TaskDialogButton reply = TaskDialog.ShowDialog(this, opt, TaskDialogStartupLocation.CenterOwner);

            if (reply == TaskDialogButton.Yes)
            {
                // The file name matches the default per-user token file of the Google auth
                // library's file data store.
                string tokenZiel = Path.Combine(tokenDir, "Google.Apis.Auth.OAuth2.Responses.TokenResponse-user");

                try
                {
                    if (File.Exists(tokenZiel))
                    {
                        File.Delete(tokenZiel);
                    }
                }
                catch (Exception ex)
                {
                    ErrTaskDlg(Handle, ex);
                }
                finally
                {
                    // Reset im Hintergrund für sicheren Re-Login-Nachlauf
                    GooglePeopleManager.ClearServiceCache();
                }

            }  //end DialogResult == yes
        }

        private void ExtraToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
        {
            authentMenuItem.Enabled = Directory.Exists(tokenDir);
            // On the address tab the entry depends only on an existing binding source, not on row
            // count.
            manageGroupsToolStripMenuItem.Enabled = tabControl.SelectedTab == contactTabPage ? contactDGV.Rows.Count > 0 : addressBSource != null;
        }

        private void BrowserPeopleMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                Utils.ShellOpen("https://contacts.google.com/");
            }
            catch (Exception ex) when (ex is Win32Exception || ex is InvalidOperationException)
            {
                ErrTaskDlg(Handle, ex);
            }
        }

        private async void GoogleToolStripMenuItem_ClickAsync(object sender, EventArgs e)
        {
            await LoadAndDisplayGoogleContactsAsync();
        }

        private void BtnEditContact_Click(object sender, EventArgs e)
        {
            if (tabControl.SelectedTab == contactTabPage && contactBSource.Current is Contact curContact)
            {
                // Ressource-ID extrahieren (z.B. 'people/c123456789' -> 'c123456789')
                string resourceId = curContact.ResourceName.Split('/').LastOrDefault();

                if (!string.IsNullOrEmpty(resourceId))
                {
                    try
                    {
                        Utils.ShellOpen($"https://contacts.google.com/person/{resourceId}");
                    }
                    catch (Exception ex)
                    {
                        Utils.ErrTaskDlg(Handle, ex);
                    }
                }
                else
                {
                    Utils.MsgTaskDlg(this.Handle, "Fehler", "Die Google-Ressourcen-ID konnte nicht ermittelt werden.", null);
                }
            }
            else
            {
                // A beep is the only feedback when no contact tab or no contact is current.
                Console.Beep();
            }
        }

        private void ContactDGV_KeyDown(object sender, KeyEventArgs e)
        {
            int k = e.KeyValue;

            // 1. Strg+C: Explizites Kopieren (Clipboard)
            if (e.Control && e.KeyCode == Keys.C)
            {
                ClipboardTSMenuItem_Click(null, EventArgs.Empty);
                e.Handled = true;
                return;
            }

            // 2. Type-to-Search
            // Wir prüfen ASCII-Werte (65-90) ODER die Ziffern-Keycodes (48-57)
            if (e.Modifiers == Keys.None &&
                ((e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z) || (e.KeyCode >= Keys.D0 && e.KeyCode <= Keys.D9)))
            {
                // 2.1 Fokussieren (hilft auch bei Pieps-Vermeidung)
                searchTSTextBox.Focus();

                // 2.2 Text anfügen (Shift prüfen für Großbuchstaben/Sonderzeichen)
                searchTSTextBox.Text += (e.Shift || e.KeyCode < Keys.A) ? ((char)k).ToString() : ((char)(k + 32)).ToString();

                // 2.3 Cursor ans Ende
                searchTSTextBox.SelectionStart = searchTSTextBox.Text.Length;
            }
        }

        /// <summary>
        /// Wenn die RowSelected ist, dann die Farbe von Zeilen-weise wechselndem AliceBlue hin zum Highlight-Blau setzen.
        /// Wichtig zur Darstellung bei Entfokussierung. 
        /// Kann benötigt werden, wenn in den Kontakten geblättert wird, ohne mit der Maus in das Grid-Fenster und auf eine Zelle zu klicken.
        /// Ist jedoch auch abhängig von der Windows-Version in Bezug auf Standard-Verhalten (etwa in Win 10).
        /// </summary>
        private void ContactDGV_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
            // Header painting uses row index -1 and has no row style to set.
            if (e.RowIndex < 0) return;

            var dgv = (DataGridView)sender;
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

            // Status-Check: Ist die Zelle (Zeile) selektiert?
            bool isSelected = e.State.HasFlag(DataGridViewElementStates.Selected);

            Color rowBack;
            Color rowFore;

            if (isSelected)
            {
                // Selektierte Zelle (Zeile): Auswahlfarben des Grids übernehmen.
                rowBack = contactDGV.DefaultCellStyle.SelectionBackColor;
                rowFore = contactDGV.DefaultCellStyle.SelectionForeColor;
            }
            else
            {
                // Unselected Rows: Zebrader AliceBlue / White Style
                Color baseColor = _isDarkMode ? Color.FromArgb(35, 38, 45) : Color.AliceBlue;
                Color altColor = _isDarkMode ? Color.FromArgb(28, 30, 35) : Color.White;

                // Even rows use the base colour, odd rows the alternate colour.
                rowBack = e.RowIndex % 2 == 0 ? baseColor : altColor;
                rowFore = contactDGV.DefaultCellStyle.ForeColor;
            }

            // Die Farben direkt in der Zeile setzen
            dgv.Rows[e.RowIndex].DefaultCellStyle.BackColor = rowBack;
            // Selection colours are set to the row colour itself, so a selected row shows its
            // assigned colour even when the grid has lost focus.
            dgv.Rows[e.RowIndex].DefaultCellStyle.SelectionBackColor = rowBack;
            dgv.Rows[e.RowIndex].DefaultCellStyle.SelectionForeColor = rowFore;
        }
    }
}
