/*
 * Lets the user address one envelope and print it. The constructor fills the controls from the
 * stored envelope options and the given bookmarks, falling back to defaults where a value is
 * missing or out of range. Every change redraws a preview bitmap through the same DrawEnvelope
 * routine that the print page handler uses, so the preview and the printout share one layout in
 * hundredths of an inch. The chosen options are copied back into the settings object only after a
 * print job has been sent without a printer error.
 */
using System.Drawing.Printing;

namespace Adressen.frm
{
    /// <summary>
    /// Addresses an envelope: recipient from the bookmarks EMPFAENGER/ANSCHRIFT (editable), sender, printer,
    /// envelope size, font and position of the recipient block; preview (drawn without a printer) and print. The options are written
    /// into the settings object when the envelope is printed.
    /// </summary>
    public partial class FrmPrintSetting : Form
    {
        /// <summary>
        /// Placeholder entry shown when no printer can be listed; PrintButton_Click refuses to
        /// print while it is selected.
        /// </summary>
        private const string NoPrinter = "(kein Drucker gefunden)";
        /// <summary>
        /// Sizes in millimetres with the long side first; sizeComboBox is filled from this array in
        /// the same order, so a combo index is also an array index.
        /// </summary>
        private static readonly (string Name, int Width, int Height)[] EnvelopeSizes =
            [("DL", 220, 110), ("C6", 162, 114), ("C6/5", 229, 114), ("C5", 229, 162), ("C4", 324, 229)];

        private readonly AppSettings _settings;
        /// <summary>
        /// Owned by the form: it is disposed when the font dialog replaces it and again on close.
        /// </summary>
        private Font _recipientFont;

        public FrmPrintSetting(AppSettings settings, Dictionary<string, string> bookmarks)
        {
            InitializeComponent();
            _settings = settings;
            DialogColorScheme.Apply(this, settings.ColorScheme);
            var options = settings.Envelope ?? new EnvelopeSettings();

            // ANSCHRIFT holds the address lines separated by \v; without it the name alone is used.
            string recipient = bookmarks.TryGetValue("ANSCHRIFT", out var block) && !string.IsNullOrWhiteSpace(block)
                ? block : bookmarks.TryGetValue("EMPFAENGER", out var name) ? name : string.Empty;
            recipientTextBox.Text = recipient.Replace("\v", Environment.NewLine);
            senderTextBox.Text = options.Sender;

            try
            {
                // If listing the printers fails, the list stays empty and the placeholder is added
                // below.
                foreach (string printer in PrinterSettings.InstalledPrinters) printerComboBox.Items.Add(printer);
            }
            catch (Exception ex) when (ex is InvalidPrinterException or System.ComponentModel.Win32Exception or DllNotFoundException) { }
            if (printerComboBox.Items.Count == 0) printerComboBox.Items.Add(NoPrinter);
            // IndexOf returns -1 for a saved printer that is no longer installed, so the first
            // entry is chosen.
            int printerIndex = options.PrinterName == null ? -1 : printerComboBox.Items.IndexOf(options.PrinterName);
            printerComboBox.SelectedIndex = printerIndex >= 0 ? printerIndex : 0;

            sizeComboBox.Items.AddRange(EnvelopeSizes.Select(s => (object)$"{s.Name} ({s.Width} × {s.Height} mm)").ToArray());
            // An unknown or null saved size gives -1, which Math.Max turns into index 0, the DL
            // size.
            sizeComboBox.SelectedIndex = Math.Max(0, Array.FindIndex(EnvelopeSizes, s => s.Name == options.EnvelopeSize));

            // A stored size outside 6 to 48 pt falls back to 12 pt.
            _recipientFont = new Font(string.IsNullOrWhiteSpace(options.FontName) ? "Segoe UI" : options.FontName,
                options.FontSize is >= 6 and <= 48 ? options.FontSize : 12F);
            fontButton.Text = $"{_recipientFont.Name}, {_recipientFont.SizeInPoints:0.#} pt";
            // The saved offsets are clamped so that the Value setter is not given a number above
            // Maximum or below 0.
            leftNumericUpDown.Value = Math.Min(leftNumericUpDown.Maximum, Math.Max(0, options.OffsetLeft));
            topNumericUpDown.Value = Math.Min(topNumericUpDown.Maximum, Math.Max(0, options.OffsetTop));
            UpdatePreview();
        }

        /// <summary>
        /// Math.Max guards against a SelectedIndex of -1.
        /// </summary>
        private (string Name, int Width, int Height) SelectedSize => EnvelopeSizes[Math.Max(0, sizeComboBox.SelectedIndex)];

