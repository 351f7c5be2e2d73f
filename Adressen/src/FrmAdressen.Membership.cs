using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Adressen.cls;
using Adressen.frm;
using Microsoft.EntityFrameworkCore;

namespace Adressen
{
    public partial class FrmAdressen
    {
        private void TagButton_Click(object sender, EventArgs e)
        {
            string newMembershipName = tagComboBox.Text.Trim();
            if (string.IsNullOrEmpty(newMembershipName))
                return;

            // A lone asterisk is stored as the star symbol. ManageGroupsToolStripMenuItem_Click
            // skips that name, so the star group cannot be renamed or deleted there.
            if (newMembershipName == "*")
                newMembershipName = "★";

            if (tabControl.SelectedTab == contactTabPage)
            {
                // A tag already on the contact is ignored. The contact branch needs no database
                // work: it updates the lists, rebuilds the combo box, and copies the list back
                // onto the contact.
                if (curContactMemberships.Contains(newMembershipName))
                    return;

                curContactMemberships.Add(newMembershipName);
                allContactMemberships.Add(newMembershipName);

                UpdateMembershipTags();
                UpdateTagComboBoxDataSource();
                UpdateCurrentContactMemberships();
                UpdateSaveButton();
            }
            else if (tabControl.SelectedTab == addressTabPage)
            {
                if (addressBSource.Current is Adresse ad && _context != null)
                {
                    // The duplicate check ignores case. The text is selected and left in the box
                    // so the user can correct it.
                    if (ad.Gruppen.Any(g => g.Name.Equals(newMembershipName, StringComparison.OrdinalIgnoreCase)))
                    {
                        tagComboBox.SelectAll();
                        tagComboBox.Focus();
                        return;
                    }

                    // The context's Local cache is searched first, so a group created earlier in
                    // this session but not yet saved is reused rather than added twice. Only if no
                    // cached group matches is the database queried.
                    var group = _context?.Gruppen.Local.FirstOrDefault(g => g.Name.Equals(newMembershipName, StringComparison.OrdinalIgnoreCase))
                            ?? _context?.Gruppen.FirstOrDefault(g => g.Name == newMembershipName);

                    if (group == null)
                    {
                        group = new Gruppe { Name = newMembershipName };
                        _context?.Gruppen.Add(group);
                        // The global list grows only when a new Gruppe entity is created, never
                        // when an existing group is attached.
                        allAddressMemberships.Add(newMembershipName);
                    }

                    ad.Gruppen.Add(group);
                    curAddressMemberships.Add(newMembershipName);

                    UpdateMembershipTags();
                    UpdateTagComboBoxDataSource();

                    // Refreshes the controls bound to the current address so they show the added
                    // group.
                    addressBSource.ResetCurrentItem();
                    UpdateSaveButton();
                }
            }
        }

        private void UpdateCurrentContactMemberships()
        {
            // Writes only when the contact tab is active. It assigns a copy, so later edits to
            // curContactMemberships do not alter the contact until this runs again.
            if (tabControl.SelectedTab == contactTabPage && contactBSource.Current is Contact contact)
            {
                contact.GroupNames = curContactMemberships.ToList();
            }
        }

        private void UpdateTagComboBoxDataSource()
        {
            // Offers every known group the current record lacks, compared without case. Example:
            // all {Familie, Arbeit, ★} minus current {arbeit} leaves {Familie, ★}.
            string[] availableGroups = tabControl.SelectedTab == contactTabPage
                ? allContactMemberships.Except(curContactMemberships, StringComparer.OrdinalIgnoreCase).ToArray()
                : allAddressMemberships.Except(curAddressMemberships, StringComparer.OrdinalIgnoreCase).ToArray();

            // WinForms does not allow Items to be changed while a DataSource is set, so the
            // binding is cleared before Items.Clear.
            tagComboBox.DataSource = null;
            tagComboBox.Items.Clear();
            if (availableGroups.Length > 0)
                tagComboBox.Items.AddRange(availableGroups);

            // If the text changes here, TagComboBox_TextChanged fires and disables the apply
            // button.
            tagComboBox.Text = string.Empty;

            (tagComboBox.AutoCompleteCustomSource ??= new AutoCompleteStringCollection()).Clear();
            if (availableGroups.Length > 0)
                tagComboBox.AutoCompleteCustomSource.AddRange(availableGroups);
            tagComboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend;
            tagComboBox.AutoCompleteSource = AutoCompleteSource.CustomSource;
        }


