using System.Diagnostics;
using System.Net.Http;

namespace Adressen.cls
{
    public static partial class Utils
    {
        private const string DialogCaption = "Adressen";

        /// <summary>Meldung mit Überschrift, Text und OK; das Symbol ist frei (null = keines).</summary>
        public static DialogResult MsgTaskDlg(IntPtr hwnd, string heading, string text, TaskDialogIcon? icon = null)
        {
            var page = new TaskDialogPage
            {
                Caption = DialogCaption,
                Heading = heading,
                Text = text,
                Icon = icon,
                AllowCancel = true,
                SizeToContent = true,
                Buttons = { TaskDialogButton.OK },
            };
            return ToDialogResult(Show(hwnd, page));
        }

        /// <summary>
        /// Meldung mit den gewählten Schaltflächen (z. B. Yes | No) und einer Fußnote (null = keine);
        /// liefert die gedrückte Schaltfläche, Cancel beim Schließen des Fensters.
        /// </summary>
        public static DialogResult MsgTaskDlg(IntPtr hwnd, string heading, string text, string? footnote, Enums.TaskDialogButtons buttons, TaskDialogIcon icon)
        {
            var page = new TaskDialogPage
            {
                Caption = DialogCaption,
                Heading = heading,
                Text = text,
                Icon = icon,
                AllowCancel = true,
                SizeToContent = true,
            };
            if (footnote != null) page.Footnote = footnote;
            if (buttons.HasFlag(Enums.TaskDialogButtons.Yes)) page.Buttons.Add(TaskDialogButton.Yes);
            if (buttons.HasFlag(Enums.TaskDialogButtons.No)) page.Buttons.Add(TaskDialogButton.No);
            if (buttons.HasFlag(Enums.TaskDialogButtons.Ok) || page.Buttons.Count == 0) page.Buttons.Add(TaskDialogButton.OK);
            return ToDialogResult(Show(hwnd, page));
        }

        /// <summary>
        /// Fehlermeldung zu einer Ausnahme: <paramref name="prefixMsg"/> (wenn angegeben) steht vor der
        /// Meldung der Ausnahme; Typ und Aufrufliste stehen unter "Details".
        /// </summary>
        public static void ErrTaskDlg(IntPtr hwnd, Exception ex, string? prefixMsg = null)
        {
            var messages = new List<string>();
            for (Exception? current = ex; current != null; current = current.InnerException)
            {
                if (!messages.Contains(current.Message)) messages.Add(current.Message);
            }
            string text = string.Join("\n", messages);
            var page = new TaskDialogPage
            {
                Caption = DialogCaption,
                Heading = ex.GetType().Name,
                Text = string.IsNullOrEmpty(prefixMsg) ? text : prefixMsg + "\n\n" + text,
                Icon = TaskDialogIcon.Error,
                AllowCancel = true,
                SizeToContent = true,
                Buttons = { TaskDialogButton.OK },
                Expander = new TaskDialogExpander
                {
                    Text = ex.ToString(),
                    CollapsedButtonText = "Details anzeigen",
                    ExpandedButtonText = "Details ausblenden",
                    Position = TaskDialogExpanderPosition.AfterFootnote,
                },
            };
            Show(hwnd, page);
        }

        /// <summary>
        /// Ja/Nein-Frage mit eigenen Beschriftungen. Answer ist true für Ja; Cancel ist true, wenn das
        /// Fenster ohne Antwort geschlossen wurde (Esc, Schließfeld), was etwas anderes als Nein ist.
        /// </summary>
        public static (bool Answer, bool Cancel) YesNo_TaskDialog(IWin32Window owner, string caption, string heading, string text, string yesText = "&Ja", string noText = "&Nein")
        {
            var yesButton = new TaskDialogButton(yesText);
            var noButton = new TaskDialogButton(noText);
            var page = new TaskDialogPage
            {
                Caption = caption,
                Heading = heading,
                Text = text,
                Icon = TaskDialogIcon.ShieldWarningYellowBar,
                AllowCancel = true,
                SizeToContent = true,
                Buttons = { yesButton, noButton },
                DefaultButton = yesButton,
            };
            TaskDialogButton result = Show(owner.Handle, page);
            if (ReferenceEquals(result, yesButton)) return (true, false);
            if (ReferenceEquals(result, noButton)) return (false, false);
            return (false, true);
        }

