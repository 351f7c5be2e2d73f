using System.ComponentModel;
using Adressen.cls;
using Adressen.frm;
using Microsoft.EntityFrameworkCore.ChangeTracking;

namespace Adressen;

/// <summary>
/// Hauptformular der Anwendung "Adressen".
/// Verwaltet Adressen, Kontakte und Google-Synchronisation.
/// </summary>
public partial class FrmAdressen : Form
{
    // --- FritzBox-Anrufmonitor ---



    /// <summary>
    /// Klick auf den FRITZ!-Schalter im Statusstreifen.
    /// Zwei Modi: Ist die Rufnummer des letzten eingehenden Anrufs bekannt, wird sie im
    /// Suchfeld nachgeschlagen. Ist die Box nur verbunden, aber kein Anruf bekannt
    /// (Programm frisch gestartet), zeigt ein TaskDialogPage eine Information zum
    /// Anrufmonitor-Dienst – mit Verweis auf die Einstellungen.
    /// </summary>
    private async void TsBtnFritzMonitor_Click(object sender, EventArgs e)
    {
        // The Tag holds the caller number of the last incoming call; an empty result after
        // normalizing selects the information dialog instead of a lookup.
        string number = Utils.NormalizePhoneNumber(tsBtnFritzMonitor.Tag as string ?? string.Empty);

        if (string.IsNullOrEmpty(number))
        {
            const string expander = "Das Programm baut eine passive Netzwerkverbindung (TCP-Port 1012) zu deiner" +
                     "\nFRITZ!Box auf. Bei einem eingehenden Anruf übermittelt die Box die Rufnummer" +
                     "\nin Echtzeit direkt an die Anwendung." +
                     "\nAus dem Internet ist dieser Port durch die FRITZ!Box-Firewall nicht erreichbar." +
                     "\nDa es sich um einen reinen Einweg-Datenstrom handelt, ist eine Manipulation" +
                     "\nder Einstellungen oder das Mithören von Gesprächen technisch ausgeschlossen.";

            // Both the bitmap and the dialog icon are disposed when the handler returns, after the
            // modal dialog has closed.
            using var customIcon = Properties.Resources.FritzBox32;
            using var fritzBoxIcon = new TaskDialogIcon(customIcon);

            // "Einstellungen öffnen"-Schaltfläche.
            var openSettingsButton = new TaskDialogButton("&Einstellungen öffnen", enabled: true, allowCloseDialog: true);

            // Text mit den zuletzt empfangenen eingehenden Anrufen aufbauen (ohne Expander).
            var callListText = new System.Text.StringBuilder();

            if (_recentCalls.Count == 0)
            {
                callListText.AppendLine("Keine eingehenden Anrufe seit Programmstart registriert.");
            }
            else
            {
                callListText.AppendLine("Letzte Anrufe:");

                foreach (var call in _recentCalls)
                {
                    callListText.AppendLine($"• {call.Timestamp:HH:mm:ss} Uhr  —  {call.CallerNumber} (an {call.CalledNumber})");
                }
            }

            var dialogPage = new TaskDialogPage
            {
                Caption = Application.ProductName,
                Heading = "FRITZ!Box-Anrufmonitor",
                Text = callListText.ToString(),
                Icon = fritzBoxIcon,
                SizeToContent = true,
                AllowCancel = true,
                Buttons = { openSettingsButton, TaskDialogButton.Close },
                DefaultButton = TaskDialogButton.Close,
                Expander = new TaskDialogExpander
                {
                    Text = expander,
                    CollapsedButtonText = "Technische Details anzeigen",
                    ExpandedButtonText = "Details ausblenden",
                    Position = TaskDialogExpanderPosition.AfterFootnote
                }
            };

            // ShowDialog returns the clicked button, so comparing by reference identifies the
            // settings button.
            if (TaskDialog.ShowDialog(Handle, dialogPage, TaskDialogStartupLocation.CenterOwner) == openSettingsButton)
            {
                await OpenSettingsAsync(goToAnrufMon: true);
            }

            return;
        }

        // Symbol in "Anrufmonitor aktiv" umschalten.

        tsBtnFritzMonitor.Image = Properties.Resources.telephoneOff16;
        tsBtnFritzMonitor.Text = "FRITZ!Box-Anrufmonitor aktiv";

        SetSearchTextIgnoreChange(number);

        // Contacts can only be searched first when the Google contacts are loaded; otherwise the
        // address tab is always used.
        bool fritzContactsFirst = _settings.FritzContactsFirst && _allGoogleContacts != null;
        SelectTabProgrammatically(fritzContactsFirst ? contactTabPage : addressTabPage);
        ApplyGlobalSearch(number, true);

        // Fehlt die Nummer auf der bevorzugten Seite, auf die zweite Seite wechseln.
        if (fritzContactsFirst && contactBSource.Count == 0)
        {
            SelectTabProgrammatically(addressTabPage);
            ApplyGlobalSearch(number, true);
        }

        // Number nach der Verarbeitung löschen.
        tsBtnFritzMonitor.Tag = null;
    }

