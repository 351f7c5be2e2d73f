/*
 * Lets the user attach files to the current address as documents, and keeps three lists in step:
 * the document ListView, the master list allDokuLVItems used by the search box, and the address
 * entity's Dokumente collection. Files come in two ways. They can be picked in the file dialog,
 * where they may be copied or moved into the document folder first. They can also be reported by
 * the file system watcher and confirmed in a dialog. Both paths go through Add2dokuListView, which
 * creates or refreshes a ListView item, and then SyncDocumentsToEntity, which reconciles the
 * entity with the shown items while respecting an active search filter. Watcher events only store
 * the path in debounceTimer.Tag and restart the timer, so a burst of events leads to one prompt in
 * DebounceTimer_Tick.
 */
using Adressen.cls;
using Adressen.Properties;
using Microsoft.EntityFrameworkCore;
using SysDrawing = System.Drawing;


namespace Adressen {
    public partial class FrmAdressen {

        //==========================  Dokumenteditor  ==========================

        private void DokuPlusTSButton_Click(object sender, EventArgs e) {
            openFileDialog.Title = "Datei auswählen";
            // The combined entry joins both pattern lists so that one filter shows every supported
            // type, and the last entry still allows any file.
            var docFilter = string.Join(";", documentTypes);
            var imgFilter = string.Join(";", imageTypes);
            var all = $"{docFilter};{imgFilter}";

            // Each filter entry is a "label|patterns" pair, and the pairs are joined with further
            // "|" separators.
            openFileDialog.Filter =
                $"Alle unterstützten Dateien|{all}|" +
                $"Dokumente ({docFilter})|{docFilter}|" +
                $"Bilder ({imgFilter})|{imgFilter}|" +
                "Alle Dateien (*.*)|*.*";

            openFileDialog.Multiselect = true;
            // Clearing FileName stops a previous selection from being preset in the dialog.
            openFileDialog.FileName = string.Empty;

            if(openFileDialog.ShowDialog() == DialogResult.OK) {
                // 1. Pfade VORAUSWÄHLEN
                var sourcePaths = openFileDialog.FileNames.ToList(); // ToList() für Repraesentation als List 
                bool isOne = sourcePaths.Count == 1;                 // nicht Array mit Any() und dann []
                // Only the folder of the first selected file is compared with the document folder.
                var sourceDir = Path.GetDirectoryName(openFileDialog.FileName);

                // The copy/move prompt appears only when both folders are known and differ
                // ignoring case, for example C:\Scan\a.pdf against a document folder C:\Docs;
                // otherwise the picked paths are linked where they are.
                if(!string.IsNullOrEmpty(sourceDir) &&
                    !string.IsNullOrEmpty(_settings.DocumentFolder) &&
                    !string.Equals(sourceDir, _settings.DocumentFolder, StringComparison.OrdinalIgnoreCase)) {

                    // isOne switches the wording between singular and plural for the buttons,
                    // caption and heading.
                    var btnCopy = new TaskDialogCommandLinkButton(
                        $"Datei{(isOne ? "" : "en")} kopieren",
                        "und Kopie verknüpfen",
                        true, true);

                    var btnMove = new TaskDialogCommandLinkButton(
                        $"Datei{(isOne ? "" : "en")} verschieben",
                        "und Verknüpfung erstellen",
                        true, true);

                    var page = new TaskDialogPage {
                        Caption = $"Datei{(isOne ? "" : "en")} außerhalb des Dokumentenordners",
                        Heading = $"Datei{(isOne ? "" : "en")} befinde{(isOne ? "t" : "n")} sich nicht in »{_settings.DocumentFolder}«",
                        Text = string.Join(Environment.NewLine, sourcePaths.Select(Path.GetFileName)),
                        Icon = TaskDialogIcon.Warning,
                        Buttons = { btnCopy, btnMove, TaskDialogButton.Cancel },
                        Footnote = "Wähle »Abbrechen«, um den ursprünglichen Ort zu behalten.\nDer Dokumentenordner wird in den Einstellungen festgelegt.",
                        AllowCancel = true,
                        SizeToContent = true
                    };

                    // Cancel or closing the dialog skips the block below, so sourcePaths keeps the
                    // original locations.
                    var result = TaskDialog.ShowDialog(this, page, TaskDialogStartupLocation.CenterOwner);

                    if(result == btnCopy || result == btnMove) {
                        // Watcher events are switched off while files are copied or moved, so
                        // these writes do not start the debounce prompt; the finally block turns
                        // them back on even after an exception.
                        if(fileSysWatcher != null) fileSysWatcher.EnableRaisingEvents = false;

                        try {
                            // The list is rebuilt from FileNames so that it ends up holding each
                            // file's final location.
                            sourcePaths.Clear(); // Im Dialog voreingestellte Datei-Liste säubern
                            foreach(var path in openFileDialog.FileNames) {
                                var fileName = Path.GetFileName(path);
                                var destPath = Path.Combine(_settings.DocumentFolder, fileName);

                                if(!string.Equals(path, destPath, StringComparison.OrdinalIgnoreCase)) {
                                    try {
                                        if(result == btnCopy) {
                                            // Overwrite is true, so a file of the same name
                                            // already in the document folder is replaced.
                                            File.Copy(path, destPath, true);
                                        }
                                        else if(result == btnMove) {
                                            File.Move(path, destPath, true);
                                        }
                                        sourcePaths.Add(destPath);
                                    }
                                    catch(Exception ex) {
                                        // A failed copy or move is reported, and the original path
                                        // is linked instead so the file is not dropped.
                                        Utils.ErrTaskDlg(Handle, ex);
                                        sourcePaths.Add(path);
                                    }
                                }
                                else {
                                    sourcePaths.Add(destPath);
                                }
                            }
                        }
                        finally {
                            if(fileSysWatcher != null) fileSysWatcher.EnableRaisingEvents = true;
                        }
                    }
                }

                // 2. ListView und Items nutzen die ermittelte Pfadliste
                foreach(var path in sourcePaths) {
                    // Sorting is turned off per item and done once after the loop.
                    Add2dokuListView(new FileInfo(path), false);
                }

                dokuListView.ListViewItemSorter = new ListViewItemComparer();
                dokuListView.Sort();
                // Pushes the new ListView items into the address entity.
                SyncDocumentsToEntity();
            }
        }