        private void TagComboBox_Enter(object sender, EventArgs e)
        {
            // Highlights the box while it has focus, with a dark yellow in dark mode and light
            // yellow otherwise. TagComboBox_Leave restores the normal colours.
            tagComboBox.BackColor = _isDarkMode ? System.Drawing.Color.FromArgb(80, 80, 0) : System.Drawing.Color.LightYellow;
            tagComboBox.ForeColor = _isDarkMode ? System.Drawing.Color.White : System.Drawing.Color.Black;
        }
        private void TagComboBox_Leave(object sender, EventArgs e)
        {
            tagComboBox.BackColor = _isDarkMode ? System.Drawing.Color.FromArgb(45, 45, 45) : System.Drawing.Color.White;
            tagComboBox.ForeColor = _isDarkMode ? System.Drawing.Color.White : System.Drawing.Color.Black;
        }

        private void TagComboBox_TextChanged(object sender, EventArgs e)
        {
            // Text made only of whitespace counts as empty, matching the Trim check in
            // TagButton_Click.
            tagButton.Enabled = !string.IsNullOrWhiteSpace(tagComboBox.Text);

            if (tagButton.Enabled)
            {
                tagButton.BackColor = SystemColors.MenuBar;
                tagButton.ForeColor = System.Drawing.Color.Black;
                tagButton.Text = "Übernehmen";
            }
            else
            {
                tagButton.BackColor = SystemColors.InactiveBorder;
                tagButton.ForeColor = System.Drawing.Color.Gray;
                tagButton.Text = string.Empty;
            }
        }

        private void TagComboBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Closes an open drop-down as soon as a letter key is pressed.
            if (tagComboBox.DroppedDown && e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z)
            {
                tagComboBox.DroppedDown = false;
            }

            if (e.KeyCode == Keys.Enter)
            {
                // Enter applies the tag when there is text; with no text it moves focus to the
                // notes box. SuppressKeyPress stops the key from being passed on to the combo box.
                if (tagButton.Enabled)
                    TagButton_Click(tagButton, EventArgs.Empty);
                else
                    tbNotizen.Focus();

                e.SuppressKeyPress = true;
            }
        }