        /// <summary>
        /// Converts millimetres to hundredths of an inch, e.g. 220 mm gives 220 / 25.4 * 100 =
        /// 866.1, rounded to 866.
        /// </summary>
        private static int Hundredths(int millimetres) => (int)Math.Round(millimetres / 25.4 * 100);

        /// <summary>
        /// Draws sender and recipient in 1/100 inch times the given scale (the printing Graphics' units per 1/100 inch).
        /// </summary>
        private void DrawEnvelope(Graphics g, float scale = 1F)
        {
            using var senderFont = new Font(_recipientFont.FontFamily, 8F);
            // Non-empty sender lines are trimmed and joined into one line, which is drawn 10 mm
            // (39 hundredths) from the top and left edges.
            string senderLine = string.Join(" · ", senderTextBox.Lines.Select(l => l.Trim()).Where(l => l.Length > 0));
            g.DrawString(senderLine, senderFont, Brushes.Black, Hundredths(10) * scale, Hundredths(10) * scale);
            g.DrawString(recipientTextBox.Text, _recipientFont, Brushes.Black,
                Hundredths((int)leftNumericUpDown.Value) * scale, Hundredths((int)topNumericUpDown.Value) * scale);
        }

        private void PrintDocument_PrintPage(object sender, PrintPageEventArgs e) => DrawEnvelope(e.Graphics!, Utils.PreparePrintGraphics(e.Graphics!));

        /// <summary>
        /// The preview is drawn into a bitmap of 100 dpi, so it needs no printer.
        /// </summary>
        private void UpdatePreview()
        {
            // Returns while the recipient font is still unset, for example if a change event fires
            // before the constructor assigns it.
            if (_recipientFont == null) return;
            var size = SelectedSize;
            // At 100 dpi one pixel equals one hundredth of an inch, so DrawEnvelope can draw with
            // scale 1; a DL envelope gives an 866 × 433 pixel bitmap.
            var bitmap = new Bitmap(Hundredths(size.Width), Hundredths(size.Height));
            bitmap.SetResolution(100, 100);
            using (var g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
                DrawEnvelope(g);
                g.DrawRectangle(Pens.Gray, 0, 0, bitmap.Width - 1, bitmap.Height - 1);
            }
            // The old bitmap is disposed before it is replaced.
            previewPictureBox.Image?.Dispose();
            previewPictureBox.Image = bitmap;
        }

        private void Options_Changed(object sender, EventArgs e) => UpdatePreview();

        private void FontButton_Click(object sender, EventArgs e)
        {
            using var fontDialog = new FontDialog { Font = _recipientFont, ShowEffects = false };
            if (fontDialog.ShowDialog(this) != DialogResult.OK) return;
            // The old font is disposed only after the dialog is confirmed; cancelling keeps it.
            _recipientFont.Dispose();
            _recipientFont = fontDialog.Font;
            fontButton.Text = $"{_recipientFont.Name}, {_recipientFont.SizeInPoints:0.#} pt";
            UpdatePreview();
        }

        private void PrintButton_Click(object sender, EventArgs e)
        {
            if (printerComboBox.SelectedItem is not string printer || printer == NoPrinter)
            {
                MessageBox.Show(this, "Es ist kein Drucker installiert.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            try
            {
                printDocument.PrinterSettings.PrinterName = printer;
                var size = SelectedSize;
                // The envelope lies across: its long side is the page width.
                printDocument.DefaultPageSettings.PaperSize = new PaperSize(size.Name, Hundredths(size.Width), Hundredths(size.Height));
                printDocument.DefaultPageSettings.Landscape = false;
                printDocument.Print();
            }
            catch (Exception ex) when (ex is InvalidPrinterException or System.ComponentModel.Win32Exception)
            {
                // After a printer error the dialog stays open and the settings are left unchanged.
                MessageBox.Show(this, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // Reached only once Print has returned; the font size is stored in points.
            _settings.Envelope = new EnvelopeSettings
            {
                Sender = senderTextBox.Text,
                PrinterName = printer,
                EnvelopeSize = SelectedSize.Name,
                FontName = _recipientFont.Name,
                FontSize = _recipientFont.SizeInPoints,
                OffsetLeft = (int)leftNumericUpDown.Value,
                OffsetTop = (int)topNumericUpDown.Value
            };
            DialogResult = DialogResult.OK;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            _recipientFont.Dispose();
            previewPictureBox.Image?.Dispose();
            base.OnFormClosed(e);
        }
    }
}