    /// <summary>
    /// Reagiert auf eine Statusänderung des Anrufmonitors: blendet den FRITZ!-Schalter
    /// im Statusstreifen ein – sobald die FRITZ!Box erreichbar ist – bzw. aus.
    /// Läuft auf dem UI-Thread (Steuerelemente dürfen nur dort
    /// manipuliert werden).
    /// </summary>
    private void FritzMonitor_ConnectionChanged(object? sender, bool connected)
    {
        if (InvokeRequired)
        {
            // Connection events may come from a background thread; BeginInvoke reposts the call to
            // the UI thread without blocking the sender.
            BeginInvoke(new Action(() => FritzMonitor_ConnectionChanged(sender, connected)));
            return;
        }

        tsBtnFritzMonitor.Visible = connected;
    }

    /// <summary>
    /// Baut das HashSet der in den Einstellungen eingetragenen Zielrufnummern
    /// (durch Komma, Semikolon oder Leerzeichen getrennt) auf; die Nummern werden normalisiert.
    /// Leere Liste → leeres HashSet → kein Filter.
    /// </summary>
    private HashSet<string> BuildCalledNumberFilter()
    {
        string raw = _settings.FritzCalledNumbers ?? string.Empty;

        // An empty or blank setting yields an empty set, which means no filtering by called
        // number.
        if (string.IsNullOrWhiteSpace(raw))
            return [];

        HashSet<string> set = [];

        // Separators may be mixed, e.g. "030123, 030456;030789" gives three entries; entries that
        // normalize to empty are dropped.
        foreach (string part in raw.Split([',', ';', ' '], StringSplitOptions.RemoveEmptyEntries)
            .Select(Utils.NormalizePhoneNumber)
            .Where(n => !string.IsNullOrEmpty(n)))
        {
            // HashSet.Add ignores duplicates, so a number listed twice counts once.
            set.Add(part);
        }

        return set;
    }

    /// <summary>
    /// Zeigt die FritzBox-Erreichbarkeitsprüfung asynchron im Statusstreifen an.
    /// </summary>
    private async Task CheckFritzBoxReachabilityAsync()
    {
        // Bei deaktiviertem Monitor keine Prüfung starten.

        if (!_settings.FritzMonitorEnabled)
            return;

        string host = _settings.FritzBoxHost;

        toolStripStatusLabel.Text = $"Verbinde mit FritzBox ({host}) …";

        try
        {
            using var tcpClient = new System.Net.Sockets.TcpClient();

            // The connect attempt is cancelled after 3 seconds, which ends in the
            // OperationCanceledException branch.
            using var cts = new CancellationTokenSource(TimeSpan.FromSeconds(3));

            // Port 1012 is the port the call monitor listens on; a refused connection means the
            // box answers but the monitor is off.
            await tcpClient.ConnectAsync(host, 1012, cts.Token);

            // Erfolgsmeldung nur bei tatsächlich verbundener Box – nicht bei Timeout oder Fehler.
            toolStripStatusLabel.Text = $"✓  FritzBox erreichbar  ({host}:1012)";
        }
        catch (OperationCanceledException)
        {
            Utils.MsgTaskDlg(Handle, $"Die FritzBox unter '{host}' ist nicht erreichbar.",
                                    $"Bitte überprüfe die Netzwerkverbindung und die IP-Adresse der FritzBox.");
        }
        catch (System.Net.Sockets.SocketException ex)
            when (ex.SocketErrorCode == System.Net.Sockets.SocketError.ConnectionRefused)
        {
            Utils.MsgTaskDlg(Handle,
                             $"Die FritzBox unter '{host}' ist erreichbar, aber Port 1012 ist geschlossen.",
                              $"Bitte aktiviere den Anrufmonitor in der FritzBox" +
                              $" mit dem Code #96*5*.\n\nAnrufmonitor nicht aktiviert");
        }
        catch (Exception ex)
        {
            Utils.ErrTaskDlg(Handle, ex);
        }
    }