        private async void ManageGroupsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (tabControl.SelectedTab == addressTabPage)
            {
                if (_context == null) return;

                // The dialog receives each group name with the number of addresses attached to it
                // in the local cache.
                var gruppenDict = _context.Gruppen.Local.ToDictionary(g => g.Name, g => g.Adressen.Count);
                using var frm = new FrmGroupsEdit(gruppenDict);
                if (frm.ShowDialog(this) != DialogResult.OK) return;
                {

                    // Keeps only renamed entries and entries with an empty new name, which means
                    // delete. Example: {Familie→Familie, Verein→Club, Alt→""} keeps Verein and
                    // Alt.
                    var groupChanges = frm.GroupNameMap
                        .Where(kvp => (kvp.Key != kvp.Value || string.IsNullOrEmpty(kvp.Value)))
                        .ToDictionary(kvp => kvp.Key, kvp => kvp.Value);

                    if (groupChanges.Count == 0) return;

                    bool changesMade = false;
                    bool activeAddressAffected = false;

                    foreach (var change in groupChanges)
                    {
                        string oldName = change.Key;
                        string newName = change.Value;

                        if (oldName == "★") continue;

                        // Names from the dialog are matched to cached entities without case. A
                        // name with no cached entity is skipped.
                        var groupEntity = _context.Gruppen.Local.FirstOrDefault(g =>
                            g.Name.Equals(oldName, StringComparison.OrdinalIgnoreCase));

                        if (groupEntity == null) continue;

                        if (string.IsNullOrWhiteSpace(newName))
                        {
                            // Removal and renaming only change tracked entities, and nothing is
                            // written here. UpdateSaveButton runs afterwards so the changes can be
                            // saved.
                            _context.Gruppen.Remove(groupEntity);
                            allAddressMemberships.Remove(oldName);

                            var activeMatch = curAddressMemberships.FirstOrDefault(g =>
                                g.Equals(oldName, StringComparison.OrdinalIgnoreCase));
                            if (activeMatch != null)
                            {
                                curAddressMemberships.Remove(activeMatch);
                                activeAddressAffected = true;
                            }
                            changesMade = true;
                        }
                        else
                        {
                            groupEntity.Name = newName;

                            // Rename swaps the name in the global list. If the current address has
                            // the group, its entry is swapped too.
                            allAddressMemberships.Remove(oldName);
                            allAddressMemberships.Add(newName);

                            var activeMatch = curAddressMemberships.FirstOrDefault(g =>
                                g.Equals(oldName, StringComparison.OrdinalIgnoreCase));
                            if (activeMatch != null)
                            {
                                curAddressMemberships.Remove(activeMatch);
                                curAddressMemberships.Add(newName);
                                activeAddressAffected = true;
                            }
                            changesMade = true;
                        }
                    }

                    if (changesMade)
                    {
                        UpdateSaveButton();
                        // Passing false tells the binding source that only values changed, not the
                        // list's structure. This refreshes displayed group names for all rows.
                        addressBSource.ResetBindings(false);
                        UpdateTagComboBoxDataSource();

                        // The current record's tag display is redrawn only when one of its own
                        // groups was renamed or removed.
                        if (activeAddressAffected)
                        {
                            UpdateMembershipTags();
                        }
                    }
                }
            }
            else if (tabControl.SelectedTab == contactTabPage)
            {
                // Counts are keyed without case and seeded with zero, so known groups without
                // members still appear in the dialog.
                var visibleCounts = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
                foreach (var name in allContactMemberships)
                    visibleCounts[name] = 0;

                if (_allGoogleContacts != null)
                {
                    foreach (var c in _allGoogleContacts)
                    {
                        foreach (var name in c.GroupNames)
                        {
                            if (visibleCounts.TryGetValue(name, out var cnt))
                                visibleCounts[name] = cnt + 1;
                            else
                                visibleCounts[name] = 1;
                        }
                    }
                }

                using var frm = new FrmGroupsEdit(visibleCounts);
                if (frm.ShowDialog(this) != DialogResult.OK) return;

                // The Google changes run under a progress dialog. Its cancellation token is passed
                // on and checked once per change in ProcessGoogleGroupChangesAsync.
                await Utils.RunWithProgressDialogAsync(this, "Google-Gruppen", "Änderungen werden synchronisiert…", async token =>
                {
                    await ProcessGoogleGroupChangesAsync(frm.GroupNameMap, token);
                });
            }
        }
        /// <summary>
        /// Applies the dialog's deletions to Google. For each one it deletes the contact group
        /// remotely, then removes the name from the local dictionaries and lists, from every loaded
        /// contact, and from the saved contact snapshot.
        /// </summary>
        private async Task ProcessGoogleGroupChangesAsync(Dictionary<string, string> groupChanges, System.Threading.CancellationToken token)
        {
            var actualChanges = groupChanges
                .Where(kvp => (kvp.Key != kvp.Value || string.IsNullOrEmpty(kvp.Value)))
                .ToDictionary(kvp => kvp.Key, kvp => kvp.Value);

            if (actualChanges.Count == 0) return;

            bool contactsNeedRefresh = false;
            bool activeContactAffected = false;

            foreach (var change in actualChanges)
            {
                token.ThrowIfCancellationRequested();

                string oldName = change.Key;
                string newName = change.Value;

                // contactGroupsDict maps resource names to display names. If no display name
                // matches, FirstOrDefault returns a default pair with a null key, which the next
                // check skips.
                var dictEntry = contactGroupsDict
                    .FirstOrDefault(x => x.Value.Equals(oldName, StringComparison.OrdinalIgnoreCase));

                string resourceName = dictEntry.Key;

                if (string.IsNullOrEmpty(resourceName)) continue;

                var manager = new GooglePeopleManager(secretPath, tokenDir);
                // Only entries with an empty new name are acted on below. The remote delete comes
                // before the local cleanup.
                if (string.IsNullOrEmpty(newName))
                {
                    await manager.DeleteContactGroupAsync(resourceName, token);
                    contactGroupsDict.Remove(resourceName);
                    allContactMemberships.Remove(oldName);

                    var activeMatch = curContactMemberships.FirstOrDefault(g =>
                        g.Equals(oldName, StringComparison.OrdinalIgnoreCase));
                    if (activeMatch != null)
                    {
                        curContactMemberships.Remove(activeMatch);
                        activeContactAffected = true;
                    }

                    foreach (var c in _allGoogleContacts)
                    {
                        bool contactChanged = false;

                        if (c.GroupNames.Contains(oldName, StringComparer.OrdinalIgnoreCase))
                        {
                            var newGroups = c.GroupNames.ToList();
                            newGroups.RemoveAll(g => g.Equals(oldName, StringComparison.OrdinalIgnoreCase));
                            // A fresh list is assigned to GroupNames rather than edited in place.
                            c.GroupNames = newGroups.ToList();
                            contactChanged = true;
                        }

                        // The raw Google person keeps its own membership entries keyed by group
                        // resource name. The matching entry is removed too, so it agrees with
                        // GroupNames.
                        if (c.RawGooglePerson?.Memberships != null)
                        {
                            var membership = c.RawGooglePerson.Memberships
                                .FirstOrDefault(m => m.ContactGroupMembership?.ContactGroupResourceName == resourceName);

                            if (membership != null)
                            {
                                c.RawGooglePerson.Memberships.Remove(membership);
                                contactChanged = true;
                            }
                        }

                        if (contactChanged)
                            contactsNeedRefresh = true;
                    }

                    // The snapshot is edited the same way as the loaded contacts, so it stays
                    // consistent with them after the group is gone.
                    if (_originalContactSnapshot != null)
                    {
                        if (_originalContactSnapshot.GroupNames.Contains(oldName, StringComparer.OrdinalIgnoreCase))
                        {
                            var newSnapshotGroups = _originalContactSnapshot.GroupNames.ToList();
                            newSnapshotGroups.RemoveAll(g => g.Equals(oldName, StringComparison.OrdinalIgnoreCase));
                            _originalContactSnapshot.GroupNames = newSnapshotGroups.ToList();
                        }

                        if (_originalContactSnapshot.RawGooglePerson?.Memberships != null)
                        {
                            var membership = _originalContactSnapshot.RawGooglePerson.Memberships
                                .FirstOrDefault(m => m.ContactGroupMembership?.ContactGroupResourceName == resourceName);

                            if (membership != null)
                                _originalContactSnapshot.RawGooglePerson.Memberships.Remove(membership);
                        }
                    }
                }
            }

            // The contact list is rebound only if some contact actually lost the group.
            if (contactsNeedRefresh)
                contactBSource.ResetBindings(false);

            UpdateTagComboBoxDataSource();

            if (activeContactAffected)
                UpdateMembershipTags();
        }

        private void FlowLayoutPanel_MouseDoubleClick(object? sender, MouseEventArgs e)
        {
            // Double-clicking the tag panel opens the same group dialog. The sender is not read,
            // so null is passed.
            ManageGroupsToolStripMenuItem_Click(null!, EventArgs.Empty);
        }

        /// <summary>
        /// Shows the placeholder avatar first, with delete disabled, then loads the real photo.
        /// async void: any exception is swallowed by the catch, and the placeholder stays.
        /// </summary>
        private async void ShowPhotoInPictureBox(object? item)
        {
            topAlignZoomPictureBox.Image = Properties.Resources.Avatar150;
            delPictboxToolStripButton.Enabled = false;

            if (item is IContactEntity entity)
            {
                try
                {
                    // Gilt für Adresse: Foto nachladen
                    if (item is Adresse ad && _context != null)
                    {
                        var entry = _context.Entry(ad);
                        // Added entities have no stored row, and Detached ones cannot load
                        // references, so only tracked, persisted addresses load the photo, and
                        // only once.
                        if (entry.State != EntityState.Added && entry.State != EntityState.Detached
                            && !entry.Reference(a => a.Foto!).IsLoaded)
                            entry.Reference(a => a.Foto!).Load(); // EF Core's async queries fail under Mono
                    }

                    Image? photoImage = await entity.GetPhotoAsync();

                    var bindingSource = tabControl.SelectedTab == addressTabPage ? addressBSource : contactBSource;
                    // Selection may change while the photo loads. If the record is no longer
                    // current, the image is disposed and not shown, so a late result cannot
                    // overwrite a newer one.
                    if (bindingSource.Current != item)
                    {
                        photoImage?.Dispose();
                        return;
                    }

                    if (photoImage != null)
                    {
                        topAlignZoomPictureBox.Image = photoImage;
                        delPictboxToolStripButton.Enabled = true;
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Takes ownership of imageToUpload and disposes any earlier pending image. Setting a new
        /// photo cancels a pending delete. LastModified is stored in UTC, while the label shows
        /// local time.
        /// </summary>
        private void SetPendingPhoto(Contact contact, Image imageToUpload, ImageFormat formatToUse)
        {
            _pendingPhotoImage?.Dispose();
            _pendingPhotoImage = imageToUpload;
            _pendingPhotoFormat = formatToUse;
            _pendingPhotoDelete = false;

            contact.LastModified = DateTime.UtcNow;
            labelLastMod.Text = DateTime.Now.ToString("d.M.yyyy HH:mm");
            contact.ResetSearchCache();

            // IndexOf returns -1 when the contact is not in the list; in that case no row is
            // refreshed.
            int index = contactBSource.IndexOf(contact);
            if (index >= 0)
                contactBSource.ResetItem(index);
        }

        private void SetPendingPhotoDelete(Contact contact)
        {
            _pendingPhotoImage?.Dispose();
            _pendingPhotoImage = null;
            _pendingPhotoFormat = null;
            _pendingPhotoDelete = true;

            // The cache entry is removed before PhotoUrl is cleared, because the URL is the key
            // passed for removal.
            Contact.RemoveFromPhotoCache(contact.PhotoUrl);
            contact.PhotoUrl = null;

            contact.LastModified = DateTime.UtcNow;
            labelLastMod.Text = DateTime.Now.ToString("d.M.yyyy HH:mm");
            // Redraws the picture box after the URL is cleared.
            ShowPhotoInPictureBox(contact);
            contact.ResetSearchCache();
        }

        /// <summary>
        /// Drops both a pending upload and a pending delete, disposing the held image.
        /// </summary>
        private void ClearPendingPhoto()
        {
            _pendingPhotoImage?.Dispose();
            _pendingPhotoImage = null;
            _pendingPhotoFormat = null;
            _pendingPhotoDelete = false;
        }

        private void SearchPictureBox_Click(object sender, EventArgs e)
        {
            // With text present, the search icon clears the text. With the box already empty, it
            // moves focus into it.
            if (searchTextBox.Text.Length > 0)
            {
                searchTextBox.Clear();
                return;
            }
            this.ActiveControl = searchTextBox;
        }

        private void ContextPhotoMenu_Opening(object sender, CancelEventArgs e)
        {
            // The placeholder avatar is also an Image, but ShowPhotoInPictureBox leaves delete
            // disabled for it. The delete button's state is what marks a real photo that can be
            // copied.
            bool hasImage = topAlignZoomPictureBox.Image != null && delPictboxToolStripButton.Enabled;
            copyToolStripMenuItem.Enabled = hasImage;
            bool canPaste = Clipboard.ContainsImage();
            bool isAddressTab = tabControl.SelectedTab == addressTabPage && addressBSource.Current != null;
            bool isContactTab = tabControl.SelectedTab == contactTabPage && contactBSource.Current != null;

            // Paste is allowed only when the clipboard holds an image and the active tab has a
            // current record.
            if (isAddressTab || isContactTab)
                pasteToolStripMenuItem.Enabled = canPaste;
            else
                pasteToolStripMenuItem.Enabled = false;
        }
    }
}