        /// <summary>Über-Fenster: Name, Programmversion (aus der Assembly), Datenbankversion.</summary>
        public static void HelpMsgTaskDlg(IntPtr hwnd, string appLong, Icon? icon, int dbVersion)
        {
            Version version = typeof(Utils).Assembly.GetName().Version ?? new Version(1, 0, 0);
            using Bitmap? bitmap = icon?.ToBitmap();
            using TaskDialogIcon? ownIcon = bitmap != null ? new TaskDialogIcon(bitmap) : null;
            var page = new TaskDialogPage
            {
                Caption = "Über " + appLong,
                Heading = appLong,
                Text = $"Version {version.ToString(3)}\nDatenbankversion {dbVersion}\n.NET-Laufzeit {Environment.Version}",
                Icon = ownIcon ?? TaskDialogIcon.Information,
                AllowCancel = true,
                SizeToContent = true,
                Buttons = { TaskDialogButton.OK },
            };
            Show(hwnd, page);
        }

        /// <summary>
        /// Fragt vor dem Löschen eines Google-Kontakts. Ergebnis: (weiter fragen, löschen). Ist
        /// <paramref name="askBeforeDelete"/> false, wird ohne Frage gelöscht.
        /// </summary>
        public static (bool askBeforeDelete, bool doIt) AskBeforeDeleteContact(IntPtr hwnd, Contact contact, bool askBeforeDelete, bool canUndo)
        {
            if (!askBeforeDelete) return (false, true);
            return AskBeforeDelete(hwnd, "Soll der Kontakt gelöscht werden?", contact.DisplayName, canUndo);
        }

        /// <summary>Fragt vor dem Löschen einer Adresse. Ergebnis: (weiter fragen, löschen).</summary>
        public static (bool askBeforeDelete, bool doIt) AskBeforeDeleteAddress(IntPtr hwnd, Adresse adresse, bool askBeforeDelete, bool canUndo)
        {
            if (!askBeforeDelete) return (false, true);
            return AskBeforeDelete(hwnd, "Soll die Adresse gelöscht werden?", adresse.DisplayName, canUndo);
        }

        /// <param name="canUndo">
        /// true: die Löschung lässt sich bis zum Speichern rückgängig machen (lokale Adressen);
        /// false: sie wirkt sofort (Google).
        /// </param>
        private static (bool askBeforeDelete, bool doIt) AskBeforeDelete(IntPtr hwnd, string heading, string name, bool canUndo)
        {
            var verification = new TaskDialogVerificationCheckBox { Text = "&Nicht mehr fragen" };
            var page = new TaskDialogPage
            {
                Caption = DialogCaption,
                Heading = heading,
                Text = (string.IsNullOrWhiteSpace(name) ? string.Empty : name + "\n\n")
                       + (canUndo ? "Bis zum Speichern kann das Löschen rückgängig gemacht werden."
                                  : "Das Löschen kann nicht rückgängig gemacht werden."),
                Icon = canUndo ? TaskDialogIcon.Warning : TaskDialogIcon.ShieldWarningYellowBar,
                AllowCancel = true,
                SizeToContent = true,
                Verification = verification,
                Buttons = { TaskDialogButton.Yes, TaskDialogButton.No },
            };
            bool doIt = Show(hwnd, page) == TaskDialogButton.Yes;
            return (!verification.Checked, doIt);
        }

        /// <summary>Welches Textprogramm? true = Word, false = LibreOffice, null = abgebrochen.</summary>
        public static bool? AskWordProcessingProgram(IntPtr hwnd)
        {
            var word = new TaskDialogCommandLinkButton("&Microsoft Word");
            var libre = new TaskDialogCommandLinkButton("&LibreOffice Writer");
            var page = new TaskDialogPage
            {
                Caption = DialogCaption,
                Heading = "Welches Textprogramm soll verwendet werden?",
                Text = "Die Auswahl lässt sich in den Einstellungen dauerhaft festlegen.",
                Icon = TaskDialogIcon.Information,
                AllowCancel = true,
                SizeToContent = true,
                Buttons = { word, libre, TaskDialogButton.Cancel },
            };
            TaskDialogButton result = Show(hwnd, page);
            if (ReferenceEquals(result, word)) return true;
            if (ReferenceEquals(result, libre)) return false;
            return null;
        }