        // Synchronisiert die UI-Items zurück in die Entity Dokument-Liste
        private void SyncDocumentsToEntity() {
            // Without a current Adresse there is no entity to update, so nothing happens.
            if(addressBSource?.Current is not Adressen.cls.Adresse address) return;

            // Case-insensitive set of the paths currently shown, used both to detect removals and
            // to avoid duplicates.
            var currentUiPaths = new HashSet<string>(
                dokuListView.Items.Cast<ListViewItem>().Select(i => i.Text),
                StringComparer.OrdinalIgnoreCase
            );
            // While the search box filters the list, the documents it hides stay, and the master list
            // takes the shown items in place of its matching ones (added and removed ones alike).
            string filter = searchTextBox.Text.Trim();
            // Example: with filter "rech", a master list of [C:\rechnung.pdf, C:\brief.pdf] and no
            // shown items, the master list becomes [C:\brief.pdf].
            if(filter.Length > 0) allDokuLVItems = [.. allDokuLVItems.Where(i => !i.Text.Contains(filter, StringComparison.OrdinalIgnoreCase)), .. dokuListView.Items.Cast<ListViewItem>()];

            // Only entity documents that match the filter but are not shown are removed, so
            // documents hidden by the filter survive. With an empty filter, Contains("") is true,
            // so every document missing from the list is removed. ToList copies the matches first
            // so the collection can be changed while looping.
            foreach(var doku in address.Dokumente.Where(d => !currentUiPaths.Contains(d.Dateipfad) && d.Dateipfad.Contains(filter, StringComparison.OrdinalIgnoreCase)).ToList()) {
                address.Dokumente.Remove(doku);
            }

            // Rebuilt after the removals so that each shown path missing from the entity gets
            // exactly one new Dokument.
            var currentEntityPaths = new HashSet<string>(
                address.Dokumente.Select(d => d.Dateipfad),
                StringComparer.OrdinalIgnoreCase
            );
            foreach(ListViewItem lvi in dokuListView.Items) {
                if(!currentEntityPaths.Contains(lvi.Text)) { // neue Dokumente in Liste aufnehmen
                    address.Dokumente.Add(new Dokument {
                        Dateipfad = lvi.Text,
                        AdressId = address.Id,
                        Adresse = address
                    });
                }
            }
            // Switches the tab's image between two image-list entries depending on whether any
            // document is shown.
            tabPageDoku.ImageIndex = dokuListView.Items.Count > 0 ? 4 : 3;
            UpdateSaveButton();
        }