    /// <summary>
    /// Wird aufgerufen, sobald die native Windows-Fensterstruktur (HWND) erstellt wurde.
    /// Erst jetzt steht das Fenster-Handle zur Verfügung.
    /// Daher erfolgt die Registrierung der Hotkeys hier und nicht im Konstruktor.
    /// </summary>
    protected override void OnHandleCreated(EventArgs e)
    {
        base.OnHandleCreated(e);
        // A recreated handle, e.g. after a style change, loses the hotkey, so registration is
        // repeated on every handle creation.
        RegisterGlobalHotkey();
    }

    /// <summary>
    /// Wird aufgerufen, wenn die native Fensterstruktur zerstört wird.
    /// Löst den Hotkey ordnungsgemäß bei Anwendungsende auf.
    /// </summary>
    protected override void OnHandleDestroyed(EventArgs e)
    {
        // Unregister before the base call while Handle still refers to the window the hotkey was
        // bound to.
        UnregisterGlobalHotkey();
        base.OnHandleDestroyed(e);
    }


    /// <summary>
    /// Stellt die globale Tastenkombination (Ctrl + Alt + Taste) im Windows-System wieder her.
    /// </summary>
    private void RegisterGlobalHotkey()
    {
        // Unregister first so that re-registering after a settings change never fails because this
        // window still holds id 788.
        UnregisterGlobalHotkey();

        if (_settings.GlobalHotkeyEnabled && Enum.TryParse<Keys>(_settings.GlobalHotkeyKey, out var keys))
        {
            // 0x0002 is MOD_CONTROL and 0x0001 is MOD_ALT, giving Ctrl+Alt plus the configured
            // key.
            int modifiers = 0x0002 | 0x0001; // MOD_CONTROL | MOD_ALT

            // Aufruf der nativen Funktion über NativeMethods
            if (!NativeMethods.RegisterHotKey(Handle, 788, modifiers, (int)keys))
            {
                // The null-forgiving operator relies on TryParse above having succeeded, which is
                // not possible for a null key.
                string failedKey = _settings.GlobalHotkeyKey!;

                // The warning is shown once per failing key; a repeated registration of the same
                // key, e.g. after each handle recreation, stays silent.
                if (_lastFailedHotkey != failedKey)
                {
                    _lastFailedHotkey = failedKey;

                    // Meldung asynchron nach der Verarbeitung der WinForms-Nachrichtenschleife anzeigen.

                    this.InvokeAsync(() => Utils.MsgTaskDlg(
                                                        Handle,
                                                        "Hotkey-Registrierung fehlgeschlagen",
                                                        $"Die Tastenkombination 'Strg + Alt + {failedKey}' konnte nicht reserviert werden.\n\n" +
                                                        $"Wahrscheinlich wird sie von einem anderen Programm blockiert.\n" +
                                                        $"Wähle in den Programmeinstellungen einen anderen Buchstaben.",
                                                        TaskDialogIcon.Warning));
                }
            }
            else
            {
                // Flag löschen, wenn der Hotkey erfolgreich registriert wurde.
                _lastFailedHotkey = string.Empty;
            }
        }
        else
        {
            // Flag löschen, wenn der Hotkey durch die Konfiguration deaktiviert oder gelöscht wird.
            _lastFailedHotkey = string.Empty;
        }
    }

    /// <summary>
    /// Gibt die Tastenkombination der aktuellen Anwendungsinstanz frei.
    /// </summary>
    private void UnregisterGlobalHotkey()
    {
        // Without a handle nothing can be registered, and reading Handle here would create one
        // during teardown.
        if (IsHandleCreated)
        {
            NativeMethods.UnregisterHotKey(Handle, 788);
        }
    }

    private void OnStateChanged(object? sender, EntityStateChangedEventArgs e)
    {
        UpdateSaveButton();
    }

