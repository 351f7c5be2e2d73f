/*
 * Code for the main form's appearance and start-up. It assigns resource images to menus, toolbar
 * buttons and context menus, and paints two custom borders. It also prepares the edit controls
 * when the form loads, then runs an ordered start-up sequence once the form is shown. Load sets
 * the splitter position from settings first, because the status label and search box widths are
 * both computed from SplitterDistance and recomputed on every resize. Shown checks for updates,
 * opens a database file, runs the birthday reminder and the Google contacts load, and finally
 * closes the splash screen and optionally hides to the tray.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Adressen.cls;
using static Adressen.cls.Utils;

namespace Adressen
{
    public partial class FrmAdressen
    {
        /// <summary>
        /// defined icons to menuitems
        /// </summary>
        private void ApplyMenuImages()
        {
            // Each assignment is independent, so the order of these lines does not matter; a
            // renamed resource or menu item shows up here as a compile error.
            newDBToolStripMenuItem.Image = Properties.Resources.database16;
            openToolStripMenuItem.Image = Properties.Resources.address_book16;
            recentToolStripMenuItem.Image = Properties.Resources.Datalist_16x;
            googleToolStripMenuItem.Image = Properties.Resources.address_book_blue16;
            importToolStripMenuItem.Image = Properties.Resources.import16;
            saveSelectionToolStripMenuItem.Image = Properties.Resources.SaveTable16;
            exportToolStripMenuItem.Image = Properties.Resources.export_csv16;
            printToolStripMenuItem.Image = Properties.Resources.printarrow16;
            googlebackupToolStripMenuItem.Image = Properties.Resources.SaveWebPage16;
            exitToolStripMenuItem.Image = Properties.Resources.exit16;
            clipboardTSMenuItem.Image = Properties.Resources.clipboard_plus16;
            newToolStripMenuItem.Image = Properties.Resources.add_contact16;
            duplicateToolStripMenuItem.Image = Properties.Resources.copy_contact16;
            deleteToolStripMenuItem.Image = Properties.Resources.delete_contact16;
            hideToolStripMenuItem.Image = Properties.Resources.HideMember16;
            copyToOtherDGVTSMenuItem.Image = Properties.Resources.CopyOther16;
            globalSearchToolStripMenuItem.Image = Properties.Resources.Search_16;
            rejectChangesToolStripMenuItem.Image = Properties.Resources.Reject16;
            vcardImportToolStripMenuItem.Image = Properties.Resources.Import_16x;
            vcardExportToolStripMenuItem.Image = Properties.Resources.Export_16x;
            wordToolStripMenuItem.Image = Properties.Resources.word16;
            envelopeToolStripMenuItem.Image = Properties.Resources.envelope16;
            serienbriefToolStripMenuItem.Image = Properties.Resources.document_stack16;
            printSingleToolStripMenuItem.Image = Properties.Resources.printer16;
            mailWriteToolStripMenuItem.Image = Properties.Resources.mail16;
            columnSelectToolStripMenuItem.Image = Properties.Resources.select_column16;
            columnWidthsResetToolStripMenuItem.Image = Properties.Resources.width16;
            splitterAutomaticToolStripMenuItem.Image = Properties.Resources.splitter16x;
            groupFilterToolStripMenuItem.Image = Properties.Resources.checkBoxGroup16;
            manageGroupsToolStripMenuItem.Image = Properties.Resources.GroupOfUsers16x;
            adressenMitBriefToolStripMenuItem.Image = Properties.Resources.inboxdoc16;
            adressenOhneBriefToolStripMenuItem.Image = Properties.Resources.inbox_minus16;
            photoPlusFilterToolStripMenuItem.Image = Properties.Resources.image_plus16;
            photoMinusFilterToolStripMenuItem.Image = Properties.Resources.image_minus16;
            mailPlusFilterToolStripMenuItem.Image = Properties.Resources.mail_plus16;
            mailMinusFilterToolStripMenuItem.Image = Properties.Resources.mail_minus16;
            telephonePlusFilterToolStripMenuItem.Image = Properties.Resources.telephone_plus16;
            telephoneMinusFilterToolStripMenuItem.Image = Properties.Resources.telephone_minus16;
            mobilePlusFilterToolStripMenuItem.Image = Properties.Resources.mobile_plus16;
            mobileMinusFilterToolStripMenuItem.Image = Properties.Resources.mobile_minus16;
            faxPlusFilterToolStripMenuItem.Image = Properties.Resources.blueprintPlus;
            faxMinusFilterToolStripMenuItem.Image = Properties.Resources.blueprintMinus;
            companyPlusFilterToolStripMenuItem.Image = Properties.Resources.bank_plus16;
            companyMinusFilterToolStripMenuItem.Image = Properties.Resources.bank_minus16;
            addressCompletePlusToolStripMenuItem.Image = Properties.Resources.zone_plus16;
            addressCompleteMinusToolStripMenuItem.Image = Properties.Resources.zone_minus16;
            internetPlusToolStripMenuItem.Image = Properties.Resources.globe_plus16;
            internetMinusToolStripMenuItem.Image = Properties.Resources.globe_minus16;
            datePlusFilterMenuItem.Image = Properties.Resources.date_plus;
            dateMinusFilterMenuItem.Image = Properties.Resources.date_minus;
            todayModifiedToolStripMenuItem.Image = Properties.Resources.EditInformation16;
            modifiedLast7DaysToolStripMenuItem.Image = Properties.Resources.calendarselectweek16;
            modifiedLast30DaysToolStripMenuItem.Image = Properties.Resources.calendarselectmonth16;
            findDuplicatesToolStripMenuItem.Image = Properties.Resources.control_double16;
            orphanedDocumentsToolStripMenuItem.Image = Properties.Resources.DocumentExclamation16;
            birthdaysToolStripMenuItem.Image = Properties.Resources.FavoriteStar16;
            optionsToolStripMenuItem.Image = Properties.Resources.options16;
            authentMenuItem.Image = Properties.Resources.delete16;
            browserPeopleMenuItem.Image = Properties.Resources.google_people16;
            wordHelpToolStripMenuItem.Image = Properties.Resources.wordhelp16;
            helpdokuTSMenuItem.Image = Properties.Resources.F1Help_16;
            termsofuseToolStripMenuItem.Image = Properties.Resources.clipboard_text16;
            privacypolicyToolStripMenuItem.Image = Properties.Resources.Shield_16;
            licenseTxtToolStripMenuItem.Image = Properties.Resources.script_text_16;
            updateCheckToolStripMenuItem.Image = Properties.Resources.RunUpdate16;
            websiteToolStripMenuItem.Image = Properties.Resources.Web_16;
            pWAToolStripMenuItem.Image = Properties.Resources.mobilephone16;
            githubToolStripMenuItem.Image = Properties.Resources.git_16;
            aboutToolStripMenuItem.Image = Properties.Resources.info16;
            // ToolStripButtons
            openTSButton.Image = Properties.Resources.address_book;
            googleTSButton.Image = Properties.Resources.address_book_blue;
            saveTSButton.Image = Properties.Resources.SaveHL;
            searchTSButton.Image = Properties.Resources.search_24;
            newTSButton.Image = Properties.Resources.add_contact;
            copyTSButton.Image = Properties.Resources.copy_contact;
            deleteTSButton.Image = Properties.Resources.delete_address24;
            clipboardTSButton.Image = Properties.Resources.ClipBoard24;
            wordTSButton.Image = Properties.Resources.word24;
            envelopeTSButton.Image = Properties.Resources.envelope24;
            dokuPlusTSButton.Image = Properties.Resources.plus_blue_24;
            dokuMinusTSButton.Image = Properties.Resources.minus_blue_24;
            dokuShowTSButton.Image = Properties.Resources.UpArrow_Blue_24;
            min2TrayTSButton.Image = Properties.Resources.DownArrowGreen24;
            // contextmenu Picturebox
            copyToolStripMenuItem.Image = Properties.Resources.copy_contact16;
            pasteToolStripMenuItem.Image = Properties.Resources.clipboard_image16;
            // contextmenu DGV
            newTSMenuItem.Image = Properties.Resources.add_contact16;
            dupTSMenuItem.Image = Properties.Resources.copy_contact16;
            delTSMenuItem.Image = Properties.Resources.delete_contact16;
            clipTSMenuItem.Image = Properties.Resources.clipboard_plus16;
            copyCellToolStripMenuItem.Image = Properties.Resources.mouse_plus16;
            copy2OtherDGVMenuItem.Image = Properties.Resources.CopyOther16;
            wordTSMenuItem.Image = Properties.Resources.word16;
            envelopeTSMenuItem.Image = Properties.Resources.envelope16;
            // contextmenu TrayIcon
            openTrayMenuItem.Image = Properties.Resources.UpArrowGreen16;
            exitTrayMenuItem.Image = Properties.Resources.exit16;
            // toolstripbtn
            addPictboxToolStripButton.Image = Properties.Resources.plus_white16;
            delPictboxToolStripButton.Image = Properties.Resources.minus_white16;
            btnUpdateAvailable.Image = Properties.Resources.RunUpdate16;
            tsBtnFritzMonitor.Image = Properties.Resources.telephoneOff16;
            btnEditContact.Image = Properties.Resources.contacts_24;
            btnCalendar.Image = Properties.Resources.calendar_small16;
            btnResetDate.Image = Properties.Resources.delete12;
            searchPictureBox.Image = Properties.Resources.Search_16;
            // ErrorImage and InitialImage get the same icon, so the picture box shows the search
            // glyph even while an image loads or if loading fails.
            searchPictureBox.ErrorImage = Properties.Resources.Search_16;
            searchPictureBox.InitialImage = Properties.Resources.Search_16;
        }

        /// <summary>
        /// Painting a rounded rectangle around the min2TrayTSButton
        /// </summary>
        private void Min2TrayTSButton_Paint(object sender, PaintEventArgs e)
        {
            // The pattern match casts and guards in one step; the Owner is required because its
            // BackColor fills the corners, so without an owner nothing custom is drawn.
            if (!(sender is ToolStripButton button) || button.Owner == null)
                return;

            // Verbesserte Anti-Aliasing-Einstellungen
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            // full covers the whole button, while borderRect is one pixel smaller so a 1-pixel pen
            // on the path stays inside the button; for a 24x24 button the outline runs from 0 to
            // 23.
            var full = new Rectangle(0, 0, button.Width, button.Height);
            var borderRect = new Rectangle(0, 0, button.Width - 1, button.Height - 1);

            int radius = 4; // Etwas größerer Radius für weichere Ecken

            using (var borderPath = GetRoundedRectanglePath(borderRect, radius))
            {
                // The region is the whole button minus the rounded path, which leaves only the
                // four corner slivers; filling them with the strip's background makes the square
                // button background look rounded.
                using (var outer = new Region(full))
                {
                    outer.Exclude(borderPath);
                    using (var background = new SolidBrush(button.Owner.BackColor))
                        e.Graphics.FillRegion(background, outer);
                }

                // The outline is drawn after the corner fill so the fill cannot cover it.
                using (var pen = new Pen(Color.DarkGray, 1))
                    e.Graphics.DrawPath(pen, borderPath);
            }
        }
        #region form_events
        /// <summary>
        /// Max lengths and fonts are applied before the form is shown; the splitter distance must
        /// be set before UpdateStatusLabelWidth, which derives the label width from it.
        /// </summary>
        private void FrmAdressen_Load(object sender, EventArgs e)
        {
            // Anwenden der Feldlänge der entsprechenden class auf die textboxen
            addressTabPage.ApplyMaxLengthFromEntity<cls.Adresse>();
            contactTabPage.ApplyMaxLengthFromEntity<cls.Contact>();
            ApplyEditControlsFont();
            ApplyFileWatcherSettings();
            // Set splitter distance
            splitContainer.SplitterDistance = _settings.SplitterPosition;
            UpdateStatusLabelWidth();
            InitFritzMonitor();
        }

        /// <summary>
        /// An event handler, hence async void; the try/finally makes sure the wait cursor, the
        /// splash screen and the tray hiding are handled even if a step throws.
        /// </summary>
        private async void FrmAdressen_Shown(object sender, EventArgs e)
        {
            UseWaitCursor = true;
            // putting the focus on the searchbar
            searchTSTextBox.TextBox.Focus();

            try
            {
                // async check for app updates silently
                if (IsUpdateCheckDue(_settings.UpdateIndex, _settings.LastUpdateCheck))
                {
                    // The update lookup runs only when IsUpdateCheckDue accepts the stored
                    // interval index and last check time, and its result goes straight to
                    // RefreshUpdateUI.
                    var (version, url) = await GetLatestVersionInfoAsync(default);
                    RefreshUpdateUI(version, url);
                }

                // A path given on the command line wins; otherwise, with ReloadRecent on, the
                // first entry of RecentFiles is used, or an empty string if the list is empty.
                if (!databaseFromArgs && _settings.ReloadRecent)
                {
                    _databaseFilePath = _settings.RecentFiles.Count > 0 ? _settings.RecentFiles[0] : string.Empty;
                }

                // The short pause before setting Opacity to 1 gives the form time to paint before
                // the database connection starts.
                await Task.Delay(100);   // delay to display Form
                Opacity = 1;
                // mit Adresse wurde diese als Parameter mitgegeben oder wenn lt. Einstellung die zuletzt verwendete
                // Datei standardmäßig soll
                if ((_settings.ReloadRecent || databaseFromArgs) && !string.IsNullOrEmpty(_databaseFilePath))
                {
                    // Connects to the path chosen above when ReloadRecent is on or the path came
                    // from the arguments, and the path is not empty.
                    await ConnectSQLDatabaseAsync(_databaseFilePath);
                }
                else
                {
                    // verwende nicht die letzte aber noch --noauto und standard datafile ist gesetzt
                    if (!_settings.ReloadRecent && !_settings.NoAutoload && !string.IsNullOrEmpty(_settings.StandardFile))
                    {
                        // StandardFile is used only when ReloadRecent and NoAutoload are both off
                        // and StandardFile is set. If ReloadRecent is on but RecentFiles is empty,
                        // the path is empty, this branch's condition fails too, and no database is
                        // opened.
                        await ConnectSQLDatabaseAsync(_settings.StandardFile);
                    }
                }

                // The local birthday reminder, as the Google load shows the contacts' one.
                if (_context != null && !_startMinToTray) ShowBirthdayReminder();

                // Google-Kontakte sollen autmatisch geladen werden
                if (_settings.ContactsAutoload)
                {
                    // Runs whether or not a local database was opened; it is awaited, so the
                    // splash screen stays up until the contacts have loaded.
                    await LoadAndDisplayGoogleContactsAsync();
                }
            }
            finally
            {
                // Recomputed here because loading may have changed the status strip's layout; the
                // splash screen is closed and disposed at the end of start-up.
                UpdateStatusLabelWidth();
                UseWaitCursor = false;
                if (_splashScreen != null)
                {
                    _splashScreen.Close();
                    _splashScreen.Dispose();
                }

                if (_startMinToTray)
                {
                    // Hiding to the tray comes last so that all loading has finished first;
                    // clearing the flag means the start-minimized behaviour applies only to this
                    // first show.
                    HideToTray();
                    _startMinToTray = false;
                }
            }
        }

        /// <summary>
        /// Adjusts the width of the status label to the splitter distance.
        /// </summary>
        private void UpdateStatusLabelWidth()
        {
            // Math.Max keeps the width from going negative: a splitter at 300 with a 10-pixel
            // separator gives 290, and a splitter at 5 gives 0 instead of -5.
            toolStripStatusLabel.Width = Math.Max(0, splitContainer.SplitterDistance - sepTSStatusLabel.Width);
        }

        private void UpdateSearchBoxWidth()
        {
            // The save button shows its text only when the left pane is wider than 500 pixels;
            // otherwise it shows just the icon.
            saveTSButton.DisplayStyle =
                (splitContainer.SplitterDistance > 500) ? ToolStripItemDisplayStyle.ImageAndText : ToolStripItemDisplayStyle.Image;
            // The search box starts after toolStripSeparator2 plus its own left margin; for
            // example, a right edge of 200 and a margin of 2 give 202.
            int searchBoxLeft = toolStripSeparator2.Bounds.Right + searchTSTextBox.Margin.Left;
            // The clear label's space counts only while it is visible; for example, a width of 16
            // plus 4 of horizontal margin reserves 20.
            int clearLabelWidth = tsClearLabel.Visible ? tsClearLabel.Width + tsClearLabel.Margin.Horizontal : 0;
            // With the splitter at 600 and a 24-pixel search button: 600 - 202 - 20 - 24 - 1 =
            // 353. The final 1 leaves a pixel of spacing.
            int availableWidth = splitContainer.SplitterDistance - searchBoxLeft - clearLabelWidth - searchTSButton.Width - 1;
            // Never narrower than 50 pixels, even when the left pane is too small to fit it.
            searchTSTextBox.Width = Math.Max(50, availableWidth);
        }
        /// <summary>
        /// Handles the Resize event of the Adressen form.
        /// </summary>
        private void FrmAdressen_Resize(object sender, EventArgs e)
        {
            // Both widths depend on the splitter distance, so they are refreshed together.
            UpdateStatusLabelWidth();
            UpdateSearchBoxWidth();
        }


        #endregion
        #region menu_events
        #region menu_view
        /// <summary>
        /// displays the statusbar (menu) below the datagrid
        /// </summary>
        private void StatusbarToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The chained assignment flips the menu item's check mark and copies the new state to
            // the status strip's visibility in one step.
            statusStrip.Visible = statusbarToolStripMenuItem.Checked = !statusbarToolStripMenuItem.Checked;
        }

        /// <summary>
        /// Applies the configured color scheme to the strips, menu items and layout table
        /// </summary>
        private void SetColorScheme()
        {
            // Only "blue", "pale" and "dark" are recognised; any other value, including null,
            // falls through to the default system colors.
            string selectedScheme = _settings.ColorScheme;
            var (back, fore) = selectedScheme switch
            {
                "blue" => (SystemColors.GradientInactiveCaption, SystemColors.ControlText),
                "pale" => (SystemColors.ControlLightLight, SystemColors.ControlText),
                "dark" => (SystemColors.ControlDark, SystemColors.HighlightText),
                _ => (SystemColors.Control, SystemColors.ControlText)
            };
            // The menu, tool and status strips share the same back and fore color pair.
            menuStrip.BackColor          = back;
            menuStrip.ForeColor          = fore;
            toolStrip.BackColor          = back;
            toolStrip.ForeColor          = fore;
            statusStrip.BackColor        = back;
            statusStrip.ForeColor        = fore;
            // Layout table
            tableLayoutPanel.BackColor = selectedScheme switch
            {
                "blue" => SystemColors.InactiveBorder,
                "pale" => SystemColors.ControlLightLight,
                "dark" => SystemColors.Control,
                _ => SystemColors.ButtonFace
            };
            // The five top-level menu items are given the scheme's fore color directly, in
            // addition to the strips.
            fileToolStripMenuItem.ForeColor = editToolStripMenuItem.ForeColor = viewToolStripMenuItem.ForeColor
                = extraToolStripMenuItem.ForeColor = helpToolStripMenuItem.ForeColor = fore;
        }
        /// <summary>
        /// Applies the configured font from AppSettings to controls on tabPages that use Segoe UI
        /// </summary>
        private void ApplyEditControlsFont()
        {   // Segoe UI ist nicht mehr durchgängig!
            // Both values come from the settings and are checked before use.
            string fontName = _settings.AppFontName;
            float fontSize = _settings.AppFontSize;    // 9 - 12pt
            // Validate settings are not null/empty
            if (string.IsNullOrWhiteSpace(fontName)) fontName = "Segoe UI";
            // A size outside 9 to 12 points is replaced by 10; for example, 14 or 8.5 become 10,
            // while 11 is kept.
            if (fontSize < 9 || fontSize > 12) fontSize = 10;

            try
            {
                // limiting to max 12pt
                var font = new Font(fontName, fontSize, FontStyle.Regular, GraphicsUnit.Point);
                addressDGV.DefaultCellStyle.Font = font;
                contactDGV.DefaultCellStyle.Font = font;
                // Apply to the text boxes of the layout table
                foreach (Control control in tableLayoutPanel.Controls.OfType<Control>())
                {   // nur textboxen sollen Segoe UI sein
                    if (control is cls.PaddedTextBox || control is cls.PaddedMaskedTextBox)
                        control.Font = font;
                }
                // Apply to standalone notes box
                tbNotizen.Font = font;
                // Apply to masked textbox in address tab
                maskedTextBox.Font = font;
            }
            catch (Exception)
            {
                // continue with default fonts
            }
        }

        /// <summary>
        /// Adds a border around the clear label in the toolstrip
        /// </summary>
        private void ToolStrip_Paint(object sender, PaintEventArgs e)
        {
            // The border is drawn only while the clear label is visible, matching the width
            // reserved for it in UpdateSearchBoxWidth.
            if (tsClearLabel != null && tsClearLabel.Visible)
            {
                // Get the bounds of the border
                var rect = new Rectangle(tsClearLabel.Bounds.Location.X - 2, tsClearLabel.Bounds.Location.Y + 2,
                          tsClearLabel.Width + 1, tsClearLabel.Height - 4);
                // Draw a rectangle border around the clearLabel.
                e.Graphics.DrawRectangle(Pens.Black, rect);
            }
        }
        #endregion
        #endregion
    }
}