        private void SearchTextBox_Enter(object sender, EventArgs e) {
            // 1. Master-Liste füllen (nur wenn das Suchfeld leer ist)
            if(string.IsNullOrEmpty(searchTextBox.Text)) {
                // The snapshot is taken only while the box is empty; re-entering with text still
                // in it keeps the full list instead of overwriting it with the filtered view.
                allDokuLVItems = dokuListView.Items.Cast<ListViewItem>().ToList();
            }
            // Optische Hinweise auf Eingabemöglichkeit
            searchTextBox.BackColor = SysDrawing.Color.White;
            // The chained assignment gives the text box and the picture box the same border.
            searchTextBox.BorderStyle = searchPictureBox.BorderStyle = BorderStyle.FixedSingle;
        }

        private void SearchTextBox_Leave(object sender, EventArgs e) {
            // Erkennbarkeit von Feldgrenzen
            searchTextBox.BackColor = SysDrawing.Color.WhiteSmoke;
            // Reverses the look set in SearchTextBox_Enter.
            searchTextBox.BorderStyle = searchPictureBox.BorderStyle = BorderStyle.None;
        }

        private void SearchTextBox_KeyDown(object sender, KeyEventArgs e) {
            // Ermöglicht das tippende Auffinden einer bestimmten Datei im Dokumenten-Container
            if(e.KeyCode == Keys.Enter) {
                // Enter is consumed only when an item is selected; otherwise it goes on to the
                // form as usual.
                if(dokuListView.SelectedItems.Count > 0) {
                    e.Handled = e.SuppressKeyPress = true; // Enter nicht an Form durchreichen
                    Utils.StartFile(Handle, dokuListView.SelectedItems[0].Text);
                }
            }
        }

        // Sortierung des Dokumente-Containers (ListView) nach unterschiedlichen Kriterien
        private void DokuListView_ColumnClick(object sender, ColumnClickEventArgs e) {
            // Clicking the same column again toggles the order, and a new column starts ascending.
            // For example, column 1 clicked twice gives Ascending then Descending, and then column
            // 2 gives Ascending.
            lastOrder = lastColumn == e.Column
                ? (lastOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending)
                : SortOrder.Ascending;
            lastColumn = e.Column;
            dokuListView.ListViewItemSorter = new ListViewItemComparer(e.Column, lastOrder);
            dokuListView.Sort();
        }

        // Suchen in der Datei-Ansicht
        private void SearchTextBox_TextChanged(object sender, EventArgs e) {
            // Text changes made while the box lacks focus, such as setting Text from code, leave
            // the list untouched.
            if(!searchTextBox.Focused) return;

            string filter = searchTextBox.Text.Trim();

            // Performance: UI-Updates deaktivieren
            dokuListView.BeginUpdate();
            // The list is rebuilt from allDokuLVItems on every keystroke, so that master list must
            // hold all documents before typing starts; SearchTextBox_Enter fills it.
            dokuListView.Items.Clear();

            if(string.IsNullOrEmpty(filter)) {
                // An empty or all-space filter restores every document.
                dokuListView.Items.AddRange(allDokuLVItems.ToArray());
            }
            else {
                // Suche im Dateipfad
                var filtered = allDokuLVItems
                    .Where(item => item.Text.Contains(filter, StringComparison.OrdinalIgnoreCase))
                    .ToArray();

                dokuListView.Items.AddRange(filtered);
            }

            // Performance: Baut die ListView am Bildschirm neu auf
            dokuListView.EndUpdate();

            // This checks the untrimmed text, so spaces alone show the clear-filter icon even
            // though the full list is shown.
            if(searchTextBox.Text.Length > 0) {
                searchPictureBox.Image = Resources.DeleteFilter16;
                searchPictureBox.Cursor = Cursors.Hand;
                // Den ersten gefilterten Eintrag automatisch anwählen
                if(dokuListView.Items.Count > 0) {
                    // Preselecting the first match lets Enter in SearchTextBox_KeyDown open it at
                    // once.
                    dokuListView.Items[0].Selected = true;
                }
            }
            else {
                searchPictureBox.Image = Resources.Search_16;
                searchPictureBox.Cursor = Cursors.Default;
            }
        }

