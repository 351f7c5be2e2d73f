using Microsoft.Win32;
using Microsoft.VisualBasic;

namespace Adressen.cls;

/// <summary>
/// Reaches Microsoft Word by late binding through its ProgId, so no Office interop assembly is needed:
/// fills the bookmarks of the active document and connects a mail-merge data source. Also tells whether
/// Word and LibreOffice are there and explains the bookmark names.
/// </summary>
public static class WordManager
{
    private const string WordProgId = "Word.Application";
    private const int WdFormLetters = 0;

    /// <summary>
    /// True when the ProgId "Word.Application" makes an automation object. Where Word is registered this
    /// starts Word's automation server if it does not run yet; the transfer then uses that instance.
    /// </summary>
    public static bool IsWordInstalled
    {
        get
        {
            try { return Interaction.CreateObject(WordProgId) != null; }
            catch (Exception) { return false; }
        }
    }

    /// <summary>True when LibreOffice has registered its program folder (the key LibreProcess also reads).</summary>
    public static bool IsLibreOfficeInstalled
    {
        get
        {
            using RegistryKey? key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\LibreOffice\UNO\InstallPath");
            return !string.IsNullOrEmpty(key?.GetValue(null) as string);
        }
    }

    /// <summary>
    /// Writes each text into the bookmark of the same name in Word's active document; bookmarks the
    /// dictionary does not name stay as they are. A line break is passed as "\v", Word's manual line break.
    /// Returns true when the user asks for the settings from the hint shown when nothing could be filled.
    /// </summary>
    public static bool TransferDataToActiveDocument(Dictionary<string, string> bookmarks, IntPtr owner)
    {
        try
        {
            dynamic word = Interaction.CreateObject(WordProgId);
            if (word.Documents.Count == 0)
            {
                word.Visible = true;
                ShowMessage(owner, "Kein Word-Dokument geöffnet", "Öffne in Word das Dokument mit den Textmarken und versuche es erneut.", TaskDialogIcon.Warning);
                return false;
            }
            dynamic document = word.ActiveDocument;
            int filled = 0;
            foreach (KeyValuePair<string, string> bookmark in bookmarks)
            {
                if (!document.Bookmarks.Exists(bookmark.Key)) continue;
                dynamic range = document.Bookmarks.Item(bookmark.Key).Range;
                // Setting the text removes the bookmark in Word; adding it again over the new text keeps
                // the document ready for the next transfer.
                range.Text = bookmark.Value;
                document.Bookmarks.Add(bookmark.Key, range);
                filled++;
            }
            if (filled == 0)
            {
                return ShowBookmarksDialog(owner, [.. bookmarks.Keys], true, $"»{document.Name}« enthält keine passende Textmarke");
            }
            word.Visible = true;
            word.Activate();
        }
        catch (Exception ex)
        {
            ShowMessage(owner, "Übertragung an Word fehlgeschlagen", ex.Message, TaskDialogIcon.Error);
        }
        return false;
    }

    /// <summary>
    /// Opens the main document (a template makes a new document from it; an empty path a blank one) and
    /// attaches the CSV file as its mail-merge data source for form letters.
    /// </summary>
    public static void ConnectMailMergeDataSource(string templatePath, string csvPath, IntPtr owner)
    {
        try
        {
            dynamic word = Interaction.CreateObject(WordProgId);
            word.Visible = true;
            string extension = Path.GetExtension(templatePath).ToLowerInvariant();
            dynamic document = string.IsNullOrEmpty(templatePath) ? word.Documents.Add()
                : extension is ".dotx" or ".dotm" or ".dot" ? word.Documents.Add(templatePath)
                : word.Documents.Open(templatePath);
            document.MailMerge.MainDocumentType = WdFormLetters;
            document.MailMerge.OpenDataSource(csvPath);
            word.Activate();
        }
        catch (Exception ex)
        {
            ShowMessage(owner, "Serienbrief mit Word fehlgeschlagen", ex.Message, TaskDialogIcon.Error);
        }
    }

    /// <summary>
    /// Explains which bookmark names the transfer fills, for the chosen word processor (null: not chosen
    /// yet). Returns true when the user wants to open the settings.
    /// </summary>
    public static bool ShowWordBookmarksInfoDialog(IntPtr owner, string[] keys, bool? wordProcessorProgram)
        => ShowBookmarksDialog(owner, keys, wordProcessorProgram, "Textmarken für die Datenübertragung");

    private static bool ShowBookmarksDialog(IntPtr owner, string[] keys, bool? wordProcessorProgram, string heading)
    {
        string how = wordProcessorProgram switch
        {
            true => "Lege im Word-Dokument Textmarken mit diesen Namen an (Einfügen › Link › Textmarke).",
            false => "Lege im Writer-Dokument Lesezeichen mit diesen Namen an (Einfügen › Lesezeichen).",
            _ => "Lege Textmarken (Word: Einfügen › Link › Textmarke) oder Lesezeichen (Writer: Einfügen › Lesezeichen) mit diesen Namen an."
        };
        string program = wordProcessorProgram switch
        {
            true => "Microsoft Word",
            false => "LibreOffice Writer",
            _ => "bei jeder Übertragung fragen"
        };
        TaskDialogButton settingsButton = new("&Einstellungen…");
        TaskDialogPage page = new()
        {
            Caption = Application.ProductName,
            Heading = heading,
            Text = how + " Strg+W schreibt die Felder der gewählten Adresse in die gleichnamigen Marken des geöffneten Dokuments:\n\n"
                + string.Join(", ", keys),
            Footnote = "Textverarbeitung: " + program,
            Icon = TaskDialogIcon.Information,
            AllowCancel = true,
            SizeToContent = true,
            Buttons = { settingsButton, TaskDialogButton.Close }
        };
        return TaskDialog.ShowDialog(owner, page) == settingsButton;
    }

    private static void ShowMessage(IntPtr owner, string heading, string text, TaskDialogIcon icon)
    {
        TaskDialog.ShowDialog(owner, new TaskDialogPage
        {
            Caption = Application.ProductName,
            Heading = heading,
            Text = text,
            Icon = icon,
            AllowCancel = true,
            Buttons = { TaskDialogButton.OK }
        });
    }
}
