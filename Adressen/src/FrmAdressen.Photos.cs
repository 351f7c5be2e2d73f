using Adressen.cls;
using Adressen.Properties;
using Microsoft.EntityFrameworkCore;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace Adressen
{
	public partial class FrmAdressen : Form
	{
		// =============================================================
		// custom methods
		// =============================================================

		#region CustomMethods

		private void ProcessGoogleContactPhoto(Image rawImage, ImageFormat? rawFormat, Contact targetContact)
		{
			// workingImage is owned here until SetPendingPhoto takes it; finalImageForDisplay is
			// owned until it is handed to the picture box. Every early exit has to dispose
			// whatever is still held.
			Image? workingImage = null;
			Image? finalImageForDisplay = null;
			bool rawWasScaled = false;

			try
			{
				// 1. SCHRITT: Rohdaten auf max. 250px beschränken
				const int MaxGoogleSize = 250;
				if (rawImage.Width > MaxGoogleSize)
				{
					workingImage = Utils.SkaliereBildDaten(rawImage, MaxGoogleSize);
					rawWasScaled = true;
				}
				else
				{
					// The image is cloned so this method never disposes or crops the caller's
					// image. Both callers dispose their own copy afterwards.
					workingImage = (Image)rawImage.Clone();
				}

				// 2. UI LOGIK: Die Radiobutton-Abfrage für extreme Seitenverhältnisse (Bild höher als breit)
				string additionalInfo = string.Empty;
				List<TaskDialogRadioButton> radioButtons = [];
				TaskDialogRadioButton? centerRadio = null, topRadio = null, bottomRadio = null, skipRadio = null;

				// The crop options are offered only for portrait images that are also wider than
				// the preview box. A narrow portrait image therefore goes through uncropped.
				if (workingImage.Height > workingImage.Width && workingImage.Width > this.topAlignZoomPictureBox.Width)
				{
					topRadio = new TaskDialogRadioButton("&Oben priorisieren, nur unten abschneiden");
					centerRadio = new TaskDialogRadioButton("&Mitte priorisieren, oben/unten abschneiden") { Checked = true };
					bottomRadio = new TaskDialogRadioButton("&Unten priorisieren, nur oben abschneiden");
					skipRadio = new TaskDialogRadioButton("&Nicht beschneiden (nicht empfohlen)");

					radioButtons.AddRange([topRadio, centerRadio, bottomRadio, skipRadio]);
					additionalInfo = "\n\nDas Bild ist höher als breit. Google erwartet eine\nquadratische Größe. Wähle eine der Optionen:";
				}

				string overwriteInfo = !string.IsNullOrEmpty(targetContact.PhotoUrl) ? "Das vorhandene Foto wird überschrieben!\n\n" : string.Empty;
				bool isNew = string.IsNullOrEmpty(targetContact.ResourceName);
				// The reduction notice also appears when the width fit but the height exceeds the
				// limit. For example, 200×400 triggers the height reduction in step 4.
				string scaledInfo = rawWasScaled || (workingImage.Height > MaxGoogleSize) ? $"\nDas Bild wird auf {MaxGoogleSize} px Kantenlänge verkleinert." : string.Empty;
				string uploadInfo = isNew ? "\nDas Bild wird erst beim Speichern des Kontakts hochgeladen." : string.Empty;

				string message = $"{overwriteInfo}Information: Abmessung {workingImage.Width}×{workingImage.Height} Pixel.{scaledInfo}{uploadInfo}{additionalInfo}";

				// 3. DIALOG ANZEIGEN & CROPPING-OPTIONEN AUSFÜHREN
				using (Bitmap icon32 = Resources.question32)
				{
					using TaskDialogIcon taskIcon = new(icon32);
					TaskDialogPage confirmPage = new()
					{
						Caption = "Google Kontakte",
						Heading = "Foto übernehmen?",
						Text = message,
						Icon = taskIcon,
						AllowCancel = true,
						SizeToContent = true,
					};

					confirmPage.Buttons.Add(TaskDialogButton.Cancel);
					confirmPage.Buttons.Add(new TaskDialogButton("&Übernehmen", true, true));

					foreach (TaskDialogRadioButton currentRadio in radioButtons)
						confirmPage.RadioButtons.Add(currentRadio);

					bool confirmed = false;
					// Buttons[1] is the accept button, because Cancel was added first. Changing
					// the order in which the buttons are added rebinds this handler.
					confirmPage.Buttons[1].Click += (sender, ev) =>
					{
						// Each crop returns a new image, so the uncropped one is freed only after
						// the crop succeeds. If no radio is checked, or skip is checked, nothing
						// is replaced and nothing is disposed.
						Image? imageToDispose = null;
						if (topRadio?.Checked == true)
						{
							imageToDispose = workingImage;
							workingImage = Utils.BeschneideZuQuadrat(workingImage, newAlignToBottom: null);
						}
						else if (centerRadio?.Checked == true)
						{
							imageToDispose = workingImage;
							workingImage = Utils.BeschneideZuQuadrat(workingImage, newAlignToBottom: false);
						}
						else if (bottomRadio?.Checked == true)
						{
							imageToDispose = workingImage;
							workingImage = Utils.BeschneideZuQuadrat(workingImage, newAlignToBottom: true);
						}

						imageToDispose?.Dispose();
						// The preview must be a separate object from workingImage, because
						// workingImage is later reduced and disposed or handed to SetPendingPhoto.
						// With skip, the preview is shrunk to 150 px instead of cropped.
						finalImageForDisplay = skipRadio?.Checked == true ? Utils.ReduziereWieGoogle(workingImage, 150) : (Image)workingImage.Clone();

						confirmed = true;
					};

					TaskDialog.ShowDialog(this.Handle, confirmPage, TaskDialogStartupLocation.CenterOwner);
					// If the dialog is cancelled or closed, confirmed stays false. The finally
					// block then disposes workingImage, and finalImageForDisplay was never
					// created.
					if (!confirmed) return;

					// 4. GOOGLE SIZE ANPASSUNG & FINALE WEITERGABE
					if (workingImage.Height > MaxGoogleSize)
					{
						Image googleReducedImage = Utils.ReduziereWieGoogle(workingImage, MaxGoogleSize);
						workingImage.Dispose();
						workingImage = googleReducedImage;
					}

					SetPendingPhoto(targetContact, workingImage, rawFormat);

					// SetPendingPhoto now owns the image. Nulling the local keeps the finally
					// block from disposing the pending photo.
					workingImage = null; // Referenz-Clear
					this.topAlignZoomPictureBox.Image = finalImageForDisplay;
					this.delPictboxToolStripButton.Enabled = true;
					UpdateSaveButton();
				}
			}
			catch (Exception ex)
			{
				// Disposing here and again in finally is harmless, since Dispose may be called
				// twice. Code that replaces these objects must still dispose them.
				workingImage?.Dispose();
				finalImageForDisplay?.Dispose();
				Utils.MsgTaskDlg(this.Handle, $"Fehler bei der Bildverarbeitung: {ex.GetType()}", ex.Message, TaskDialogIcon.Error);
			}
			finally
			{
				workingImage?.Dispose();
			}
		}

		#endregion // CustomMethods

		// =============================================================
		// event handler ToolStrip Bildtransfer
		// =============================================================

		#region EventHandlerImageTransfer

		private const string PhotoPngFormat = "Adressen.FotoPng";

		private void CopyToolStripMenuItem_Click(object? sender, EventArgs e)
		{
			if (this.topAlignZoomPictureBox.Image != null && this.delPictboxToolStripButton.Enabled)
			{
				try
				{
					// The PNG bytes go along under a format of their own: Mono's Clipboard.GetImage()
					// returns null, the paste falls back to them.
					DataObject data = new();
					data.SetImage(this.topAlignZoomPictureBox.Image);
					using MemoryStream ms = new();
					this.topAlignZoomPictureBox.Image.Save(ms, ImageFormat.Png);
					data.SetData(PhotoPngFormat, ms.ToArray());
					Clipboard.SetDataObject(data, true);
				}
				catch (Exception ex)
				{
					Utils.ErrTaskDlg(this.Handle, ex);
				}
			}
			else System.Media.SystemSounds.Beep.Play();
		}

		private async void PasteToolStripMenuItem_Click(object? sender, EventArgs e)
		{
			// There has to be a target record on the active tab before anything is pasted;
			// otherwise the paste is silently ignored.
			if ((this.tabControl.SelectedTab == addressTabPage && this.addressBSource.Current == null) ||
				 (this.tabControl.SelectedTab == contactTabPage && this.contactDGV.SelectedRows.Count == 0)) return;

			if (!Clipboard.ContainsImage())
			{
				Console.Beep();
				return;
			}

			// 2. Bild SELBST aus dem Clipboard holen
			Image? clipboardImage = Clipboard.GetImage() ?? (Clipboard.GetData(PhotoPngFormat) is byte[] png ? Image.FromStream(new MemoryStream(png)) : null);
			if (clipboardImage == null) return;

			// --- LOGIK FÜR TABPAGE ADRESSEN ---
			if (this.tabControl.SelectedTab == addressTabPage)
			{
				if (addressBSource.Current is Adresse address)
				{
					try
					{
						// Einfügen muss zuerst das alte Bild aus der Vorschau werfen
						this.topAlignZoomPictureBox.Image?.Dispose();
						this.topAlignZoomPictureBox.Image = null;

						Image workImage = clipboardImage;
						if (clipboardImage.Width > 150)
						{
							workImage = Utils.SkaliereBildDaten(clipboardImage, 150)!;
							// The clipboard image is disposed only when a scaled copy replaces it.
							// Otherwise workImage is the same object and now belongs to the
							// picture box.
							clipboardImage.Dispose();
						}

						this.topAlignZoomPictureBox.Image = workImage;
						this.delPictboxToolStripButton.Enabled = true;

						// In Byte-Array für die Datenbank wandeln
						byte[] imageData;
						using (MemoryStream ms = new())
						{
							// Pasted images are always stored as JPEG at the preview size of at
							// most 150 px wide, not at the original resolution.
							workImage.Save(ms, ImageFormat.Jpeg);
							imageData = ms.ToArray();
						}

						// Datensatz zuweisen
						address.Foto ??= new Foto();
						address.Foto.Fotodaten = imageData;

						addressBSource.ResetCurrentItem();
						UpdateSaveButton();
					}
					catch (Exception ex)
					{
						Utils.ErrTaskDlg(this.Handle, ex);
					}
					return;
				}
			}

			// --- LOGIK FÜR TABPAGE GOOGLE ---
			if (this.tabControl.SelectedTab == contactTabPage)
			{
				if (this.contactBSource.Current is Contact contact)
				{
					try
					{
						// Übergabe des a priori aus dem Clipboard geholten Bildes
						this.ProcessGoogleContactPhoto(clipboardImage!, ImageFormat.Jpeg, contact);
					}
					catch (Exception ex)
					{
						Utils.MsgTaskDlg(this.Handle, "Fehler beim Einfügen", "Bild konnte nicht verarbeitet werden: " + ex.Message, TaskDialogIcon.Error);
					}
					finally
					{
						clipboardImage?.Dispose();
					}
				}
			}
		}

		private async void AddPictboxToolStripButton_Click(object? sender, EventArgs e)
		{
			if ((this.tabControl.SelectedTab == addressTabPage && this.addressBSource.Current == null) ||
				 (this.tabControl.SelectedTab == contactTabPage && this.contactDGV.SelectedRows.Count == 0)) return;

			this.openFileDialog.Title = "Foto auswählen";
			// The filter string has the form "Bilddateien|*.jpg;*.png|Alle Dateien|*.*", with one
			// pattern for each entry in pictureBoxExtensions.
			this.openFileDialog.Filter = "Bilddateien|" + string.Join(";", pictureBoxExtensions.Select(ext => "*" + ext)) + "|Alle Dateien|*.*";
			this.openFileDialog.Multiselect = false;
			this.openFileDialog.FileName = string.Empty;
			this.openFileDialog.CheckFileExists = true;

			if (this.openFileDialog.ShowDialog(this) != DialogResult.OK) return;

			// ==========================================
			// FALL 1: Akte (Adresse)
			// ==========================================
			if (this.tabControl.SelectedTab == addressTabPage)
			{
				if (this.addressBSource.Current is Adresse address)
				{
					byte[] imageData;
					try { imageData = await File.ReadAllBytesAsync(this.openFileDialog.FileName); }
					catch (Exception ex) { Utils.ErrTaskDlg(this.Handle, ex); return; } // e.g. locked by another program
					// An empty file is rejected before Image.FromStream, which would otherwise
					// fail with a less clear error.
					if (imageData.Length == 0)
					{
						Utils.MsgTaskDlg(this.Handle, "Fehler", "Die Datei ist leer.", TaskDialogIcon.ShieldErrorRedBar);
						return;
					}
					Image? orgImage = null;
					Image? scldImage = null; // Platzhalter für eine Vorschau als 150px-Kopie

					try
					{
						this.topAlignZoomPictureBox.Image?.Dispose();
						this.topAlignZoomPictureBox.Image = null;

						using (MemoryStream ms = new(imageData))
						{
							orgImage = Image.FromStream(ms);
							ImageFormat currentFormat = orgImage.RawFormat;
							// The EXIF orientation must be applied before scaling, so that the 150
							// px width limit applies to the upright image.
							Utils.WendeExifOrientierungAn(orgImage);

							// Skaliere für die Vorschau wenn orgImage breiter als 150 px
							Image displayImage = orgImage;
							if (orgImage.Width > 150)
							{
								scldImage = Utils.SkaliereBildDaten(orgImage, 150);
								displayImage = scldImage;
							}
							this.topAlignZoomPictureBox.Image = displayImage;
							this.delPictboxToolStripButton.Enabled = true;

							// konvertieren ins Netz-/Datenbankformat
							byte[] dbImageData;

							using (MemoryStream ms2 = new())
							{
								// Prüfen, welches Format für die Datenbank genutzt werden soll (Png nur wenn Original Png ist)
								ImageFormat outputFormat = currentFormat.Equals(ImageFormat.Png) ? ImageFormat.Png : ImageFormat.Jpeg;

								// Vorschaubild in den MemoryStream speichern
								displayImage.Save(ms2, outputFormat);
								dbImageData = ms2.ToArray();
							}

							// Feinkram Datensatz/Bindung
							address.Foto ??= new Foto();
							address.Foto.Fotodaten = dbImageData;
							addressBSource.ResetCurrentItem();
							UpdateSaveButton();

							// When no scaling was needed, the picture box now holds orgImage. When
							// scaling was needed, it holds scldImage, and orgImage is disposed here.
							// Clearing the locals keeps the catch block from disposing an image that
							// is on display.
							if (scldImage != null) orgImage.Dispose();
							orgImage = null;
							scldImage = null;
							return;
						}
					}
					catch (Exception ex)
					{
						orgImage?.Dispose();
						scldImage?.Dispose();
						Utils.ErrTaskDlg(this.Handle, ex);
					}
				}
			}
			// ==========================================
			// FALL 2: Google Kontakt (Contact)
			// ==========================================
			else if (this.tabControl.SelectedTab == contactTabPage)
			{
				if (this.contactBSource.Current is Contact contact)
				{
					try
					{
						using (var fs = new FileStream(this.openFileDialog.FileName, FileMode.Open, FileAccess.Read))
						{
							// The stream stays open until processing ends, because GDI+ images
							// read from their source stream lazily.
							using (var rawImg = Image.FromStream(fs))
							{
								var rawFormat = rawImg.RawFormat;

								// EXIF-Drehung sofort korrigieren
								Utils.WendeExifOrientierungAn(rawImg);

								this.ProcessGoogleContactPhoto(rawImg, rawFormat, contact);
								return;
							}
						}
					}
					catch (Exception ex)
					{
						Utils.MsgTaskDlg(this.Handle, "Fehler beim Laden", "Bild konnte nicht geladen werden: " + ex.Message, TaskDialogIcon.Error);
					}
				}
			}
		}

		private async void DelPictboxToolStripButton_Click(object? sender, EventArgs e)
		{
			if (this.tabControl.SelectedTab == addressTabPage)
			{
				// ==========================================
				// FALL 1: PHOTO DER ADRESS-TABELLE
				// ==========================================
				if (this.addressBSource.Current is Adresse address)
				{
					// The user is asked to confirm only when there is no photo or the photo is
					// already stored in the database. A photo added in this session is dropped
					// without a prompt.
					if (address.Foto == null || (address.Foto.Id != 0 && (this._context == null || this._context.Entry(address.Foto).State != EntityState.Added)))
					{
						if (!Utils.YesNo_TaskDialog(this, "Adressen", "Möchtest du das Bild entfernen?",
							"Das Foto wird erst beim Speichern\nder Datenbank endgültig gelöscht.", "&Löschen vormerken", "&Behalten").Item1)
							return;
					}

					try
					{
						if (address.Foto != null)
						{
							address.Foto.Fotodaten = null;

							if (this._context != null)
							{
								var entry = this._context.Entry(address.Foto);
								// Detaching an unsaved Foto stops Entity Framework from inserting
								// it on the next save. A stored Foto stays tracked so that
								// removing the reference takes effect when saving.
								if (entry.State == EntityState.Added || address.Foto.Id == 0)
								{
									entry.State = EntityState.Detached;
								}
							}

							address.Foto = null;
							// The photo on display is disposed before the placeholder replaces it, as
							// the paste and load paths do.
							this.topAlignZoomPictureBox.Image?.Dispose();
							this.topAlignZoomPictureBox.Image = Resources.Avatar150;
							this.delPictboxToolStripButton.Enabled = false;
							addressBSource.ResetCurrentItem();
							UpdateSaveButton();
						}
					}
					catch (Exception ex)
					{
						Utils.ErrTaskDlg(this.Handle, ex);
					}
				}
			}
			else if (this.tabControl.SelectedTab == contactTabPage)
			{
				// ==========================================
				// FALL 2: PHOTO DER GOOGLE-TABELLE
				// ==========================================
				if (this.contactBSource.Current is Contact contact)
				{
					// Neuer Kontakt ohne ResourceName: vorgemerktes Foto einfach verwerfen
					if (string.IsNullOrEmpty(contact.ResourceName))
					{
						ClearPendingPhoto();
						contact.PhotoUrl = null;
						this.topAlignZoomPictureBox.Image = Resources.Avatar150;
						this.delPictboxToolStripButton.Enabled = false;
						UpdateSaveButton();
						return;
					}

					// Prüfen, ob wir das Bild nur verworfen wurde, das noch nie von Google kam (Snapshot ermöglicht 'undo')
					bool isUndoRemove = string.IsNullOrEmpty(_originalContactSnapshot?.PhotoUrl) && _pendingPhotoImage != null;

					if (!isUndoRemove)
					{
						if (!Utils.YesNo_TaskDialog(this, "Google Kontakte", "Möchtest du das Bild entfernen?",
							"Das Foto wird erst beim Speichern\ndes Kontakts endgültig gelöscht.", "&Löschen vormerken", "&Behalten").Item1)
							return;
					}

					try
					{
						if (isUndoRemove)
						{
							// Undo: Setze alles auf den Originalzustand von Google zurück
							ClearPendingPhoto();
							contact.PhotoUrl = null;
							contact.LastModified = _originalContactSnapshot?.LastModified;
							this.labelLastMod.Text = contact.LastModified?.ToLocalTime().ToString("d.M.yyyy HH:mm") ?? string.Empty;
							contact.ResetSearchCache();
						}
						else
						{
							// Markiere es als zur Löschung bei Google vorgemerkt (wird in Google beim nächsten Speichern entfernt)
							SetPendingPhotoDelete(contact);
						}

						// Bildbox auf Fallback Avatar zurücksetzen
						this.topAlignZoomPictureBox.Image = Resources.Avatar150;
						this.delPictboxToolStripButton.Enabled = false;
						this.contactBSource.ResetCurrentItem();
						UpdateSaveButton();
					}
					catch (Exception ex)
					{
						Utils.ErrTaskDlg(this.Handle, ex);
					}
				}
			}
		}

		private void TopAlignZoomPictureBox_MouseDoubleClick(object? sender, EventArgs e)
		{
			// Double-clicking the picture box runs the same checks and file dialog as the add
			// button.
			this.AddPictboxToolStripButton_Click(this.topAlignZoomPictureBox, EventArgs.Empty);
		}

		#endregion //EventHandlerImageTransfer

		// =============================================================
		// event handler tabulation
		// =============================================================

		private void UpdateDocumentListView(Adresse adresse)
		{
			// Liste leeren
			this.dokuListView.Items.Clear();

			// Prüfen, ob die Adresse Dokumente hat
			if ((adresse.Dokumente != null) && (adresse.Dokumente.Count > 0))
			{
				// Zeichnen des ListView bis alle Dokumente hinzugefügt sind ausschalten
				this.dokuListView.BeginUpdate();

				// Durch alle Dokumente der Adresse iterieren
				foreach (Dokument doku in adresse.Dokumente)
				{
					// Documents without a path are skipped, because FileInfo throws on an empty
					// path.
					if (string.IsNullOrWhiteSpace(doku.Dateipfad)) continue;

					// Erstelle das FileInfo-Objekt aus dem Pfad des Dokuments
					FileInfo fileInfo = new(doku.Dateipfad);

					// Datei in die ListView einfügen
					this.Add2dokuListView(fileInfo, false);
				}

				// Sortiere die Dateien nach absteigendem Änderungsdatum
				this.dokuListView.ListViewItemSorter = new ListViewItemComparer();
				// The sort is done inside BeginUpdate and EndUpdate, so the list is redrawn only
				// once.
				this.dokuListView.Sort();

				// Aktualisieren des ListView einschalten
				this.dokuListView.EndUpdate();
			}

			// Wenn die ListView Einträge enthält, Symbol anpassen
			tabPageDoku.ImageIndex = (this.dokuListView.Items.Count > 0) ? 4 : 3;
		}

		private void ApplyFileWatcherSettings()
		{
			string? docFolder = this._settings.DocumentFolder;

			// Einstellungen auf den FileSystemWatcher anwenden
			this.fileSysWatcher.IncludeSubdirectories = true;
			// net48 watches one pattern: all files; the handlers keep the supported types.
			this.fileSysWatcher.Filter = "*.*";

			// Prüfen, ob Überwachung aktiviert ist und der Dokumentenordner existiert
			var activateFileSysWatcher = this._settings.WatchFolder && !string.IsNullOrEmpty(docFolder) && Directory.Exists(docFolder);

			// The path is set only for an existing folder, because FileSystemWatcher.Path throws
			// on a missing directory.
			if (activateFileSysWatcher)
				this.fileSysWatcher.Path = docFolder!;

			// Überwachung aktivieren oder deaktivieren
			this.fileSysWatcher.EnableRaisingEvents = activateFileSysWatcher;

			// Sichtbarkeit je nach Status und Einstellungen setzen
			this.min2TrayTSButton.Visible = activateFileSysWatcher || this._settings.FritzMonitorEnabled;
		}

		private void DokuListView_Resize(object? sender, EventArgs e)
		{
			// The name column takes the remaining width after the fixed type column (80) and date
			// column (120). For example, a client width of 500 gives the name 300; anything under
			// 200 gives it 0.
			int clientWidth = this.dokuListView.ClientSize.Width;

			// Breiten definieren
			int colTypeWidth = 80;
			int colDateWidth = 120;

			// Wir ziehen beide Spalten auf einmal vom Client-Width ab
			// Ganz simpel wird die Spalte 1 nur die Restbreite ohne Scrollbalken bekommen
			int colNameWidth = clientWidth - colTypeWidth - colDateWidth;

			// Mindestbreite absichern, damit der Name nicht negativ wird
			this.dokuListView.Columns[0].Width = colNameWidth > 0 ? colNameWidth : 0;
			this.dokuListView.Columns[1].Width = colTypeWidth;
			this.dokuListView.Columns[2].Width = colDateWidth;
		}

		private void Tabulation_Selecting(object? sender, TabControlCancelEventArgs e)
		{
			// The document tab cannot be opened while there are no addresses, because there would
			// be no record to attach documents to.
			if (e.TabPage != null && e.TabPage == this.tabPageDoku && this.addressBSource.Count == 0)
				e.Cancel = true;
		}

		private void Tabulation_SelectedIndexChanged(object? sender, EventArgs e)
		{
			// Hier wird die sichtbarkeit der Toolstripbuttons an die TabPage angepasst
			if (this.tabulation.SelectedTab == this.tabPageDetail)
			{
				this.newTSButton.Visible = this.copyTSButton.Visible = this.deleteTSButton.Visible = this.clipboardTSButton.Visible =
				   this.wordTSButton.Visible = this.envelopeTSButton.Visible = this.detailSeparator1.Visible = this.detailSeparator2.Visible = true;

				// Buttons zur Bearbeitung von Dokumenten ausblenden
				this.dokuPlusTSButton.Visible = this.dokuMinusTSButton.Visible = this.dokuShowTSButton.Visible = this.dokuSeparator1.Visible = false;
				this.dokuSeparator2.Visible = false;
			}
			else if (this.tabulation.SelectedTab == this.tabPageDoku)
			{
				// Buttons zur Bearbeitung von Details ausblenden
				this.newTSButton.Visible = this.copyTSButton.Visible = this.deleteTSButton.Visible = this.clipboardTSButton.Visible =
					this.wordTSButton.Visible = this.envelopeTSButton.Visible = this.detailSeparator1.Visible = this.detailSeparator2.Visible = false;

				this.dokuPlusTSButton.Visible = this.dokuMinusTSButton.Visible = this.dokuShowTSButton.Visible = this.dokuSeparator1.Visible = true;
				this.dokuSeparator2.Visible = true;
			}
		}

		private void DokuListView_SelectedIndexChanged(object? sender, EventArgs e)
		{
			this.dokuMinusTSButton.Enabled = this.dokuShowTSButton.Enabled = this.dokuListView.SelectedItems.Count > 0;
		}

		private void DokuMinusTSButton_Click(object? sender, EventArgs e)
		{
			if (this.dokuListView.SelectedItems.Count > 0)
			{
				// Prüfen, ob letztes Element gelöscht werden soll => Markierung des nächsten bzw. vorigen Eintrags
				int remindSelectedIndex = this.dokuListView.SelectedIndices[0]; // Erstes markiertes Element merken

				foreach (ListViewItem item in this.dokuListView.SelectedItems)
				{
					this.dokuListView.Items.Remove(item);
				}

				// Selection am Ende wiederherstellen (Markierung des nächsten bzw. vorigen Eintrages)
				if (this.dokuListView.Items.Count > 0)
				{
					// Falls der letzte Eintrag gelöscht wurde, den neuen Index auf das letzte Element setzen
					if (remindSelectedIndex >= this.dokuListView.Items.Count)
						remindSelectedIndex = this.dokuListView.Items.Count - 1;

					this.dokuListView.Items[remindSelectedIndex].Selected = true;
					this.dokuListView.Items[remindSelectedIndex].EnsureVisible();
				}
				// Only the list view was changed so far. This call copies the remaining entries
				// back to the address entity.
				this.SyncDocumentsToEntity();
			}
		}

		private void DokuShowTSButton_Click(object? sender, EventArgs e)
		{
			if (this.dokuListView.SelectedItems.Count == 1)
			{
				// The item text is used as the file path, which is why only a single selection
				// opens a file.
				Utils.StartFile(this.Handle, this.dokuListView.SelectedItems[0].Text);
			}
		}
	}
}