    /// <summary>
    /// Fängt Windows-Nachrichten ab, um Hotkeys und Zweit-Instanzen zu verarbeiten.
    /// </summary>
    protected override void WndProc(ref Message m)
    {
        // Hotkey id 788 must match the id passed to RegisterHotKey and UnregisterHotKey; a
        // different id here would let the hotkey fall through unhandled.
        if (m.Msg == NativeMethods.WM_HOTKEY)
        {
            if ((int)m.WParam == 788)
            {
                // ActiveForm is null when no window of this process has focus, e.g. while hidden
                // in the tray; in that case the hotkey restores the window instead of hiding it.
                var form = Form.ActiveForm;

                if (form is not null)
                {
                    // The tray button's visibility decides the mode: with it, the hotkey closes an
                    // active dialog or hides to tray; without it, the main window is only
                    // minimized.
                    if (min2TrayTSButton.Visible)
                    {
                        if (form != this)
                            form.Close();
                        else
                            HideToTray();
                    }
                    else
                        WindowState = FormWindowState.Minimized;
                }
                else
                    RestoreFromTray();

                return; // Ereignis behandelt
            }
        }

        // Benutzerdefinierte Windows-Meldungen zur Multi-Instanz-Koordination

        if (m.Msg == 0x8001) // UWM_RESTORE
        {
            if (!Visible)
            {
                RestoreFromTray();
            }

            return;
        }
        else if (m.Msg == 0x8002) // UWM_FLASH
        {
            // An open owned dialog takes priority: it is brought forward with a sound instead of
            // hiding the main window behind it.
            var visibleOwnedForm = OwnedForms.FirstOrDefault(f => f.Visible);

            if (visibleOwnedForm is not null)
            {
                System.Media.SystemSounds.Exclamation.Play();
                visibleOwnedForm.Activate();
            }
            else if (min2TrayTSButton.Visible)
            {
                HideToTray();
            }
            else
            {
                WindowState = FormWindowState.Minimized;
            }

            return;
        }
        else if (m.Msg == NativeMethods.WM_SETTINGCHANGE)
        {
            // Das Betriebssystem hat während der Laufzeit gewechselt (Hell/Dunkel-Modus).
            string? changedSetting = System.Runtime.InteropServices.Marshal.PtrToStringUni(m.LParam);

            // An empty lParam string is also accepted, so a broadcast without a setting name still
            // refreshes the colour mode.
            if (string.IsNullOrEmpty(changedSetting) || changedSetting == "ImmersiveColorSet")
            {
                Application.SetColorMode(SystemColorMode.System);
                UpdateAppearanceStatus();
                Refresh();
                ToolStripManager.VisualStylesEnabled = true;
            }
        }

        // Setting changes fall through to the base handler on purpose; only the hotkey and the two
        // custom messages are swallowed by the early returns.
        base.WndProc(ref m);
    }

    private void FrmAdressen_Deactivate(object sender, EventArgs e)
    {
        // Aktives Kind-Steuerelement durch rekursives Durchlaufen der Container-Hierarchie ermitteln.
        Control activeControl = ActiveControl;

        // ActiveControl of a form can be a nested container, so descending until a leaf is found
        // yields the actual text box.
        while (activeControl is ContainerControl container && container.ActiveControl is not null)
        {
            activeControl = container.ActiveControl;
        }

        // Prüfen, ob die gefundene Komponente eine Textbox ist
        if (activeControl is TextBoxBase textBox)
        {
            _focusedTextBox = textBox;
            // Selection is saved on deactivation because it can be lost while another window is
            // active.
            _savedSelectionStart = textBox.SelectionStart;
            _savedSelectionLength = textBox.SelectionLength;
        }
        else
        {
            _focusedTextBox = null;
        }
    }

    private void FrmAdressen_Activated(object? sender, EventArgs e)
    {
        // Den Fokus sofort im UI-Thread wiederherstellen - ohne Timer
        // (vermeidet Konflikte mit _searchManager.ShowSearchDialogAndSearch())
        if (_focusedTextBox is not null)
        {
            var tb = _focusedTextBox;
            int start = _savedSelectionStart;
            int length = _savedSelectionLength;

            // InvokeAsync: Führt den Fokus sofort nach der nativen Windows-Fenster-Aktivierung aus,
            // ohne den Code dabei zu blockieren.
            this.InvokeAsync(() =>
            {
                // The box may have been disposed or lost focus before the posted call runs; only
                // then is the selection restored.
                if (!tb.IsDisposed && tb.Focused)
                {
                    tb.Select(start, length);
                }
            });

            // Clearing prevents a second activation from restoring an outdated selection.
            _focusedTextBox = null;
        }
    }

    /// <summary>
    /// Ereignis für den Klick auf das System-Tray-Symbol – öffnet das Programm mit der Maus.
    /// </summary>
    private void NotifyIcon_MouseClick(object? sender, MouseEventArgs e)
    {
        if (e.Button == MouseButtons.Left)
        {
            RestoreFromTray();
        }
    }

