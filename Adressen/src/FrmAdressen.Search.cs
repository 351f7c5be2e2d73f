using Google.Apis.PeopleService.v1.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using System.Collections;
using System.Reflection;
using System.Runtime;
using System.Runtime.InteropServices;
using static Adressen.cls.Constants;

namespace Adressen;


public partial class FrmAdressen : Form
{
    #region Events

    #region Löschen

    async void DeleteTSButton_Click(object? sender, EventArgs e)
    {
        if (tabControl.SelectedTab == contactTabPage)
        {

            object? current = contactBSource.Current;
            if (current is Contact googleKontakt)
            {
                var (askBeforeDelete, doIt) = Utils.AskBeforeDeleteContact(Handle, googleKontakt, _settings.AskBeforeDelete, false);
                _settings.AskBeforeDelete = askBeforeDelete;
                if (!doIt)
                {
                    return;
                }
                // isSelectionChanging stays true until the finally block so that the position
                // changes caused by removing the row do not run the normal selection handlers in
                // the middle of the delete.
                isSelectionChanging = true;
                try
                {
                    bool success = await Utils.RunWithProgressDialogAsync(
                        this,
                        "Kontakt löschen",
                        "Der Kontakt wird bei Google gelöscht...",
                        async token =>
                        {
                            await DeleteGoogleContactAsync(googleKontakt, token);
                        });

                    // The local list and the cached contact state are only cleared after the
                    // remote delete has succeeded; if it fails or is cancelled the contact stays
                    // visible and unchanged.
                    if (success)
                    {
                        _lastProcessedEntry = null;
                        contactBSource.Remove(googleKontakt);
                        ClearPendingPhoto();
                        _lastActiveContact = null;
                        _originalContactSnapshot = null;
                        topAlignZoomPictureBox.Image = Properties.Resources.Avatar150;
                        UpdateContactStatusBar();
                        if (contactBSource.Count > 0)
                        {
                            int newPos = contactBSource.Position;
                            // The grid is synced through InvokeAsync so it runs after the
                            // BindingSource has finished moving to its new position following the
                            // removal.
                            _ = contactDGV.InvokeAsync(() => SyncGridToPosition(contactDGV, contactBSource, newPos, true));
                        }
                        // The removal ran with isSelectionChanging set, so the record now current (or none)
                        // gets its details here.
                        _ = contactDGV.InvokeAsync(LoadCurrentContactDetails);
                    }
                }
                finally
                {
                    isSelectionChanging = false;
                }
                return;
            }
        }
        if (tabControl.SelectedTab == addressTabPage)
        {
            if (addressBSource.Current is Adresse adresse && _context != null)
            {
                // No delete is done while binding is suspended, because Current may then not match
                // the row shown.
                if (addressBSource.IsBindingSuspended || adresse == null) return;

                // The grid's placeholder new row has no entity behind it, so there is nothing to
                // delete.
                if (addressDGV.CurrentRow?.IsNewRow == true) return;

                // Pending cell edits are committed first so the entity's state is final before
                // deciding between detach and remove.
                addressBSource.EndEdit();

                bool doIt = true;
                if (_settings.AskBeforeDelete)
                {
                    var (askBeforeDelete, result) = Utils.AskBeforeDeleteAddress(Handle, adresse, _settings.AskBeforeDelete, true);
                    _settings.AskBeforeDelete = askBeforeDelete;
                    doIt = result;
                }
                if (!doIt)
                {
                    return;
                }

                isSelectionChanging = true;
                try
                {                    
                    _lastProcessedEntry = null;

                    // Prüfung: Ist die Entität überhaupt schon in der DB gelandet?
                    var entry = _context.Entry(adresse);

                    // An entity that is still Added or has Id 0 was never written to the database,
                    // so calling Remove would queue nothing useful; detaching it simply drops it
                    // from tracking, and a new photo attached to it is detached first so it is not
                    // inserted on its own.
                    if (entry.State == EntityState.Added || adresse.Id == 0)
                    {
                        // Nur lokal überwacht (z.B. Klick auf "+" im Grid) -> Nur aus ChangeTracker entfernen
                        if (adresse.Foto != null)
                        {
                            var fotoEntry = _context.Entry(adresse.Foto);
                            if (fotoEntry.State == EntityState.Added || adresse.Foto.Id == 0)
                            {
                                fotoEntry.State = EntityState.Detached;
                            }
                        }
                        entry.State = EntityState.Detached;
                    }
                    else
                    {
                        // Ist bereits Bestand der Datenbank -> zum Löschen vormerken
                        _context.Adressen.Remove(adresse);
                    }

                    // Remove on the BindingSource is guarded because a filtered DataSource may not
                    // contain the entity even though it is tracked by the context.
                    if (addressBSource.Contains(adresse))
                        addressBSource.Remove(adresse);

                    UpdateSaveButton();

                    UpdateAddressStatusBar();
                    if (addressBSource.Count > 0)
                    {
                        int newPos = addressBSource.Position;
                        _ = addressDGV.InvokeAsync(() => SyncGridToPosition(addressDGV, addressBSource, newPos, true));
                    }
                    _ = addressDGV.InvokeAsync(LoadCurrentAddressDetails);
                }
                catch (Exception ex)
                {
                    Utils.ErrTaskDlg(Handle, ex);
                }
                finally
                {
                    isSelectionChanging = false;
                }
                return;
            }
        }
        // Reached when the active tab has no deletable current item.
        Console.Beep();
    }