        // hier nur das Öffnen von Dokumenten aus dem Dokumente-Container (ListView), 
        // das Löschen übernimmt DokuMinusTSButton_Click
        private void DokuListView_MouseDoubleClick(object sender, MouseEventArgs? e) {
            if(e == null) return;
            ListViewHitTestInfo info = ((ListView)sender).HitTest(e.Location);
            // A file opens only when the double-click hits the first column, the one holding the
            // path.
            if(info.Item != null && info.SubItem != null && info.Item.SubItems.IndexOf(info.SubItem) == 0)
                Utils.StartFile(Handle, info.Item.Text);
        }
        //==========================  File System Watcher  ==========================

        private void FileSystemWatcher_OnChanged(object sender, FileSystemEventArgs e) {
            // Events for other file types are dropped before the timer is touched.
            if(!IsWatchedFileType(e.FullPath)) return;
            // Stopping and restarting the timer on each event means a burst of events ends in one
            // tick after the last one.
            debounceTimer.Stop(); // Laufenden Timer zurücksetzen
            if(e.Name != null && e.Name.Length > 2) {
                // For "~$" files the timer restarts but Tag is not replaced, so a path stored
                // earlier is still reported.
                if(e.Name.StartsWith("~$")) { // Ignorieren: temporäre Systemdatei
                    debounceTimer.Start(); // ...aber Timer neu starten
                    return;
                }
            }
            // The latest event's path wins, and the tick reports only that one.
            debounceTimer.Tag = e.FullPath;
            if(!string.IsNullOrEmpty(e.FullPath)) debounceTimer.Start();
        }

        private void FileSystemWatcher_OnRenamed(object sender, RenamedEventArgs e) {
            if(!IsWatchedFileType(e.FullPath)) return;
            // Timer stoppen, um doppelte Meldung zu vermeiden, falls OnCreated oder OnChanged gefeuert hat
            debounceTimer.Stop();
            if(e == null || e.Name == null) return;
            // A rename reports the new full path.
            debounceTimer.Tag = e.FullPath;
            if(!string.IsNullOrEmpty(e.FullPath)) debounceTimer.Start();
        }

        // Datei der ListView Dokumente hinzufügen
        private void Add2dokuListView(FileInfo info, bool sort = true) {
            // Lowercasing the extension means ".PDF" and ".pdf" share one image-list key, and the
            // icon is extracted only once per extension.
            var fileExtension = info.Extension.ToLower();
            ListViewItem fileLVI;
            if(info.Exists) {
                if(!dokuImages.Images.ContainsKey(fileExtension)) {
                    var fileIcon = SysDrawing.Icon.ExtractAssociatedIcon(info.FullName);
                    if(fileIcon != null) dokuImages.Images.Add(fileExtension, fileIcon);
                }
                // Doku-Eintrag mit Vorschau-Icon
                fileLVI = new ListViewItem(info.FullName);
                fileLVI.SubItems.Add(Utils.FormatBytes(info.Length));
                // Shown as day.month.year plus a 24-hour time.
                fileLVI.SubItems.Add(info.LastWriteTime.ToString("dd.MM.yyyy HH:mm"));
                fileLVI.ImageKey = fileExtension;
            }
            else {
                // Doku-Eintrag ohne Icon (Datei nicht gefunden)
                fileLVI = new ListViewItem(new[] { info.FullName, string.Empty, string.Empty });
            }
            // Doku-Eintrag in ListView übernehmen oder Eintrag überschreiben
            var existing = dokuListView.Items.Cast<ListViewItem>()
                          .FirstOrDefault(item => string.Equals(item.Text, info.FullName, StringComparison.OrdinalIgnoreCase));

            // An existing row gets only its size and date refreshed; its image key is kept.
            if(existing != null && existing.SubItems[1] != null && existing.SubItems[2] != null) {
                existing.SubItems[1].Text = fileLVI.SubItems[1].Text;
                existing.SubItems[2].Text = fileLVI.SubItems[2].Text;
            }
            else {
                dokuListView.Items.Add(fileLVI);
            }

            // Callers that add many files pass false and sort once themselves.
            if(sort) {
                dokuListView.ListViewItemSorter = new ListViewItemComparer();
                dokuListView.Sort();
            }
        }