        /// <summary>
        /// Führt <paramref name="work"/> aus, während ein Fortschrittsfenster mit "Abbrechen" offen ist.
        /// Liefert true, wenn die Arbeit vollständig lief. Ein Abbruch ergibt false; ein Fehler wird
        /// hier gemeldet und ergibt ebenfalls false, nichts davon erreicht den Aufrufer.
        /// </summary>
        public static Task<bool> RunWithProgressDialogAsync(IWin32Window owner, string caption, string text, Func<CancellationToken, Task> work)
        {
            using var cts = new CancellationTokenSource();
            var cancelButton = new TaskDialogButton("Abbrechen", true, allowCloseDialog: false);
            var page = new TaskDialogPage
            {
                Caption = caption,
                Heading = "Bitte warten…",
                Text = text,
                ProgressBar = new TaskDialogProgressBar(TaskDialogProgressBarState.Marquee),
                AllowCancel = false,
                SizeToContent = true,
                Buttons = { cancelButton },
            };
            // Das Fenster bleibt offen, bis die Arbeit den Abbruch bemerkt hat.
            cancelButton.Click += (_, _) =>
            {
                cts.Cancel();
                cancelButton.Enabled = false;
                page.Text = "Wird abgebrochen…";
            };

            bool completed = false;
            Exception? error = null;
            bool started = false;
            // The end of the work closes the dialog from whichever thread it ends on (Close marshals
            // to the dialog), so it does not wait for a particular synchronization context.
            page.Created += (_, _) =>
            {
                if (started) return;
                started = true;
                Task task;
                try
                {
                    task = work(cts.Token);
                }
                catch (Exception ex)
                {
                    task = Task.FromException(ex);
                }
                task.ContinueWith(t =>
                {
                    Exception? failure = t.Exception?.InnerExceptions.Count == 1 ? t.Exception.InnerException : t.Exception;
                    if (failure != null && failure is not OperationCanceledException) error = failure;
                    else if (t.Status == TaskStatus.RanToCompletion) completed = !cts.IsCancellationRequested;
                    page.BoundDialog?.Close();
                }, TaskScheduler.Default);
            };

            TaskDialog.ShowDialog(owner, page, TaskDialogStartupLocation.CenterOwner);
            if (error != null) ErrTaskDlg(owner?.Handle ?? IntPtr.Zero, error);
            return Task.FromResult(completed);
        }

        /// <summary>Öffnet eine Datei mit ihrem Programm; meldet eine fehlende Datei oder einen Fehler selbst.</summary>
        public static void StartFile(IntPtr hwnd, string path)
        {
            if (!File.Exists(path))
            {
                MsgTaskDlg(hwnd, "Datei nicht gefunden", path, TaskDialogIcon.Warning);
                return;
            }
            Start(hwnd, path, $"Die Datei '{path}' konnte nicht geöffnet werden.");
        }

        /// <summary>Öffnet einen Ordner im Dateimanager; meldet einen fehlenden Ordner oder einen Fehler selbst.</summary>
        public static void StartDir(IntPtr hwnd, string path)
        {
            if (string.IsNullOrEmpty(path) || !Directory.Exists(path))
            {
                MsgTaskDlg(hwnd, "Ordner nicht gefunden", string.IsNullOrEmpty(path) ? "(kein Ordner angegeben)" : path, TaskDialogIcon.Warning);
                return;
            }
            Start(hwnd, path, $"Der Ordner '{path}' konnte nicht geöffnet werden.");
        }

        /// <summary>Öffnet eine Internetadresse im Browser; meldet einen Fehler selbst.</summary>
        public static void StartLink(IntPtr hwnd, string url) =>
            Start(hwnd, url, $"Die Adresse '{url}' konnte nicht geöffnet werden.");

