/*
 * Helper members of the main address form: thin wrappers that pass the form's data context or grid
 * to shared routines for legacy migration, birthday reminders and search-cache warmup, plus
 * handlers that recolour the tray button and refresh the save state. It also finds
 * case-insensitive duplicate strings and switches tabs under a flag that marks the switch as
 * coming from code.
 */
using Adressen.cls;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;
#nullable disable

namespace Adressen
{
    public partial class FrmAdressen : Form
    {
        private static readonly string appPath = Application.ExecutablePath;

        /// <summary>
        /// Static and read-only, so all instances of the form share one fixed list of common mail
        /// provider domains.
        /// </summary>
        private static readonly string[] _eMailDomainsStandard =
        {
            "gmail.com", "gmx.de", "gmx.net", "gmx.at", "gmx.ch", "web.de", "t-online.de", "freenet.de",
            "yahoo.de", "yahoo.com", "hotmail.com", "hotmail.de", "outlook.com", "outlook.de", "live.de",
            "live.com", "icloud.com", "me.com", "mac.com", "posteo.de", "mailbox.org", "protonmail.com",
            "proton.me", "tutanota.com", "tutanota.de", "aon.at", "chello.at", "a1.net", "magnet.at",
            "bluewin.ch", "sunrise.ch", "arcor.de", "vodafone.de", "1und1.de", "msn.com"
        };

        /// <summary>
        /// These handlers set the tray button's back colour: the reset handlers copy either the
        /// tool strip's or the layout panel's colour, and the hover handler paints it dark grey.
        /// </summary>
        private void ResetTrayButtonColorToToolStrip(object? sender, EventArgs e) => min2TrayTSButton.BackColor = toolStrip.BackColor;
        private void ResetTrayButtonColorToLayout(object? sender, EventArgs e) => min2TrayTSButton.BackColor = tableLayoutPanel.BackColor;
        private void ShowTrayButtonHover(object? sender, System.Windows.Forms.MouseEventArgs e) => min2TrayTSButton.BackColor = System.Drawing.Color.DarkGray;
        private void ClearTrayButtonHover(object? sender, System.Windows.Forms.MouseEventArgs e) => min2TrayTSButton.BackColor = toolStrip.BackColor;

        private (bool Success, List<string> Logs) MigrateLegacyData()
        {
            return DatabaseMigrator.MigrateLegacyData(_context);
        }

        private void ShowBirthdayReminder()
        {
            BirthdayReminder(addressDGV, false);
        }

        private void StartSearchCacheWarmup()
        {
            Utils.StartSearchCacheWarmup(_context.Adressen.Local);
        }

        /// <summary>
        /// Disabling the save button signals that nothing is pending; the status bar shows the time
        /// as HH:mm:ss, while the last-modified label uses the d.M.yyyy HH:mm format.
        /// </summary>
        private void UpdateSaveStatus()
        {
            saveTSButton.Enabled = false;
            toolStripStatusLabel.Text = $"Letztes Speichern: {DateTime.Now:HH:mm:ss}";

            // Update der lokalen Vorschau, falls wir auf dem Adress-Tab sind
            if (tabControl.SelectedTab == addressTabPage && addressBSource.Current is Adressen.cls.Adresse)
            {
                labelLastMod.Text = DateTime.Now.ToString("d.M.yyyy HH:mm");
            }
        }

        private void DisableSaveButton()
        {
            saveTSButton.Enabled = false;
        }

        private void RestoreMaskedTextBoxFocus(object? sender, ToolStripDropDownClosedEventArgs e)
        {
            // Fokus sicher zurück ins Geburtstagsfeld (MaskedTextBox)
            if (!maskedTextBox.Focused)
            {
                // Focus is moved only if the birthday box does not already hold it, which avoids a
                // needless focus change when the drop-down closes.
                maskedTextBox.Focus();
            }
        }

        /// <summary>
        /// Blank entries and "|" are skipped, and values are trimmed and compared without case, so
        /// ["a", "A ", "b", "|", "|"] yields {"a"}, the trimmed first value of its group; the
        /// returned set also ignores case.
        /// </summary>
        internal static HashSet<string> FindDuplicateValues(
          IEnumerable<string> items)
        {
            return items
                .Where(x => !string.IsNullOrWhiteSpace(x) && x != "|")
                .GroupBy(x => x.Trim(), StringComparer.OrdinalIgnoreCase)
                .Where(g => g.Count() > 1)
                .Select(g => g.Key)
                .ToHashSet(StringComparer.OrdinalIgnoreCase);
        }

        private void SelectTabProgrammatically(TabPage page)
        {
            // The finally block clears the flag even if SelectTab throws, so code that reads it
            // during the change is not left seeing a stale true.
            _isTabSwitchingProgrammatically = true;
            try
            {
                tabControl.SelectTab(page);
            }
            finally
            {
                _isTabSwitchingProgrammatically = false;
            }
        }
    }
}
