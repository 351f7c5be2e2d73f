/*
 * Finds document links whose target files no longer exist and lets the user either remove those
 * links or rewrite part of their paths. ShowOrphanCleanupDialog counts the affected addresses and
 * documents, then shows a task dialog with two command links. The delete branch edits each
 * address's Dokumente collection directly. The path branch suggests a search text and hands the
 * user's input to ExecutePathReplacementAsync. Both branches refresh the document list and the
 * save button whenever something changed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Adressen;

partial class FrmAdressen
{
    /// <summary>
    /// Runs on the UI thread as an async void handler. The only await is the path replacement, so
    /// everything before it runs synchronously.
    /// </summary>
    private async void ShowOrphanCleanupDialog()
    {
        // Only addresses in the binding source are scanned here, while the path branch below scans
        // every document tracked locally by _context.
        List<cls.Adresse> orphanedAdresses = [.. addressBSource.Cast<cls.Adresse>().Where(a => a.Dokumente.Any(d => !File.Exists(d.Dateipfad)))];

        int addressCount = orphanedAdresses.Count;
        // Counts missing files per address, so an address with three dead links adds 3. Each path
        // is checked with File.Exists again instead of reusing the earlier result.
        int docCount = orphanedAdresses.Sum(a => a.Dokumente.Count(d => !File.Exists(d.Dateipfad)));

        // Because every collected address has at least one missing document, docCount 0 also means
        // the address list is empty.
        if (docCount == 0)
        {
            cls.Utils.MsgTaskDlg(Handle, "Alles sauber!", "Keine verwaisten Dokumente gefunden.");
            return;
        }

        // Dialog erstellen
        TaskDialogCommandLinkButton btnDelete = new(text: "&Verknüpfungen löschen", descriptionText: "Entfernt die ungültigen Pfadangaben.");
        TaskDialogCommandLinkButton btnPathChange = new(text: "&Dateipfade anpassen", descriptionText: "Ersetzt Pfadangaben oder Teile davon.");
        TaskDialogButton btnClose = TaskDialogButton.Close;

        // For example, 1 gives "einer Adresse" and 4 gives "4 Adressen". The delete branch reuses
        // this text in its completion message.
        string addressWord = addressCount == 1 ? "einer Adresse" : $"{addressCount} Adressen";

        TaskDialogPage page = new()
        {
            Caption = appName,
            Heading = "Verwaiste Dokumente gefunden",
            Text = $"Es wurden {docCount} Dateiverknüpfungen bei {addressWord} gefunden,\nderen Zieldateien nicht mehr existieren.",
            Icon = TaskDialogIcon.ShieldWarningYellowBar,
            Buttons = { btnDelete, btnPathChange, btnClose }
        };

        // Created fires once the dialog window exists. The dialog is shown without an owner, so
        // the active window is made topmost; the zero position and size are ignored because of the
        // NOMOVE and NOSIZE flags.
        page.Created += (s, e) =>
        {
            // Dialog oben anzeigen
            nint hwnd = cls.NativeMethods.GetActiveWindow();
            if (hwnd != nint.Zero)
            {
                cls.NativeMethods.SetWindowPos(hwnd, cls.NativeMethods.HWND_TOPMOST, 0, 0, 0, 0,
                    cls.NativeMethods.SWP_NOMOVE | cls.NativeMethods.SWP_NOSIZE | cls.NativeMethods.SWP_NOACTIVATE);
            }
        };

        // Returns the button that closed the dialog; the Close button and any other dismissal fall
        // through both branches and do nothing.
        TaskDialogButton result = TaskDialog.ShowDialog(page);

        if (result == btnDelete)
        {
            int deletedTotal = 0;
            foreach (cls.Adresse addr in orphanedAdresses)
            {
                // The missing documents are copied into a list first, so the collection is not
                // changed while it is being enumerated.
                var missingDocs = addr.Dokumente.Where(d => !File.Exists(d.Dateipfad)).ToList();
                foreach (cls.Dokument doc in missingDocs)
                {
                    addr.Dokumente.Remove(doc);
                    deletedTotal++;
                }
            }

            if (deletedTotal > 0)
            {
                // UI aktualisieren, falls die aktuelle Adresse betroffen war
                if (addressBSource.Current is cls.Adresse current) UpdateDocumentListView(current);

                UpdateSaveButton();

                cls.Utils.MsgTaskDlg(Handle, "Bereinigung abgeschlossen",
                    $"{deletedTotal} verwaiste Verknüpfungen  bei {addressWord} wurden entfernt.\n\n" +
                    "Der Filter wird nun zurückgesetzt (Anzeige aller Adressen).",
                    TaskDialogIcon.ShieldSuccessGreenBar);

                // After a deletion the detail tab is selected and the filter-remove handler is
                // called, so all addresses become visible again.
                tabulation.SelectedTab = tabPageDetail;
                FilterRemoveToolStripMenuItem_Click(this, EventArgs.Empty);
            }
        }
        else if (result == btnPathChange)
        {
            string suggestion = string.Empty;
            if (_context != null)
            {
                // The suggestion is the directory that occurs most often among missing files,
                // compared case-insensitively. For example, three dead links in C:\Alt\Briefe and
                // one in D:\Scan give "C:\Alt\Briefe". If counts tie, the directory seen first
                // wins.
                var pfadStat = _context.Dokumente.Local
                .Where(d => !File.Exists(d.Dateipfad))
                .Select(d =>
                {
                    // Paths that Path.GetDirectoryName cannot handle become empty and are filtered
                    // out on the next step.
                    try { return Path.GetDirectoryName(d.Dateipfad) ?? string.Empty; }
                    catch { return string.Empty; }
                })
                .Where(p => !string.IsNullOrEmpty(p))
                .GroupBy(p => p, StringComparer.OrdinalIgnoreCase)
                .OrderByDescending(g => g.Count())
                .FirstOrDefault();

                if (pfadStat != null)
                {
                    suggestion = pfadStat.Key;
                }
            }

            using frm.FrmPathReplacement dialog = new();
            dialog.SearchText = suggestion;

            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                // Both inputs are trimmed, and an empty search text ends the action without any
                // message.
                string oldPath = dialog.SearchText.Trim();
                string newPath = dialog.ReplaceText.Trim();

                if (!string.IsNullOrEmpty(oldPath))
                {
                    (int chgDoc, int affAddr) = await ExecutePathReplacementAsync(oldPath, newPath);

                    if (chgDoc > 0)
                    {
                        string docWord = chgDoc == 1 ? "Eine Verknüpfung" : $"{chgDoc} Verknüpfungen";
                        string addrWord = affAddr == 1 ? "einer Adresse" : $"{affAddr} Adressen";
                        string wurdeWord = chgDoc == 1 ? "wurde" : "wurden";

                        cls.Utils.MsgTaskDlg(Handle, "Pfade aktualisiert", $"{docWord} bei {addrWord} {wurdeWord} erfolgreich angepasst.", TaskDialogIcon.ShieldSuccessGreenBar);

                        // Liste neu anzeigen
                        OrphanedDocumentsToolStripMenuItem_Click(this, EventArgs.Empty);
                    }
                    else
                    {
                        cls.Utils.MsgTaskDlg(Handle, "Keine Änderungen", "Es wurden keine verwaisten Pfade ge-\nfunden, die diesen Text enthalten.", TaskDialogIcon.Information);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Replaces oldPath with newPath in every missing document path that contains it, ignoring
    /// case. It returns the number of changed documents and the number of distinct addresses they
    /// belong to, or (0, 0) when oldPath is empty or there is no context.
    /// </summary>
    private async Task<(int ChangedCount, int AffectedAddresses)> ExecutePathReplacementAsync(string oldPath, string newPath)
    {
        if (string.IsNullOrEmpty(oldPath) || _context == null) return (0, 0);

        int changedCount = 0;
        HashSet<cls.Adresse> affectedAddresses = [];

        // The continuation still runs on the UI thread, so the scan below runs there as well.
        await Task.Yield(); // Zwingt den Rest in eine neue Message Loop Iteration
        // The candidates are materialized before any paths change, because changing Dateipfad
        // would alter the result of this filter.
        List<cls.Dokument> candidates = [.. _context.Dokumente.Local.Where(d => !File.Exists(d.Dateipfad) && d.Dateipfad.Contains(oldPath, StringComparison.OrdinalIgnoreCase))];

        foreach (cls.Dokument doc in candidates)
        {
            // Replaces every occurrence, ignoring case. For example, "C:\Alt\Briefe\a.pdf" with
            // old "c:\alt" and new "D:\Neu" becomes "D:\Neu\Briefe\a.pdf". The new path is not
            // checked for existence.
            string newPathFull = doc.Dateipfad.Replace(oldPath, newPath, StringComparison.OrdinalIgnoreCase);
            // A replacement that yields the identical string, such as new text equal to the
            // matched text, is not counted.
            if (doc.Dateipfad != newPathFull)
            {
                doc.Dateipfad = newPathFull;
                changedCount++;
                // The HashSet counts each address only once, however many of its documents
                // changed.
                if (doc.Adresse != null) affectedAddresses.Add(doc.Adresse);
            }
        }

        if (changedCount > 0)
        {
            if (addressBSource.Current is cls.Adresse current) UpdateDocumentListView(current);
            UpdateSaveButton();
        }

        return (changedCount, affectedAddresses.Count);
    }
}