        // Ein gelöschter Dateiname bleibt im Speicher erhalten (debounceTimer.Tag),
        // bis eine neue .Start()-Nachricht abgesetzt wird.
        // Nur so lassen sich Probleme mit überlappenden oder synchron laufenden Ereignissen vermeiden.
        private void DebounceTimer_Tick(object sender, EventArgs e) {
            // Stopping first makes each burst produce a single tick.
            debounceTimer.Stop();
            var path = debounceTimer.Tag as string ?? string.Empty;
            
            // Tag is still set after this tick, so a later restart without a new path reports the
            // same file again.
            if(string.IsNullOrEmpty(path)) return; // Kein Pfad da? Nichts tun! Ziel: das Bestätigungsfenster bei Inhaltsänderung muss einmalig erscheinen...
                                                   // ...und nicht jedesmal wenn eine Änderung auf einer Datei festgestellt wird.

            NativeMethods.SetForegroundWindow(Handle);

            // Der verknüpft vorgeschlagene Adressensatz
            var city = cbOrt.Text;
            // Non-blank first name, last name and company are joined with single spaces; for
            // example "Anna", "" and "X GmbH" give "Anna X GmbH".
            var persName = string.Join(" ", new[] { tbVorname.Text, tbNachname.Text, tbFirma.Text }.Where(s => !string.IsNullOrWhiteSpace(s)));
            var inCity = string.IsNullOrWhiteSpace(city) ? "" : $" in {city}";

            // MODERN Schaltflächen
            TaskDialogButton btnAccept = new TaskDialogCommandLinkButton("Mit Adresse verknüpfen", persName + inCity);
            TaskDialogButton btnOther = new TaskDialogCommandLinkButton("Eine andere Adresse wählen…", "… und neuen Dialog bestätigen");
            TaskDialogButton btnClip = new TaskDialogCommandLinkButton("In Zwischenablage kopieren", "Briefe lassen sich auch manuell hinzügen.");

            // Custom PNG Icon 
            using SysDrawing.Bitmap questionIcon = Resources.question32;

            using TaskDialogIcon tdIcon = new(questionIcon); // Bitmap → TaskDialogIcon
            var page = new TaskDialogPage {
                Caption = appName,
                Heading = "Änderung im Briefordner erkannt",
                Text = $"Datei: {path}",
                Icon = tdIcon,
                Buttons = { btnAccept, btnOther, btnClip, TaskDialogButton.Cancel },
                AllowCancel = true,
                SizeToContent = true
            };

            // The dialog is modal, and result is the button that closed it; Cancel leads to none
            // of the branches.
            var result = TaskDialog.ShowDialog(this, page);

            if(result == btnAccept) {
                // Linking happens only while the address tab is active; otherwise accepting does
                // nothing.
                if(tabControl.SelectedTab == addressTabPage) {
                    Add2dokuListView(new FileInfo(path));
                    SyncDocumentsToEntity();
                    tabulation.SelectedTab = tabPageDoku;
                    BringToFront(); // Fokus zur Anwendung zurück lenken
                }
            }
            else if(result == btnOther) {
                BringToFront(); // Fokus zur Anwendung zurücklenken...
                ActiveControl = searchTextBox;  // ...und Fokus ins Suchfeld setzen
                var page2 = new TaskDialogPage {
                    Caption = appName,
                    Heading = "Möchtest du die Datei verknüpfen?"
                };
                page2.Text = path ?? "";
                page2.Icon = tdIcon;
                page2.Footnote = "Wähle die passende Adresse, bevor du auf 'Ja' klickst.";
                page2.Buttons.Add(TaskDialogButton.Yes);
                page2.Buttons.Add(TaskDialogButton.No);
                page2.AllowCancel = true;
                page2.SizeToContent = true;
                // The file is linked to whichever address is current when this second dialog
                // closes. On the contact tab only a notice is shown.
                if(TaskDialog.ShowDialog(page2) == TaskDialogButton.Yes) {
                    if(tabControl.SelectedTab == addressTabPage) {
                        Add2dokuListView(new FileInfo(path), true);
                        SyncDocumentsToEntity();
                        tabulation.SelectedTab = tabPageDoku;
                    }
                    else if(tabControl.SelectedTab == contactTabPage) {
                        Utils.MsgTaskDlg(Handle, "Funktion nicht verfügbar", "Google-Kontakte haben beschränkte Feldgrößen", TaskDialogIcon.Information);
                    }
                }
            }
            else if(result == btnClip) {
                try {
                    // path is non-empty here because of the earlier check; clipboard failures are
                    // shown as an error dialog.
                    Clipboard.SetText(path);
                }
                catch(Exception ex) { Utils.ErrTaskDlg(Handle, ex); }
            }
        }