    /// <summary>
    /// Sichert die Suchposition ab, führt eine beliebige Datenoperation (z.B. DataSource-Änderung 
    /// oder Full-Reset) im sicheren Raum durch und stellt danach die Cursor-Position wieder her.
    /// </summary>
    private void ExecuteAndPreserveSelection<T>(BindingSource bindingSource, DataGridView grid, Action dataUpdateAction) where T : class
    {
        if (grid == null || bindingSource == null) return;

        // ANKER VORBEREITEN: Die aktuelle Instanz speichern
        var currentEntity = bindingSource.Current as T;

        // Binding is suspended through the form's CurrencyManager so grid events do not fire
        // against a half-updated list; ResumeBinding sits in finally so an exception in the action
        // cannot leave the grid frozen.
        var currencyManager = this.BindingContext?[bindingSource] as CurrencyManager;
        if (currencyManager != null)
            currencyManager.SuspendBinding();

        try
        {
            // UI KOMPLETT ENTKOPPELN
            if (grid.IsCurrentCellInEditMode) grid.EndEdit();
            // Clearing CurrentCell releases the grid's hold on the old row, because a row that is
            // still current can block or throw when the DataSource changes.
            grid.CurrentCell = null;


            dataUpdateAction.Invoke();

        }
        finally
        {
            // UI wieder mit fertigen Daten wecken
            if (currencyManager != null)
                currencyManager.ResumeBinding();
            // Mono's ResumeBinding pushes nothing, so a focused edit box would keep the old record
            // and validate it into the new current one; a reset binds the boxes to that one.
            bindingSource.ResetBindings(false);
        }

        // CURSOR AM ANKER VERANKERN
        if (currentEntity != null)
        {
            // The anchor is looked up by reference, so a list rebuilt from new instances will not
            // find it, and the selection then stays where binding put it.
            int newIndex = bindingSource.IndexOf(currentEntity);
            if (newIndex >= 0)
            {
                // Die UI kurz Zeit lassen, die neue Datenquelle zu rendern, 
                // und erst danach die Zeile markieren!
                bool shouldFocusGrid = !searchTSTextBox.Focused;
                _ = grid.InvokeAsync(() => SyncGridToPosition(grid, bindingSource, newIndex, shouldFocusGrid));
                return;
            }
        }
        // Fallback: Ohne Anker springen wir auf die allererste Zeile der Liste
        else if (grid.RowCount > 0)
        {
            // The first-row fallback only applies when there was no current item at all, not when
            // the anchor was simply missing from the new list.
            // Row 0 may already be current, so no CurrentChanged loads its details.
            _ = grid.InvokeAsync(() =>
            {
                SyncGridToPosition(grid, bindingSource, 0, !searchTSTextBox.Focused);
                if (grid == addressDGV) LoadCurrentAddressDetails(); else LoadCurrentContactDetails();
            });
        }
    }