    /// <summary>
    /// Minimiert die Anwendung ins System-Tray.
    /// </summary>
    private void HideToTray()
    {
        // Suppresses selection-change handling while the window is hidden; RestoreFromTray resets
        // the flag at its end.
        isSelectionChanging = true;

        // FormWindowState merken, um ihn beim Wiederherstellen zu übernehmen.
        _settings.WindowMaximized = WindowState == FormWindowState.Maximized;

        notifyIcon.Visible = true;
        this.Hide();

        // Maximiert-Zustand zurücksetzen, solange das Fenster verborgen ist;
        // beim Wiederherstellen wird er aus _settings.WindowMaximized übernommen.
        if (_settings.WindowMaximized)
        {
            // The window is set to Normal while hidden; the saved flag restores Maximized on the
            // way back.
            this.WindowState = FormWindowState.Normal;
        }

        // The balloon tip appears at most once per run and not when the program was started
        // minimized.
        if (_firstTimeNotify && _settings.ShowBalloonTipMin2Tray && !_startMinToTray)
        {
            notifyIcon.ShowBalloonTip(3000, "Adressen & Kontakte", "Das Programm wurde ins Tray minimiert.\nAnzeige erfolgt durch Klick auf das Icon.",
                                            ToolTipIcon.None);
            _firstTimeNotify = false;
        }
    }

    /// <summary>
    /// Stellt das Programm aus dem Tray wieder her.
    /// </summary>
    private async void RestoreFromTray()
    {
        // Leichtgewichtigen Splash sofort anzeigen (ohne Besitzer, im Vordergrund),
        // um den Wechsel zu verdecken.
        var quickSplash = new FrmSplashScreen { StartPosition = FormStartPosition.CenterScreen, TopMost = true };
        quickSplash.Show();

        // Showing at zero opacity lets the window resize and lay out invisibly behind the splash
        // before it appears.
        Opacity = 0;
        Show();

        WindowState = _settings.WindowMaximized ? FormWindowState.Maximized : FormWindowState.Normal;

        // The short delay gives the message loop time to paint the restored layout before opacity
        // returns to 1.
        await Task.Delay(50);

        // Schaltfläche zurücksetzen, damit sie nach dem Ausblenden/Wiederanzeigen nicht deaktiviert bleibt.
        min2TrayTSButton.Enabled = false;
        // Toggling Enabled off and on resets the button's visual state after hiding and showing.
        min2TrayTSButton.Enabled = true;
        min2TrayTSButton.BackColor = tableLayoutPanel.BackColor;

        Opacity = 1;
        notifyIcon.Visible = false;
        BringToFront();
        Activate();

        // Disposal follows Close because a form shown with Show is not disposed automatically only
        // in every case here; the splash is not used afterwards.
        quickSplash.Close();
        quickSplash.Dispose();

        // Auswahländerungen wieder zulassen.
        isSelectionChanging = false;

        // Verzögert - ausführen, nachdem das Hauptformular wieder aktiv ist.
        CheckBirthdayReminderDaily();
    }

    /// <summary>
    /// Ereignis für den Klick auf den Button zum Minimieren ins Tray.
    /// </summary>
    private void Min2TrayTSButton_Click(object? sender, EventArgs e)
    {
        HideToTray();
    }

    /// <summary>
    /// Tray-Kontextmenü → "Adressen öffnen": stellt das Hauptfenster wieder her.
    /// </summary>
    private void OpenTrayMenuItem_Click(object? sender, EventArgs e)
    {
        RestoreFromTray();
    }

    /// <summary>
    /// Tray-Kontextmenü → "Beenden": löst das Schließen der Anwendung über Application.Exit() aus.
    /// </summary>
    private void ExitTrayMenuItem_Click(object? sender, EventArgs e)
    {
        Application.Exit();
    }

    /// <summary>
    /// Setzt den Mauszeiger beim Öffnen des Tray-Menüs auf die Mitte des Eintrags
    /// "Adressen öffnen". Die Mauskoordinaten werden aus Position und Größe
    /// des Elements berechnet. Verwendet die native Windows-API.
    /// </summary>
    private void TrayMenu_Opened(object? sender, EventArgs e)
    {
        // Bereich der Schaltfläche im Client-Bereich des Menüs
        Rectangle bounds = openTrayMenuItem.Bounds;

        // Mitte der Kontextmenü-Schaltfläche
        int cursorX = bounds.Left + bounds.Width / 2;
        // Integer division centres the cursor, e.g. bounds top 4 and height 22 give y 15 in menu
        // client coordinates.
        int cursorY = bounds.Top + bounds.Height / 2;

        // In globale Bildschirmkoordinaten transformieren
        Point screenPoint = trayMenu.PointToScreen(new Point(cursorX, cursorY));

        // Windows-Kursor absolut verschieben
        NativeMethods.SetCursorPos(screenPoint.X, screenPoint.Y);
    }