        private static void Start(IntPtr hwnd, string target, string errorText)
        {
            try
            {
                ShellOpen(target);
            }
            catch (Exception ex)
            {
                ErrTaskDlg(hwnd, ex, prefixMsg: errorText);
            }
        }

        /// <summary>
        /// Öffnet eine Datei, einen Ordner oder eine Adresse mit ihrem Programm: unter Windows über die Shell, sonst über
        /// xdg-open (Monos Shell-Start öffnet dort weder Dokumente noch Adressen).
        /// </summary>
        public static void ShellOpen(string target)
        {
            using Process? _ = Process.Start(Environment.OSVersion.Platform == PlatformID.Win32NT
                ? new ProcessStartInfo(target) { UseShellExecute = true }
                : new ProcessStartInfo("xdg-open", "'" + target.Replace("'", "'\\''") + "'") { UseShellExecute = false });
        }

        /// <summary>
        /// Setzt Lage und Größe eines Fensters aus einer gespeicherten Platzierung, wenn diese auf
        /// einem der Bildschirme liegt. Null lässt das Fenster, wie es ist.
        /// </summary>
        public static void RestoreWindowBounds(Form form, WindowPlacement? placement)
        {
            if (placement == null) return;
            var bounds = new Rectangle(placement.X, placement.Y, placement.Width, placement.Height);
            if (!Screen.AllScreens.Any(s => s.WorkingArea.IntersectsWith(bounds))) return;
            form.StartPosition = FormStartPosition.Manual;
            if (bounds.Width > 0 && bounds.Height > 0) form.Bounds = bounds;
            else form.Location = bounds.Location;
        }

        /// <summary>
        /// Vor dem Laden der Google-Kontakte: Gibt es die Zugangsdatei (client secret), und antwortet
        /// der Google-Server (GoogleEndpoints.PeopleBaseUri, Umgebungsvariable ADRESSEN_GOOGLE_BASE)?
        /// Jede HTTP-Antwort gilt als erreichbar. Ein Mangel wird gemeldet und ergibt false.
        /// </summary>
        public static async Task<bool> GoogleConnectionCheckAsync(IntPtr hwnd, string secretPath)
        {
            if (!File.Exists(secretPath))
            {
                MsgTaskDlg(hwnd, "Google-Zugangsdatei fehlt",
                    $"Die Datei mit den Zugangsdaten wurde nicht gefunden:\n{secretPath}", TaskDialogIcon.ShieldErrorRedBar);
                return false;
            }

            string address = GoogleEndpoints.PeopleBaseUri;
            using var timeout = new CancellationTokenSource(TimeSpan.FromSeconds(10));
            try
            {
                using var request = new HttpRequestMessage(HttpMethod.Get, address);
                using var response = await HttpService.Client.SendAsync(request, HttpCompletionOption.ResponseHeadersRead, timeout.Token);
                return true;
            }
            catch (Exception ex) when (ex is HttpRequestException or OperationCanceledException or System.Net.WebException or IOException)
            {
                MsgTaskDlg(hwnd, "Google ist nicht erreichbar",
                    $"Keine Verbindung zu {address}\nBitte die Internetverbindung prüfen.", TaskDialogIcon.ShieldWarningYellowBar);
                return false;
            }
        }

        /// <summary>Zeigt eine Seite modal; aus einem anderen Thread über den Thread des Besitzers.</summary>
        private static TaskDialogButton Show(IntPtr hwnd, TaskDialogPage page)
        {
            Control? owner = hwnd == IntPtr.Zero ? null : Control.FromHandle(hwnd);
            if (owner != null && owner.InvokeRequired)
            {
                return (TaskDialogButton)owner.Invoke(new Func<TaskDialogButton>(() => TaskDialog.ShowDialog(hwnd, page, TaskDialogStartupLocation.CenterOwner)));
            }
            return TaskDialog.ShowDialog(hwnd, page, TaskDialogStartupLocation.CenterOwner);
        }

        private static DialogResult ToDialogResult(TaskDialogButton button)
        {
            if (button == TaskDialogButton.Yes) return DialogResult.Yes;
            if (button == TaskDialogButton.No) return DialogResult.No;
            if (button == TaskDialogButton.OK) return DialogResult.OK;
            return DialogResult.Cancel;
        }
    }
}
