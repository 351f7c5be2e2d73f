/*
 * Keyboard shortcuts, help and link menu items, and the manual update check for the main address
 * window, all as members of the partial FrmAdressen form. ProcessCmdKey catches key combinations
 * before the focused control sees them and sends most of them to the same click handlers the
 * toolbar and menus use, so a shortcut and its button share one code path. The update check shows
 * a two-page TaskDialog: a marquee progress page while the latest version is fetched, then a page
 * for picking how often to check. RefreshUpdateUI turns a lookup result into the status-bar
 * download button and the stored last-check time, and saves settings through SettingsManager.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Http;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.Json;
using System.Threading;
using System.Windows.Forms;
using Adressen.cls;
using Microsoft.EntityFrameworkCore;

namespace Adressen
{
    public partial class FrmAdressen : Form
    {
        private void AboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.HelpMsgTaskDlg(Handle, appLong, Icon, _currentDbVersion);
        }

        /// <summary>
        /// Returning true marks a key as consumed, so neither the focused control nor the form
        /// handles it again. Returning false, or falling through to base, lets normal processing go
        /// on. Each case matches one exact Keys value, modifiers included, so plain F9 and Ctrl+F9
        /// reach different branches.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Tab:
                case Keys.Enter:
                    // This branch runs only when a TextBox has focus and its autocomplete list is
                    // open; otherwise the key breaks out to the base handler and Tab or Enter
                    // behave as usual.
                    if (GetFocusedControl() is TextBox focusedTextBox && NativeMethods.IsAutoCompleteDropdownOpen())
                    {
                        string textBefore = focusedTextBox.Text;
                        // Picks an entry equal to the typed text ignoring case. For example, typed
                        // "berlin" with "Berlin" in the source becomes "Berlin", so the stored
                        // casing wins; the text is left alone if no entry matches exactly.
                        string bestMatch = focusedTextBox.AutoCompleteCustomSource.Cast<string>().FirstOrDefault(s => s.Equals(textBefore, StringComparison.OrdinalIgnoreCase));
                        if (bestMatch != null && bestMatch != textBefore)
                        {
                            focusedTextBox.Text = bestMatch;
                        }

                        // The dropdown is closed and the caret put after the last character.
                        // Returning true keeps Tab from moving focus and Enter from reaching the
                        // form.
                        NativeMethods.HideAutoCompleteDropdown();
                        focusedTextBox.SelectionStart = focusedTextBox.Text.Length;
                        focusedTextBox.SelectionLength = 0;
                        return true;
                    }
                    break;
                case Keys.Escape:
                    // Escape works in stages: first it ends a grid cell edit, then it clears a
                    // non-empty search box that has focus, and otherwise it moves focus to the
                    // search box. The key is consumed in every case.
                    if (addressDGV.CurrentCell != null && addressDGV.IsCurrentCellInEditMode)
                    {
                        addressDGV.EndEdit();
                        addressDGV.CurrentCell.Selected = true;
                    }
                    else if (ActiveControl == searchTSTextBox.Control && searchTSTextBox.TextLength > 0)
                    {
                        Clear_Search_Remove_Filter();
                    }
                    else
                    {
                        searchTSTextBox.Focus();
                    }

                    return true;
                case Keys.F11:
                    // Settings open only when the bookmarks dialog returns true. The async call is
                    // not awaited, so the shortcut returns at once.
                    if (WordManager.ShowWordBookmarksInfoDialog(Handle, bookmarkTextDictionary.Keys.ToArray(), _settings.WordProcessorProgram))
                    {
                        OpenSettingsAsync(false);
                    }

                    return true;
                case Keys.F5:
                    tabControl.SelectedIndex = 0;
                    return true;
                case Keys.F6:
                    tabControl.SelectedIndex = 1;
                    return true;
                case Keys.F7:
                    tabulation.SelectedIndex = 0;
                    return true;
                case Keys.F8:
                    tabulation.SelectedIndex = 1;
                    return true;
                case Keys.F1:
                    // Opens the PDF manual in the application's folder. If the directory cannot be
                    // taken from appPath, only the bare file name is passed on.
                    Utils.StartFile(Handle, Path.Combine(Path.GetDirectoryName(appPath) ?? string.Empty, "AdressenKontakte.pdf"));
                    return true;
                case Keys.F3:
                    TextBox textBox = GetFocusedControl() as TextBox;
                    // F3 repeats the search in a focused multiline TextBox. Otherwise it only
                    // moves focus to the search box of the document tab or of the toolbar.
                    if (textBox != null && textBox.Multiline)
                    {
                        _searchManager.FindNext(textBox);
                    }
                    else if (tabulation.SelectedTab == tabPageDoku)
                    {
                        searchTextBox.Focus();
                    }
                    else
                    {
                        searchTSTextBox.TextBox.Focus();
                    }

                    return true;
                case Keys.F9:
                    // && binds tighter than ||, so this reads as (address tab with rows) or
                    // (contact tab with rows). With an empty grid on the current tab, false lets
                    // the key pass on.
                    if (tabControl.SelectedTab == addressTabPage && addressDGV.Rows.Count > 0 || tabControl.SelectedTab == contactTabPage && contactDGV.Rows.Count > 0)
                    {
                        GroupFilterToolStripMenuItem_Click(null, EventArgs.Empty);
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                case Keys.F10:
                case Keys.Add | Keys.Control:
                case Keys.Oemplus | Keys.Control:
                    // The filter-remove shortcuts act only while that menu item is visible;
                    // otherwise they pass on unhandled.
                    if (filterRemoveToolStripMenuItem.Visible)
                    {
                        FilterRemoveToolStripMenuItem_Click(null, EventArgs.Empty);
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                case Keys.F9 | Keys.Control:
                    ManageGroupsToolStripMenuItem_Click(null, EventArgs.Empty);
                    return true;
                case Keys.Enter | Keys.Control:
                    // Toggles between the first two tabs: index 1 goes to 0, and any other index
                    // goes to 1.
                    tabControl.SelectedIndex = tabControl.SelectedIndex == 1 ? 0 : 1;
                    return true;
                case Keys.F | Keys.Control | Keys.Shift:
                    SearchTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.F | Keys.Control:
                    var focusedControl = GetFocusedControl();
                    TextBox focusedInner = focusedControl as TextBox;
                    if (focusedInner != null && focusedInner.Multiline)
                    {
                        _searchManager.ShowSearchDialogAndSearch(focusedInner);
                    }
                    else if (focusedControl == dokuListView)
                    {
                        searchTextBox.Focus();
                        searchTextBox.SelectAll();
                    }
                    else
                    {
                        searchTSTextBox.TextBox.Focus();
                        searchTSTextBox.TextBox.SelectAll();
                    }

                    return true;
                case Keys.I | Keys.Control:
                    Utils.HelpMsgTaskDlg(Handle, appLong, Icon, _currentDbVersion);
                    return true;
                case Keys.M | Keys.Control:
                    MailWriteToolStripMenuItem_Click(null, EventArgs.Empty);
                    return true;
                case Keys.E | Keys.Control:
                    OptionsToolStripMenuItem_Click(null, EventArgs.Empty);
                    return true;
                case Keys.N | Keys.Control:
                    NewTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.D | Keys.Control:
                    CopyTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.O | Keys.Control:
                    OpenTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.B | Keys.Control:
                    // Any tab other than the address tab uses the contact grid.
                    BirthdayReminder(tabControl.SelectedTab == addressTabPage ? addressDGV : contactDGV, true);
                    return true;
                case Keys.G | Keys.Control:
                    GoogleTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.P | Keys.Control:
                    PrintSingleToolStripMenuItem_Click(null, EventArgs.Empty);
                    return true;
                case Keys.K | Keys.Control:
                    CopyToOtherDGVMenuItem_Click(null, EventArgs.Empty);
                    return true;
                case Keys.F12:
                    // Starts the switch with the current database path and does not await it, so
                    // key handling ends before the switch finishes.
                    HandleSwitchDatabaseAsync(_databaseFilePath);
                    return true;
                case Keys.S | Keys.Control:
                    SaveTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.W | Keys.Control:
                    WordTSButton_Click(wordTSButton, EventArgs.Empty);
                    return true;
                case Keys.U | Keys.Control:
                    EnvelopeTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.Z | Keys.Control | Keys.Shift:
                    RejectChangesToolStripMenuItem_Click(null, EventArgs.Empty);
                    return true;
                case Keys.Z | Keys.Control:
                    Control undoTarget = GetFocusedControl();
                    if (undoTarget is TextBoxBase undoTextBox)
                    {
                        // EM_CANUNDO asks the native edit control whether it has something to
                        // undo; a non-zero reply means yes. Undo goes ahead if either this reply
                        // or the managed CanUndo says so.
                        IntPtr canUndo = NativeMethods.SendMessage(undoTextBox.Handle, NativeMethods.EM_CANUNDO, IntPtr.Zero, IntPtr.Zero);
                        if (undoTextBox.CanUndo
                            || !canUndo.Equals(IntPtr.Zero))
                        {
                            // MaskedTextBox gets the native message sent straight to its handle
                            // instead of a call to Undo().
                            if (undoTextBox is MaskedTextBox)
                            {
                                _ = NativeMethods.SendMessage(undoTextBox.Handle, 0x304, IntPtr.Zero, IntPtr.Zero);
                            }
                            else
                            {
                                undoTextBox.Undo();
                            }
                        }
                        else
                        {
                            // A beep signals that there is nothing to undo.
                            Console.Beep();
                        }
                    }
                    else if (undoTarget is ComboBox comboBox && comboBox.DropDownStyle == ComboBoxStyle.DropDown)
                    {
                        // Only an editable ComboBox (DropDown style) gets the message; other
                        // controls are ignored. Ctrl+Z is consumed either way.
                        _ = NativeMethods.SendMessage(comboBox.Handle, 0x304, IntPtr.Zero, IntPtr.Zero);
                    }

                    return true;
                case Keys.Delete | Keys.Control:
                    DeleteTSButton_Click(null, EventArgs.Empty);
                    return true;
                case Keys.Enter | Keys.Alt:
                    // Alt+Enter edits a contact only while the contact grid has focus; otherwise
                    // false leaves the key to the focused control.
                    if (contactDGV.Focused)
                    {
                        BtnEditContact_Click(null, EventArgs.Empty);
                        return true;
                    }

                    return false;
                case Keys.F1 | Keys.Control | Keys.Shift:
                    Utils.StartDir(Handle, Path.GetDirectoryName(_settingsPath) ?? string.Empty);
                    return true;
                case Keys.F2 | Keys.Control | Keys.Shift:
                    Utils.StartFile(Handle, _settingsPath);
                    return true;
                case Keys.H | Keys.Control:
                    // Ctrl+H hides to the tray only when the tray button is shown, but the key is
                    // consumed in both cases.
                    if (min2TrayTSButton.Visible)
                    {
                        HideToTray();
                    }

                    return true;
                case Keys.Subtract | Keys.Control:
                case Keys.OemMinus | Keys.Control:
                    HideToolStripMenuItem_Click(this, EventArgs.Empty);
                    return true;
            }

            // Keys not matched above go through normal WinForms command key processing.
            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// Each link and license handler passes one fixed target to Utils.StartLink or
        /// Utils.StartFile, using the form handle as owner.
        /// </summary>
        private void WebsiteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.StartLink(Handle, "https://www.vendor-site.example/address");
        }

        private void PWAToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.StartLink(Handle, "https://app.webapp-host.example/");
        }

        private void GithubToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.StartLink(Handle, "https://github.com/example-owner/Adressen");
        }

        private void TermsofuseToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.StartLink(Handle, "https://www.vendor-site.example/adressen-terms-of-use/");
        }

        private void PrivacypolicyToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.StartLink(Handle, "https://www.vendor-site.example/adressen-privacy-policy/");
        }

        private void LicenseTxtToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Utils.StartFile(Handle, Path.Combine(Path.GetDirectoryName(appPath) ?? string.Empty, "Lizenzvereinbarung.txt"));
        }

        /// <summary>
        /// Async void fits an event handler. The dialog itself is modal, and all page wiring is
        /// done before ShowDialog because the progress page's Created event starts the lookup.
        /// </summary>
        private async void UpdateCheckToolStripMenuItem_Click(object sender, EventArgs e)
        {
            TaskDialogRadioButton everyDayOption = new("Jeden Tag");
            TaskDialogRadioButton everyWeekOption = new("Jede Woche");
            TaskDialogRadioButton oncePerMonthOption = new("Jeden Monat");
            TaskDialogRadioButton neverOption = new("Niemals");

            TaskDialogPage progressPage = new();
            TaskDialogPage updatePage = new();

            CancellationTokenSource cts = new();

            // AllowCloseDialog = false stops the skip button from closing the dialog. Its click
            // handler cancels and moves to the frequency page instead.
            TaskDialogButton skipButton = new TaskDialogButton("Überspringen", true, true) { AllowCloseDialog = false };

            // Shared by the skip handler and the lookup continuation so that only one of them
            // navigates to updatePage. Without it, a late lookup result could navigate a page that
            // has already been left.
            bool hasNavigated = false;

            skipButton.Click += (s, args) =>
            {
                cts.Cancel();
                if (!hasNavigated && progressPage.BoundDialog != null)
                {
                    hasNavigated = true;
                    progressPage.Navigate(updatePage);
                }
            };

            progressPage.Caption = appName;
            progressPage.Heading = "Update-Prüfung";
            progressPage.Text = "Suche nach Updates...";
            progressPage.ProgressBar = new TaskDialogProgressBar(TaskDialogProgressBarState.Marquee);
            progressPage.SizeToContent = true;
            progressPage.AllowCancel = true;
            progressPage.Buttons.Add(skipButton);

            updatePage.Caption = appName;
            updatePage.Heading = "Automatische Updatesuche";
            updatePage.Text = "Wie häufig soll nach einem Update gesucht werden?";
            updatePage.Buttons.Add(TaskDialogButton.OK);
            updatePage.Buttons.Add(TaskDialogButton.Cancel);
            updatePage.AllowCancel = true;
            updatePage.SizeToContent = true;
            updatePage.RadioButtons.Add(everyDayOption);
            updatePage.RadioButtons.Add(everyWeekOption);
            updatePage.RadioButtons.Add(oncePerMonthOption);
            updatePage.RadioButtons.Add(neverOption);

            // Maps the stored index to a radio button: 1 is weekly, 2 is monthly, 3 is never. Any
            // other value, including 0, selects daily.
            switch (_settings.UpdateIndex)
            {
                case 1:
                    everyWeekOption.Checked = true;
                    break;
                case 2:
                    oncePerMonthOption.Checked = true;
                    break;
                case 3:
                    neverOption.Checked = true;
                    break;
                default:
                    everyDayOption.Checked = true;
                    break;
            }

            // Created fires when the progress page is shown, so the fetch runs while the marquee
            // spins. The cancellation source is not passed to the fetch; cancelling only makes the
            // continuation below drop the result.
            progressPage.Created += async (s, args) =>
            {
                try
                {
                    var (latestVersion, releaseDate) = await Utils.GetLatestVersionInfoAsync();

                    // After Skip, the result is dropped: no button refresh and no footnote.
                    if (hasNavigated || cts.IsCancellationRequested) return;

                    // This also runs if the dialog was closed with Cancel before the lookup
                    // returned, because that path neither navigates nor cancels.
                    RefreshUpdateUI(latestVersion, releaseDate);

                    string footnoteText = "";
                    if (latestVersion != null)
                    {
                        Version appVersion = Assembly.GetExecutingAssembly().GetName().Version ?? new(1, 0, 0);
                        if (latestVersion > appVersion)
                            footnoteText = $"Update verfügbar: v{latestVersion} vom {releaseDate}\nBeachte den Download-Button in der Statuszeile rechts unten!";
                        else
                            footnoteText = $"Status: Aktuell\nInstalliert: {appVersion.ToString(3)}\nVerfügbar: {latestVersion}\nDatum: {releaseDate}";
                    }
                    else
                    {
                        footnoteText = "Der Update-Server konnte nicht erreicht werden.";
                    }

                    updatePage.Footnote = new TaskDialogFootnote(footnoteText);

                    // BoundDialog is null once the dialog has closed, which prevents navigating a
                    // dialog that no longer exists.
                    if (!hasNavigated && progressPage.BoundDialog != null)
                    {
                        hasNavigated = true;
                        progressPage.Navigate(updatePage);
                    }
                }
                catch (OperationCanceledException)
                {
                    // Silent cancel
                }
            };

            // ShowDialog blocks until the dialog closes and returns the button that closed it. OK
            // exists only on updatePage, so a closed progress page never saves.
            TaskDialogButton result = TaskDialog.ShowDialog(this, progressPage, TaskDialogStartupLocation.CenterOwner);

            if (result == TaskDialogButton.OK)
            {
                // Turns the checked radio button back into the index used above: daily 0, weekly
                // 1, monthly 2, anything else 3.
                _settings.UpdateIndex = everyDayOption.Checked ? 0 : everyWeekOption.Checked ? 1 : oncePerMonthOption.Checked ? 2 : 3;
                SettingsManager.Save(_settings, _settingsPath);
            }
        }

        /// <summary>
        /// This method shows or hides the status-bar download button from a version lookup result.
        /// A null latestVersion means the server could not be reached; then no setting changes, so
        /// the next due check tries again.
        /// </summary>
        private void RefreshUpdateUI(Version latestVersion, string releaseDate)
        {
            // Falls back to 1.0 when the assembly reports no version.
            Version appVersion = Assembly.GetExecutingAssembly().GetName().Version ?? new(1, 0);

            if (latestVersion != null)
            {
                if (latestVersion > appVersion)
                {
                    btnUpdateAvailable.Visible = true;
                    btnUpdateAvailable.ToolTipText = $"Update verfügbar: v{latestVersion} vom {releaseDate}";
                }
                else
                {
                    btnUpdateAvailable.Visible = false;
                    // The last-check time is saved only when the installed version is current. An
                    // available update leaves it unchanged, so a later due check finds the update
                    // again.
                    _settings.LastUpdateCheck = DateTime.Now;
                    SettingsManager.Save(_settings, _settingsPath);
                }
            }
        }

        /// <summary>
        /// Opens the fixed download page link with the form handle as owner.
        /// </summary>
        private void BtnUpdateAvailable_ButtonClick(object sender, EventArgs e)
        {
            string url = "https://www.vendor-site.example/address/";
            if (!string.IsNullOrEmpty(url))
            {
                Utils.StartLink(Handle, url);
            }
        }

        /// <summary>
        /// Disposes the designer component container only for explicit disposal, not from a
        /// finalizer, then lets the Form base release the window and its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

    }
}