    private void ContextMenu_Opening(object? sender, CancelEventArgs e)
    {
        bool isAddressTab = tabControl.SelectedTab == addressTabPage;
        bool isContactTab = tabControl.SelectedTab == contactTabPage;

        // Abbrechen, wenn in der Datenansicht keine Zeile ausgewählt ist.
        if ((isAddressTab && addressBSource.Current == null) || (isContactTab && contactBSource.Current == null))
        {
            e.Cancel = true;
            return;
        }

        if (isAddressTab)
        {
            if (addressDGV.CurrentRow is not null && !Utils.RowIsVisible(addressDGV, addressDGV.CurrentRow))
            {
                // The current row is scrolled into view so the menu refers to a visible record.
                addressDGV.FirstDisplayedScrollingRowIndex = addressDGV.CurrentRow.Index;
            }

            newTSMenuItem.Text = "Adresse hinzufügen";
            dupTSMenuItem.Text = "Adresse duplizieren";
            delTSMenuItem.Text = "Adresse löschen";
            copy2OtherDGVMenuItem.Text = "Zu Google-Kontakte hinzufügen";
            // Copying to Google contacts is only offered when contacts are loaded.
            copy2OtherDGVMenuItem.Visible = _allGoogleContacts?.Count > 0;
        }
        else if (isContactTab)
        {
            if (contactDGV.CurrentRow is not null && !Utils.RowIsVisible(contactDGV, contactDGV.CurrentRow))
            {
                contactDGV.FirstDisplayedScrollingRowIndex = contactDGV.CurrentRow.Index;
            }

            newTSMenuItem.Text = "Kontakt hinzufügen";
            dupTSMenuItem.Text = "Kontakt duplizieren";
            delTSMenuItem.Text = "Kontakt löschen";
            copy2OtherDGVMenuItem.Text = "In Lokale Adressen kopieren";
            // Copying into local addresses needs an open database context.
            copy2OtherDGVMenuItem.Visible = _context != null;
        }

        // Trennlinie: nur anzeigen, wenn "Hinzufügen/Kopieren" sichtbar ist
        copy2OtherDGVSeparator.Visible = copy2OtherDGVMenuItem.Visible;
    }

    // Das Hinzufügen-Menü sendet eine Nachricht an die Schaltfläche "Hinzufügen".
    private void NewTSMenuItem_Click(object sender, EventArgs e) => NewTSButton_Click(sender, e);

    // Das Duplikat-Menü sendet eine Nachricht an die Schaltfläche "Duplikat".
    private void DupTSMenuItem_Click(object sender, EventArgs e) => CopyTSButton_Click(sender, e);

    // Delete Menu sendet eine Nachricht an Löschen Schaltfläche
    private void DelTSMenuItem_Click(object sender, EventArgs e) => DeleteTSButton_Click(sender, e);

    // Clipboard-Menü sendet eine Nachricht an die Schaltfläche "Clipboard".
    private void ClipTSMenuItem_Click(object sender, EventArgs e) => ClipboardTSMenuItem_Click(sender, e);

    // Kopier-zu anderer DGV-Menü sendet ein Ereignis an die kopier-zu-andere DGV-Schaltfläche.
    private void Copy2OtherDGVMenuItem_Click(object sender, EventArgs e) => CopyToOtherDGVMenuItem_Click(sender, e);


    // -----------------------------------------------------------------------
    // Hauptmenüleiste: Ereignisse für die Färbung der geöffneten Elemente in der Menüleiste
    // -----------------------------------------------------------------------