    #endregion

    #region menu

    private void NewToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        NewTSButton_Click(sender, e);
    }

    private void DuplicateToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        CopyTSButton_Click(sender, e);
    }
    private void DeleteToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        DeleteTSButton_Click(sender, e);
    }

    private async void RejectChangesToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        if (tabControl.SelectedTab == contactTabPage)
        {
            // google contact/tab is selected
            if (contactBSource.Current is Contact activeContact)
            {
                // google contact/tab is selecected and current
                if (_originalContactSnapshot == null)
                    return;

                // Rollback profile data of current contact
                foreach (string propName in editControlsDictionary.Values.Distinct())
                {
                    var propInfo = typeof(Contact).GetProperty(propName);
                    if (propInfo != null && propInfo.CanWrite)
                    {
                        var originalValue = propInfo.GetValue(_originalContactSnapshot);
                        propInfo.SetValue(activeContact, originalValue);
                    }
                }

                // Rollback structured details (birthday and photo Uri)
                activeContact.Geburtstag = _originalContactSnapshot.Geburtstag;
                activeContact.PhotoUrl = _originalContactSnapshot.PhotoUrl;

                // Rollback Groups list safely
                activeContact.GroupNames.Clear();
                if (_originalContactSnapshot.GroupNames != null)
                {
                    activeContact.GroupNames.AddRange(_originalContactSnapshot.GroupNames);
                }

                // Reset search cache so the DataGridView search updates correctly
                activeContact.ResetSearchCache();

                // Discard any unsaved picture modifications inside the PictureBox
                ClearPendingPhoto();
                ShowPhotoInPictureBox(activeContact);

                // ResetBindings(false) refreshes the displayed values only and leaves the list
                // schema alone.
                contactBSource.ResetBindings(false);
                UpdateSaveButton();
                UpdateContactStatusBar();
            }
        }
        else if (tabControl.SelectedTab == addressTabPage)
        {
            if (_context == null)
                return;

            var analysis = DbChangeAnalyzer.AnalyzeChanges(_context);

            if (!analysis.HasChanges)
                return;

            string message = "Möchtest du die Änderungen verwerfen?";
            var (yes, _) = Utils.YesNo_TaskDialog(this, "Änderungen rückgängig machen", message, analysis.DialogText, "Änderungen verwerfen", "Abbrechen");

            if (!yes)
                return;

            // Reading this property has no effect; the value is thrown away.
            _ = addressDGV.FirstDisplayedScrollingRowIndex;
            // The Id is kept instead of the instance, because reverting and re-sorting can change
            // which instance sits in the list.
            var currentId = (addressBSource.Current as Adresse)?.Id;


            try
            {
                // _isFiltering is set so that UpdateSaveButton ignores the interim states while
                // the grid is detached from its DataSource.
                _isFiltering = true;
                this.Cursor = Cursors.WaitCursor;
                addressDGV.UseWaitCursor = true;
                addressDGV.DataSource = null;

                // rollback
                await DbChangeAnalyzer.RevertChangesAsync(analysis.RealChanges, addressBSource);

                Utils.SortAddresses(addressBSource);

                // tell EF we are in sync with db
                foreach (var entry in _context.ChangeTracker.Entries().Where(x => x.State != EntityState.Unchanged))
                {
                    entry.State = EntityState.Unchanged;
                }
            }
            catch (Exception ex)
            {
                Utils.ErrTaskDlg(Handle, ex);
                // After an error the finally block still reattaches the grid, but restoring the
                // row position is skipped.
                return;
            }
            finally
            {
                addressDGV.DataSource = addressBSource;
                _isFiltering = false;
                addressDGV.UseWaitCursor = false;
                this.Cursor = Cursors.Default;
                addressBSource.ResetBindings(false);
                UpdateSaveButton();
            }


            // Jump to the previously active row to keep the UI feel perfect
            bool restored = false;
            if (currentId.HasValue)
            {
                var match = addressBSource.List.OfType<Adresse>().FirstOrDefault(a => a.Id == currentId.Value);
                if (match != null)
                {
                    int newIndex = addressBSource.IndexOf(match);
                    if (newIndex >= 0)
                    {
                        restored = true;
                        _ = addressDGV.InvokeAsync(() => SyncGridToPosition(addressDGV, addressBSource, newIndex, true));
                    }
                }
            }
            if (!restored)
            {
                _ = addressDGV.InvokeAsync(SelectFirstAddressRow);
            }
        }
    }

    /// <summary>
    /// Called from many handlers and possibly from other threads; it does nothing while a filter
    /// run is in progress so the button does not flicker while the DataSource is swapped.
    /// </summary>
    private void UpdateSaveButton()
    {
        // Unterdrücke Flattern während der asynchronen Suche
        if (_isFiltering || this.IsDisposed)
            return;

        // Calls from another thread are queued to the UI thread and this call returns at once, so
        // the button state is only set later.
        if (this.InvokeRequired)
        {
            // Aktualisiere den Button sicher im UI-Thread
            this.InvokeAsync(UpdateSaveButton);
            return;
        }

        // Änderungen ohne SQL-Abfrage im Speicher prüfen
        bool hasEFChanges = HasRealEFChanges();
        // The title's trailing '*' marks unsaved address changes; SaveSQLDatabaseAsync reads it.
        if (_context != null && Text.EndsWith('*') != hasEFChanges) Text = hasEFChanges ? Text + "*" : Text.TrimEnd('*');
        // Contact changes are judged against the snapshot of the last active contact, so this is
        // false when no contact has been loaded.
        bool hasGoogleChanges = HasRealContactChanges(_lastActiveContact, _originalContactSnapshot);

        bool enabled;
        string tooltipText;

        // Sinnvolle und eindeutige Kontextzuweisung
        TabPage? tab = tabControl.SelectedTab;
        if (tab == addressTabPage)
        {
            ( enabled, tooltipText) = (hasEFChanges, hasEFChanges ? "Lokale Adressen speichern (Strg+S)" : "Keine Änderungen");
        }
        else if (tab == contactTabPage)
        {
            ( enabled, tooltipText) = (hasGoogleChanges, hasGoogleChanges ? "Google-Kontakt hochladen (Strg+S)" : "Keine Änderungen");
        }
        else
        {
            ( enabled, tooltipText) = (false, "Keine Auswahl");
        }

        // Nur setzen, wenn sich der Status wirklich vom aktuellen UI-Stand unterscheidet
        if (saveTSButton.Enabled != enabled)
        {
            saveTSButton.Enabled = enabled;
        }

        // Tooltips dürfen hingegen ohne Prüfung aktualisiert werden (sie kosten kaum Ressourcen)
        saveTSButton.ToolTipText = tooltipText;
    }

    private bool HasRealEFChanges()
    {
        if (_context == null) return false;

        // DetectChanges runs first because edits made through data binding are only noticed by the
        // tracker once a snapshot comparison has been done.
        _context.ChangeTracker.DetectChanges();

        foreach (var entry in _context.ChangeTracker.Entries())
        {
            // Added or Deleted entries always count as real changes; only Modified entries are
            // checked property by property.
            if (entry.State == EntityState.Added || entry.State == EntityState.Deleted) return true;

            if (entry.State == EntityState.Modified)
            {
                // Use the ClrType property of the metadata for maximum EF Core 10 API compatibility
                if (entry.Metadata.ClrType == null)
                    return true;

                foreach (var prop in entry.Properties)
                {
                    if (prop.IsModified)
                    {
                        var origValue = prop.OriginalValue;
                        var currValue = prop.CurrentValue;
                        // Strings are compared after trimming and with null treated as empty, so
                        // turning null into "" or adding trailing spaces does not enable saving;
                        // for example " Max " against "Max" counts as unchanged.
                        if (prop.Metadata.ClrType == typeof(string))
                        {
                            string origStr = (origValue as string ?? string.Empty).Trim();
                            string currStr = (currValue as string ?? string.Empty).Trim();
                            if (!string.Equals(origStr, currStr, StringComparison.Ordinal))
                                return true;
                        }
                        else
                        {
                            if (!Equals(origValue, currValue))
                                return true;
                        }
                    }
                }
            }
        }
        return false;
    }
    #endregion

    #region  Duplikate


    private void FindDuplicatesToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        if (tabControl.SelectedTab == addressTabPage && _context != null)
        {
            // Arbeite direkt auf der Lokalsicht der DB (RAM-Speicher)
            var addresses = _context.Adressen.Local;

            // Analysiere Inkonsistenzen in den aktuell geladenen Daten
            var duplicateMails = FindDuplicateValues(addresses.Select(a => a.Mail1));

            // The "|" separator keeps names apart, so "Ann"+"Lee" and "An"+"nLee" give different
            // keys; an entry missing both parts becomes just "|".
            var duplicateNames = FindDuplicateValues(addresses.Select(a =>
                $"{a.Vorname?.Trim()}|{a.Nachname?.Trim()}"));

            if (duplicateMails.Count == 0 && duplicateNames.Count == 0)
            {
                Utils.MsgTaskDlg(Handle, "Alles sauber", "Es wurden keine Duplikate in den lokalen Adressen gefunden.", TaskDialogIcon.ShieldSuccessGreenBar);
                return;
            }

            // Übergebe die BindingSource an die Filter-Methode
            this.ExecuteFilter(addresses, addressBSource, addressDGV,
                a => duplicateMails.Contains(a.Mail1?.Trim() ?? string.Empty) ||
                     duplicateNames.Contains($"{a.Vorname?.Trim()}|{a.Nachname?.Trim()}"),
                "… mögliche Duplikate",
                "Adressen"
            );
        }
        else if (tabControl.SelectedTab == contactTabPage && _allGoogleContacts != null)
        {
            // Google contacts are searched across the whole cached set, not only the currently
            // filtered view.
            var contacts = _allGoogleContacts;
            var duplicateMails = FindDuplicateValues(contacts.Select(c => c.Mail1));
            var duplicateNames = FindDuplicateValues(contacts.Select(c =>
                $"{c.Vorname?.Trim()}|{c.Nachname?.Trim()}"));

            if (duplicateMails.Count == 0 && duplicateNames.Count == 0)
            {
                Utils.MsgTaskDlg(Handle, "Alles sauber", "Es wurden keine Duplikate in den Google Kontakten gefunden.", TaskDialogIcon.ShieldSuccessGreenBar);
                return;
            }

            this.ExecuteFilter(_allGoogleContacts, contactBSource, contactDGV,
                c => duplicateMails.Contains(c.Mail1?.Trim() ?? string.Empty) ||
                     duplicateNames.Contains($"{c.Vorname?.Trim()}|{c.Nachname?.Trim()}"),
                "… mögliche Duplikate",
                "Google Kontakte"
            );
        }
    }

    #endregion

    #region search

    async void SearchTSTextBox_TextChanged(object? sender, EventArgs e)
    {
        // Only typing by the user triggers a search; text set by code while the box has no focus,
        // or while ignoreSearchChange is set, is ignored.
        if (!searchTSTextBox.Focused || ignoreSearchChange)
            return;

        // Prüfe auf ungespeicherte Adressen/Google Kontakt, bevor weitergesucht wird
        if (!await ContactChanges_Check(false))
        {
            // Der User hat gerade "Abbrechen" gedrückt. 
            // Wir setzen den ignoreSearchChange-Flag kurz auf true, damit die programmgesteuerte 
            // Mutation des TextBox-Textes zurück nicht erneut die Sicherheitsabfrage auslöst!
            ignoreSearchChange = true;
            // Undo brings back the text from before this keystroke, so a cancelled check leaves
            // the search box as it was.
            searchTSTextBox.TextBox.Undo();
            ignoreSearchChange = false;
            return;
        }


        // X-Button sofort einblenden oder ausblenden, wenn das Feld komplett leergesetzt wird
        tsClearLabel.Visible = !string.IsNullOrWhiteSpace(searchTSTextBox.Text);
        // Sofortiges visuelles Feedback auf der Statusleiste
        toolStripStatusLabel.Text = tabControl.SelectedIndex == 0
            ? $"{addressBSource.Count} Adressen"
            : $"{contactBSource.Count} Kontakte";

        // Stop followed by Start restarts the delay, so the actual search only runs once typing
        // pauses.
        searchTimer.Stop();
        searchTimer.Start(); // Timer für die eigentliche Deep-Search-Verzögerung neu setzen
    }

    // Der Klick auf den "Erweiterte Suche" Button in der MenuBar
    async void SearchTSButton_Click(object? sender, EventArgs e)
    {
        // Prüfe auf ungespeicherte Adressen/Google Kontakt, bevor weitergesucht wird
        if (!await ContactChanges_Check(false))
        {
            return;
        }

        bool filterIsActive = filterRemoveToolStripMenuItem.Visible;
        using var dlg = new frm.FrmAdvSearch(_settings.ColorScheme, filterIsActive);

        // Falls bereits Kriterien existieren, binde die UI des Formulars an die alten Werte
        if (_advancedSearchCriteria != null)
        {
            dlg.ApplyCriteria(_advancedSearchCriteria);
        }

        if (dlg.ShowDialog(this) == DialogResult.OK)
        {
            // Speichere die eingegebenen Kriterien explizit im lokalen Zustand der Hauptform für die nächsten Aufrufe!
            var criteria = dlg.BuildCriteria();
            // Empty criteria are never stored; without refining, they simply clear the active
            // filter.
            if (criteria.IsEmpty)
            {
                if (!dlg.RefineSearch)
                {
                    // Leere Kriterien ohne Verfeinerung: Filter entfernen
                    FilterRemoveToolStripMenuItem_Click(sender, e);
                }
                return;
            }
            _advancedSearchCriteria = criteria;
            // Statt Google fest aufzurufen, delegieren wir an den aktiven Tab!
            ApplyAdvancedSearch(criteria, dlg.RefineSearch);
        }
    }

    // Die generalisierte Deep-Search-Filterung für den aktiven Tab
    void ApplyAdvancedSearch(cls.AdvancedSearchCriteria criteria, bool refineSearch = false)
    {
        bool isAddressTab = tabControl.SelectedTab == addressTabPage;
        var activeBs = isAddressTab ? addressBSource : contactBSource;
        var activeDgv = isAddressTab ? addressDGV : contactDGV;

        if (activeBs == null || activeDgv == null) return;

        // Bearbeitungen des letzten Datensatzes bestätigen,
        // BEVOR die DataSource überschrieben wird.
        if (activeBs.Current != null)
        {
            // EndEdit is called before the DataSource is swapped, because replacing the list would
            // otherwise throw away the pending edit of the current row.
            activeBs.EndEdit();
        }

        // The quick search text is cleared without triggering a search, because the advanced
        // filter replaces it.
        SetSearchTextIgnoreChange(string.Empty);
        searchTimer.Stop();

        _isFiltering = true;
        try
        {
            activeDgv.SuspendLayout();

            IList? filteredList = null;

            if (isAddressTab && _context != null)
            {
                // When refining, the search runs over the rows currently shown by the
                // BindingSource; otherwise it runs over every locally tracked address.
                var baseQuery = refineSearch ? activeBs.Cast<Adresse>() : _context.Adressen.Local.AsEnumerable();
                filteredList = baseQuery.Where(criteria.BuildAdressePredicate()).ToList();

                // The DataSource is only replaced when the result differs in members or order,
                // which avoids a full grid rebuild and losing the position.
                if (activeBs.DataSource is not IList currentList || !currentList.Cast<Adresse>().SequenceEqual(filteredList.Cast<Adresse>()))
                {
                    if (activeBs.Count > 0) activeBs.Position = 0; // Mono keeps the old position, see ApplyGlobalSearch
                    activeBs.DataSource = filteredList;
                }

                UpdateAddressStatusBar();
            }
            else if (!isAddressTab && _allGoogleContacts != null)
            {
                var baseQuery = refineSearch ? activeBs.Cast<Contact>() : _allGoogleContacts.AsEnumerable();
                filteredList = baseQuery.Where(criteria.BuildContactPredicate()).ToList();

                if (activeBs.DataSource is not IList currentList || !currentList.Cast<Contact>().SequenceEqual(filteredList.Cast<Contact>()))
                {
                    if (activeBs.Count > 0) activeBs.Position = 0; // as above (Mono)
                    activeBs.DataSource = filteredList;
                }

                UpdateContactStatusBar();
            }
        }
        catch (Exception ex)
        {
            Utils.ErrTaskDlg(this.Handle, ex);
        }
        finally
        {
            activeDgv.ResumeLayout();
            _isFiltering = false;
            UpdateFilterUIState();

            // Die Aktualisierung der Auswahl wird asynchron nach dem Neuaufbau des Grids ausgeführt
            _ = activeDgv.InvokeAsync(
                () =>
                {
                    _lastProcessedEntry = null;

                    if ( activeBs.Count > 0 )
                    {
                        // Position 0 is selected and ResetCurrentItem is raised so the details
                        // show the first hit even if it was already current.
                        SyncGridToPosition(activeDgv, activeBs, 0, true);
                        // Den ersten Datensatz sofort neu auswerten:
                        activeBs.ResetCurrentItem();
                    }

                    // Sorgt für die sofortige Aktualisierung der Detailanzeige beim Suchen
                    if (isAddressTab)
                        LoadCurrentAddressDetails();
                    else
                        LoadCurrentContactDetails();
                }
            );
        }
    }


    void ApplyGlobalSearch(string searchText, bool jumpToFirstRow = true)
    {
        // Normalize input text once to avoid repetitive allocations
        string rawQuery = searchText.Trim().ToLowerInvariant();
        bool isEmptyQuery = string.IsNullOrWhiteSpace(rawQuery);
        string[] terms = rawQuery.Split(' ', StringSplitOptions.RemoveEmptyEntries);

        bool isAddressTab = tabControl.SelectedTab == addressTabPage;
        var activeBs = isAddressTab ? addressBSource : contactBSource;
        var activeDgv = isAddressTab ? addressDGV : contactDGV;

        if (activeBs == null || activeDgv == null) return;

        activeBs.EndEdit();

        _isFiltering = true;

        try
        {
            activeDgv.SuspendLayout();

            if (isAddressTab && _context != null)
            {
                var allData = _context.Adressen.Local;
                IList filteredList;

                if (isEmptyQuery)
                {
                    // An empty query binds a BindingList taken from the local view, so that
                    // additions made in the grid reach the change tracker; the filtered result is
                    // only a detached plain list.
                    filteredList = allData.ToBindingList();
                }
                else
                {
                    filteredList = allData.Where(a => terms.All(t => a.SearchText.Contains(t))).ToList();
                }

                // An empty query rebinds the tracked list also when the shown copy holds the same rows.
                if (activeBs.DataSource is not IList currentList || (isEmptyQuery && currentList != filteredList) || !currentList.Cast<Adresse>().SequenceEqual(filteredList.Cast<Adresse>()))
                {
                    // Mono keeps the old position when the list is replaced, and a position past
                    // the end of the shorter list makes Current throw.
                    if (activeBs.Count > 0) activeBs.Position = 0;
                    activeBs.DataSource = filteredList;
                }

                UpdateAddressStatusBar();
            }
            else if (!isAddressTab && _allGoogleContacts != null)
            {
                IList filteredList;

                if (isEmptyQuery)
                {
                    // An empty query on the contact tab binds the full cached list itself and not
                    // a copy.
                    filteredList = _allGoogleContacts;
                }
                else
                {
                    filteredList = _allGoogleContacts.Where(c => terms.All(t => c.SearchText.Contains(t))).ToList();
                }

                if (activeBs.DataSource is not IList currentList || (isEmptyQuery && currentList != filteredList) || !currentList.Cast<Contact>().SequenceEqual(filteredList.Cast<Contact>()))
                {
                    if (activeBs.Count > 0) activeBs.Position = 0; // as above (Mono)
                    activeBs.DataSource = filteredList;
                }

                UpdateContactStatusBar();
            }
        }
        catch (Exception ex)
        {
            Utils.ErrTaskDlg(this.Handle, ex);
        }
        finally
        {
            activeDgv.ResumeLayout();
            _isFiltering = false;

            if (activeBs.Count > 0)
            {
                // Current is captured before the callback is queued, so the comparison below
                // refers to the entry that was current straight after filtering.
                object? currentEntry = activeBs.Current;
                bool shouldFocusGrid = !searchTSTextBox.Focused;
                // Umschalten des Grids nach dem Durchlauf
                _ = activeDgv.InvokeAsync(() =>
                {
                    // Sonst wird nach einem Edit gleich wieder zum Anfang gesprungen
                    if (jumpToFirstRow)
                    {
                        SyncGridToPosition(activeDgv, activeBs, 0, shouldFocusGrid);
                    }

                    // Nur neu laden, wenn sich der aktuelle Datensatz von der alten Instanz unterscheidet!
                    if (_lastProcessedEntry != currentEntry)
                    {
                        _lastProcessedEntry = currentEntry;
                        activeBs.ResetCurrentItem();

                        if (isAddressTab)
                            LoadCurrentAddressDetails();
                        else
                            LoadCurrentContactDetails();
                    }

                });
            }
            else
            {
                // With an empty result the details are loaded straight away, because there is no
                // row to select asynchronously.
                _lastProcessedEntry = null; // Bei leerem Ergebnis State zurücksetzen
                if (isAddressTab)
                    LoadCurrentAddressDetails();
                else
                    LoadCurrentContactDetails();
            }

            UpdateFilterUIState();
        }
    }


    void SearchTSTextBox_KeyDown(object? sender, KeyEventArgs e)
    {
        if (e.Control && e.KeyCode == Keys.Tab)
        {
            // Ctrl+Tab switches between exactly two tabs, index 0 and index 1.
            tabControl.SelectedIndex = tabControl.SelectedIndex == 1 ? 0 : 1; // Toggle between tabs
            e.SuppressKeyPress = e.Handled = true;
            return;
        }

        // Pfeil unten oder Enter -> Grid aktivieren / Fokus verschieben
        if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Down)
        {
            // The grid only takes focus when at least one row is displayed; the key press is
            // swallowed either way.
            if (tabControl.SelectedTab == addressTabPage && addressDGV.Rows.GetRowCount(DataGridViewElementStates.Displayed) > 0)
            {
                addressDGV.Focus();
            }
            else if (tabControl.SelectedTab == contactTabPage && contactDGV.Rows.GetRowCount(DataGridViewElementStates.Displayed) > 0)
            {
                // Holt die erste sichtbare Zeile aus der Enumeration
                var firstVisibleRow = contactDGV.Rows.Cast<DataGridViewRow>()
                                                 .FirstOrDefault(row => row.Visible);

                if (firstVisibleRow != null)
                {
                    contactDGV.Focus();
                    firstVisibleRow.Selected = true;
                    contactDGV.FirstDisplayedScrollingRowIndex = firstVisibleRow.Index;
                }
            }

            // Verhindert den Windows-"Ding"-Ton beim Herunterdrücken der Pfeiltaste/Enter
            e.Handled = e.SuppressKeyPress = true;
        }
    }

    // analog zu Clear_Search_Remove_Filter()
    // Behandelt den Klick auf den 'X' im Suchfeld
    async void TsClearLabel_Click(object? sender, EventArgs e)
    {
        // Prüfe auf ungespeicherte Adressen/Google Kontakt, bevor weitergesucht wird
        if (!await ContactChanges_Check(false))
        {
            return;
        }

        // wird ein modifizierter Datensatz verworfen, wird das neu geladen. deshalb await
        await Clear_Search_Remove_Filter();
    }

    void TsClearLabel_VisibleChanged(object? sender, EventArgs e)
    {
        UpdateSearchBoxWidth();
    }

    #endregion

    #endregion

}