        private void DokuListView_MouseMove(object sender, MouseEventArgs e) {
            ListViewHitTestInfo info = dokuListView.HitTest(e.Location);
            if(info.Item != null) {
                var fullText = info.Item.Text;
                // Tooltip, wenn der Text breiter ist als die Spalte
                if(TextRenderer.MeasureText(fullText, dokuListView.Font).Width > dokuListView.Columns[0].Width) {
                    // The tooltip is shown again only when the hovered path changes, so moving
                    // within one row does not restart it.
                    if(fullText != lastTooltipText) {
                        lastTooltipText = fullText;
                        toolTip.SetToolTip(dokuListView, string.Empty); // wichtig zum Verhindern von Dauergebimmel
                        toolTip.Show(fullText, dokuListView, e.Location.X + 15, e.Location.Y + 15, 2000); // Zeige Tooltip 2 Sek. lang direkt unter der Maus
                    }
                    return; // Sobald der Tooltip gesetzt ist, brich hier ab
                }
            }
            // Kein passender Eintrag oder Text passt in die Spalte: Status zurücksetzen
            lastTooltipText = string.Empty;
            // Resetting lastTooltipText lets the same row show its tooltip again after the pointer
            // leaves and comes back.
            toolTip.SetToolTip(dokuListView, string.Empty);
        }

        private void HelpdokuTSMenuItem_Click(object sender, EventArgs e) {
            // The help PDF is expected next to the application; if appPath has no directory, the
            // bare file name is used.
            var helpDocFilepath = Path.Combine(Path.GetDirectoryName(appPath) ?? string.Empty, "AdressenKontakte.pdf");
            Utils.StartFile(Handle, helpDocFilepath);
        }

        private void OrphanedDocumentsToolStripMenuItem_Click(object? sender, EventArgs e) {
            // Runs only with a context and the address tab selected.
            if(_context == null || tabControl.SelectedTab != addressTabPage) return;

            // The predicate keeps addresses that have at least one document whose path no longer
            // exists.
            ExecuteFilter(
                _context.Adressen.Local,
                addressBSource,
                addressDGV,
                a => a.Dokumente.Any(d => !File.Exists(d.Dateipfad)),
                "mit verwaisten Dokumenten",
                "Adressen",
                0
            );

            // When the binding source still holds any address after filtering, the documents tab
            // and the cleanup dialog follow; otherwise the detail tab is shown.
            if(addressBSource.Count > 0) {
                tabulation.SelectedTab = tabPageDoku;
                ShowOrphanCleanupDialog();
            }
            else {
                tabulation.SelectedTab = tabPageDetail;
            }
        }
    }
}