    private void MainToolStripMenuItem_DropDownOpened(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem)
        {
            menuItem.ForeColor = SystemColors.ControlText;
        }
    }

    private void MainToolStripMenuItem_DropDownClosed(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem)
        {
            // Zurücksetzung des Steuertexts der Hauptregisterkarte auf den Standard.
            menuItem.ForeColor = (_settings.ColorScheme == "dark")
                                ? SystemColors.HighlightText
                                : SystemColors.ControlText;
        }
    }

    // Setzt den Text eines TextBox- oder ComboBox-Steuerelements auf den letzten Zustand zurück bzw. leert es.

    private void UndoTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBoxBase textBox)
            {
                // MaskedTextBox (Unterklasse von TextBoxBase) unterstützt Undo nicht;
                // Absicherung mit WM_UNDO als Fallback.

                if (textBox is MaskedTextBox)
                {
                    // Sends WM_UNDO (0x0304) directly to the native edit control.
                    NativeMethods.SendMessage(textBox.Handle, 0x0304u, 0, 0); // WM_UNDO
                }
                else if (textBox.CanUndo)
                {
                    textBox.Undo();
                }
            }
            else if (sourceControl is ComboBox combobox)
            {
                // Bearbeitbare ComboBox: WM_UNDO über das Steuerelement-Handle
                if (combobox.DropDownStyle == ComboBoxStyle.DropDown)
                {
                    // Only the editable DropDown style has an edit part that can undo;
                    // DropDownList has no text input.
                    NativeMethods.SendMessage(combobox.Handle, 0x0304u, 0, 0); // WM_UNDO
                }
            }
        }
    }

    private void CutTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBoxBase textBox)
            {
                textBox.Cut();
            }
            else if (sourceControl is ComboBox combobox)
            {
                // Manueller Ausschnitt: In die Zwischenablage kopieren und Auswahl löschen
                Clipboard.SetText(combobox.SelectedText);
                combobox.SelectedText = string.Empty;
            }
        }
    }

    private void CopyTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBoxBase textBox)
            {
                textBox.Copy();
            }
            else if (sourceControl is ComboBox combobox)
            {
                // Die WM_COPY-Nachricht wird von ComboBox nicht verarbeitet; manuell kopieren
                Clipboard.SetText(combobox.SelectedText);
            }
        }
    }

    private void PasteTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            // Paste is attempted only when the clipboard holds text; other formats are ignored.
            var data = Clipboard.GetDataObject();

            if (data is not null && data.GetDataPresent(DataFormats.Text))
            {
                if (sourceControl is TextBoxBase textBox)
                {
                    textBox.Paste();
                }
                else if (sourceControl is ComboBox combobox)
                {
                    // Fügt den Text in die aktuelle Cursorposition ein (überschreibt die ausgewählte Textstelle)
                    combobox.SelectedText = Clipboard.GetText();
                }
            }
        }
    }

    private void DeleteTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBoxBase textBox)
            {
                textBox.SelectedText = string.Empty;
            }
            else if (sourceControl is ComboBox combobox)
            {
                combobox.SelectedText = string.Empty;
            }
        }
    }

    private void SelectAllTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBoxBase textBox)
            {
                textBox.SelectAll();
            }
            else if (sourceControl is ComboBox combobox)
            {
                combobox.SelectAll();
            }
        }
    }

    private void SearchTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBox textBox)
            {
                // Dialog anzeigen und Suche einleiten.
                _searchManager.ShowSearchDialogAndSearch(textBox);
            }
        }
    }

    /// <summary>
    /// Ereignis bei Auswahl des Menüs "Weiter suchen" (F3) – setzt die Suche im aktuellen Suchbegriff fort.
    /// </summary>
    private void FurtherTextBoxMenuItem_Click(object? sender, EventArgs e)
    {
        if (sender is ToolStripMenuItem menuItem &&
            menuItem.Owner is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            if (sourceControl is TextBox textBox)
            {
                _searchManager.FindNext(textBox);
            }
        }
    }

    /// <summary>
    /// Menü für Selektoren und Suchfelder: setzt den Status der Menüelemente anhand der verfügbaren Funktionen.
    /// </summary>
    private void ContextTextBox_Opening(object? sender, CancelEventArgs e)
    {
        if (sender is ContextMenuStrip contextMenu)
        {
            var sourceControl = contextMenu.SourceControl;

            bool multilineText = sourceControl is TextBoxBase textBx && textBx.Multiline;

            // "Anpassung der Steuerelemente an verfügbare Werte":
            bool hasSelection = false;
            bool hasText = false;
            bool canUndo = false;

            // Überprüfen der Funktionalität für einfache und mehrzeilige Eingabe
            if (sourceControl is TextBoxBase textBox)
            {
                hasSelection = textBox.SelectionLength > 0;
                hasText = textBox.TextLength > 0;

                // Nutzung der nativen Windows-API für präzise Undo-Prüfung auf einer textbox.
                canUndo = textBox.CanUndo || NativeMethods.SendMessage(textBox.Handle, NativeMethods.EM_CANUNDO, 0, 0) != IntPtr.Zero;
            }
            else if (sourceControl is ComboBox combobox)
            {
                // Nur für bearbeitbare ComboBoxen.
                if (combobox.DropDownStyle == ComboBoxStyle.DropDown)
                {
                    hasSelection = combobox.SelectionLength > 0;
                    hasText = combobox.Text.Length > 0;

                    // Abfrage des Undo-Status mit der nativen Windows-API.
                    canUndo = NativeMethods.SendMessage(combobox.Handle, NativeMethods.EM_CANUNDO, 0, 0) != IntPtr.Zero;
                }
            }

            // Das Element "Rückgängig" ist nur verfügbar, wenn eine Änderung vorliegt.
            undoTextBoxMenuItem.Enabled = canUndo;

            // Die folgenden Elemente sind nur auswählbar, wenn Text markiert bzw. vorhanden ist.
            copyTextBoxMenuItem.Enabled = cutTextBoxMenuItem.Enabled = deleteTextBoxMenuItem.Enabled = hasSelection;
            selectAllTextBoxMenuItem.Enabled = hasText;
            // Paste availability depends on the clipboard, not on the control's selection.
            pasteTextBoxMenuItem.Enabled = Clipboard.ContainsText();

            // Zusätzliche Steuerfunktionen sind beim Bearbeiten eines mehrzeiligen Feldes interessant.
            searchTextBoxMenuItem.Visible = furtherTextBoxMenuItem.Visible = multilineText;
        }
    }

    /// <summary>
    /// Ermittelt das tatsächlich aktive, fokussierbare Steuerelement durch
    /// rekursives Durchlaufen der Container-Hierarchie (ContainerControl).
    /// </summary>
    private Control GetFocusedControl()
    {
        Control activeControl = ActiveControl;

        while (activeControl is ContainerControl container && container.ActiveControl is not null)
        {
            activeControl = container.ActiveControl;
        }

        return activeControl;
    }

    /// <summary>
    /// Fügt einen Text an der aktuellen Cursorposition in das Quelltextfeld ein und setzt den Cursor danach dahinter.
    /// </summary>
    private void InsertCharacterIntoActiveTextBox(string textToInsert)
    {
        if (contextTextBox.SourceControl is TextBoxBase textBox && !textBox.ReadOnly)
        {
            // The position is taken before replacing, since setting SelectedText moves the caret;
            // inserting "ab" at 5 puts the caret at 7.
            int cursorPos = textBox.SelectionStart;

            // Text ersetzt die vorhandene Auswahl; bei einem einfachen Cursor wird eingefügt.
            textBox.SelectedText = textToInsert;

            // Fokus anwenden
            textBox.Focus();

            // Cursor an die Position nach dem eingefügten Zeichen verschieben und die Auswahl aufheben.
            textBox.SelectionStart = cursorPos + textToInsert.Length;
            textBox.SelectionLength = 0;
        }
    }

    /// <summary>
    /// Öffnet das Fenster "Programm-Einstellungen" mit einem geklonten Arbeitsobjekt und übernimmt die Änderungen bei Bestätigung in die aktive Konfiguration.
    /// </summary>
    private async void OptionsToolStripMenuItem_Click(object sender, EventArgs e) => await OpenSettingsAsync();

    private async Task OpenSettingsAsync(bool goToAnrufMon = false)
    {
        // The dialog edits a deep copy, so cancelling leaves the active settings unchanged.
        var settingsClone = _settings.DeepClone();

        using FrmProgSettings settingsForm = new(settingsClone);

        if (goToAnrufMon)
        {
            settingsForm.SelectAnrufMonTab();
        }

        if (settingsForm.ShowDialog(this) == DialogResult.OK)
        {
            // Follow-up steps read _settings, so the assignment must come first; the hotkey and
            // call monitor are rebuilt from the new values.
            _settings = settingsClone;   // wurde im Formular bearbeitet
            ApplyEditControlsFont();
            DisplayPlaceholderText(_settings.ShowPlaceholderText);
            SetColorScheme();
            ApplyFileWatcherSettings();
            RegisterGlobalHotkey();
            InitFritzMonitor();
            await CheckFritzBoxReachabilityAsync();
            // Saving comes last, after the reachability check has finished.
            SaveConfiguration();
        }
    }

    /// <summary>
    /// Wird beim Klicken im Menü Extras → Beenden ausgelöst.
    /// </summary>
    private async void ExitToolStripMenuItem_Click(object? sender, EventArgs e)
    {
        // Speichern einleiten, sofern die Adress-Datenquelle existiert.

        if (addressBSource is not null)
        {
            // Saving is awaited before closing so the form is not closed while the write is in
            // progress.
            await SaveSQLDatabaseAsync(true, false, false);
        }

        // Hauptformular schließen.
        this.Close();
    }
}
