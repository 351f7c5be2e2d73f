/*
 * The AddressData setter renders the record once into a page-sized bitmap at 100 dpi through
 * DrawCard, and the picture box shows that bitmap. Printing calls the same DrawCard on the printer
 * graphics with scaled margin bounds, so preview and print share one layout. Zooming switches the
 * picture box between a docked Zoom mode that fits the page and a fixed-size stretched mode sized
 * from _zoom. The picture box owns the bitmap, which is disposed when it is replaced or when the
 * form closes. Printing draws whatever AddressData holds, which is an empty record until it is
 * set.
 */
using System.Drawing.Printing;

namespace Adressen.frm
{
    /// <summary>
    /// Print preview of one record card (title, name, address and communication blocks, groups, notes);
    /// empty fields are left out. The preview can be zoomed and printed.
    /// </summary>
    public partial class FrmSinglePrintPreview : Form
    {
        /// <summary>
        /// The values of one record as the edit controls show them, in (label, value) pairs.
        /// </summary>
        public class AddressPrintData
        {
            public string Title { get; set; } = string.Empty;
            public List<string> Groups { get; set; } = [];
            public List<(string Label, string Value)> NameFields { get; set; } = [];
            /// <summary>
            /// Pairs whose value is empty or whitespace are dropped when drawn; the label goes in
            /// the left column.
            /// </summary>
            public List<(string Label, string Value)> AnschriftFields { get; set; } = [];
            public List<(string Label, string Value)> KommFields { get; set; } = [];
            public string Notes { get; set; } = string.Empty;
        }

        // An A4 page with margins of one inch, in 1/100 inch (the unit of printing).
        private static readonly Size PageSize = new(827, 1169);
        /// <summary>
        /// 100 + 627 leaves 100 on the right of 827, and 100 + 969 leaves 100 below 1169.
        /// </summary>
        private static readonly Rectangle PageMargins = new(100, 100, 627, 969);

        /// <summary>
        /// Never null, because the setter replaces null with an empty record.
        /// </summary>
        private AddressPrintData _addressData = new();
        /// <summary>
        /// Scale from bitmap pixels to screen pixels, kept within 0.1..4.0; only used while the
        /// picture box is not docked.
        /// </summary>
        private double _zoom = 1.0;

        public FrmSinglePrintPreview(int height)
        {
            InitializeComponent();
            // The preview takes the height of the main window and the proportions of a page.
            Height = Math.Max(MinimumSize.Height, height);
            // The width is 0.8 of the height, so a height of 900 gives 720. Both values are kept
            // at or above MinimumSize.
            Width = Math.Max(MinimumSize.Width, (int)(Height * 0.8));
        }

        public AddressPrintData AddressData
        {
            get => _addressData;
            set
            {
                _addressData = value ?? new AddressPrintData();
                Text = $"Druckvorschau – {_addressData.Title}";
                // The preview is drawn into a bitmap of 100 dpi, so it needs no printer.
                var page = new Bitmap(PageSize.Width, PageSize.Height);
                // At 100 dpi one pixel is 1/100 inch, so fonts given in points measure in the same
                // units as PageSize and PageMargins.
                page.SetResolution(100, 100);
                using (var g = Graphics.FromImage(page))
                {
                    g.Clear(Color.White);
                    DrawCard(g, PageMargins);
                }
                // The old bitmap is disposed before it is replaced, so repeated assignments do not
                // leak images.
                previewPictureBox.Image?.Dispose();
                previewPictureBox.Image = page;
            }
        }

        /// <summary>
        /// y is a running cursor that each block moves down. Values and notes are clipped to the
        /// space left above bounds.Bottom; headings and labels are not.
        /// </summary>
        private void DrawCard(Graphics g, Rectangle bounds)
        {
            float y = bounds.Top;
            using var titleFont = new Font("Segoe UI", 16F, FontStyle.Bold);
            using var headFont = new Font("Segoe UI", 11F, FontStyle.Bold);
            using var textFont = new Font("Segoe UI", 10F);
            // With a width of 627 the label column is about 188, and values wrap in the remaining
            // 439.
            float labelWidth = bounds.Width * 0.3F;

            g.DrawString(_addressData.Title, titleFont, Brushes.Black, bounds.Left, y);
            y += titleFont.GetHeight(g) * 1.5F;

            void Block(string heading, IEnumerable<(string Label, string Value)> fields)
            {
                // A block whose values are all blank draws nothing, not even its heading.
                var filled = fields.Where(f => !string.IsNullOrWhiteSpace(f.Value)).ToList();
                if (filled.Count == 0) return;
                g.DrawString(heading, headFont, Brushes.Black, bounds.Left, y);
                y += headFont.GetHeight(g) * 1.2F;
                foreach (var (label, value) in filled)
                {
                    g.DrawString(label, textFont, Brushes.DimGray, bounds.Left, y);
                    // The height is the space left down to the bottom; Max keeps it from going
                    // negative once y has passed the bottom.
                    var valueRect = new RectangleF(bounds.Left + labelWidth, y, bounds.Width - labelWidth, Math.Max(0, bounds.Bottom - y));
                    g.DrawString(value, textFont, Brushes.Black, valueRect);
                    // The cursor moves by the wrapped height of the value at the same width, so a
                    // multi-line value pushes the next row down; the label's height is not
                    // counted.
                    y += g.MeasureString(value, textFont, (int)valueRect.Width).Height;
                }
                y += textFont.GetHeight(g) * 0.8F;
            }

            Block("Name", _addressData.NameFields);
            Block("Anschrift", _addressData.AnschriftFields);
            Block("Kommunikation", _addressData.KommFields);
            // All groups become one comma-separated row; an empty list joins to "", so the whole
            // block is left out.
            Block("Gruppen", [("Mitglied in", string.Join(", ", _addressData.Groups))]);
            if (!string.IsNullOrWhiteSpace(_addressData.Notes) && y < bounds.Bottom)
            {
                g.DrawString("Notizen", headFont, Brushes.Black, bounds.Left, y);
                y += headFont.GetHeight(g) * 1.2F;
                g.DrawString(_addressData.Notes, textFont, Brushes.Black,
                    new RectangleF(bounds.Left, y, bounds.Width, Math.Max(0, bounds.Bottom - y)));
            }
        }

        private void PrintDocument_PrintPage(object sender, PrintPageEventArgs e)
        {
            // The margin rectangle is multiplied by the factor Utils.PreparePrintGraphics returns
            // before DrawCard uses it as bounds.
            float scale = Utils.PreparePrintGraphics(e.Graphics!);
            var m = e.MarginBounds;
            DrawCard(e.Graphics!, Rectangle.Round(new RectangleF(m.X * scale, m.Y * scale, m.Width * scale, m.Height * scale)));
        }

        private void PrintButton_Click(object sender, EventArgs e)
        {
            // With no printer installed, a warning is shown and the print dialog is never opened.
            if (PrinterSettings.InstalledPrinters.Count == 0)
            {
                MessageBox.Show(this, "Es ist kein Drucker installiert.", "Drucken", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // The dialog writes the chosen printer and its options into printDocument, which Print
            // then uses.
            using var printDialog = new PrintDialog { Document = printDocument, UseEXDialog = true };
            if (printDialog.ShowDialog(this) != DialogResult.OK) return;
            try
            {
                printDocument.Print();
            }
            catch (Exception ex) when (ex is InvalidPrinterException or System.ComponentModel.Win32Exception)
            {
                MessageBox.Show(this, ex.Message, "Drucken", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void CloseButton_Click(object sender, EventArgs e) => Close();

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Escape closes the preview by itself, because the form has no cancel button.
            if (keyData == Keys.Escape)
            {
                Close();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// When the picture box is docked, zoom is a factor relative to the fitted size; otherwise
        /// it is absolute. For a 540×650 panel the fit is min(0.653, 0.556) = 0.556, and zooming in
        /// gives 0.695, a 574×812 picture.
        /// </summary>
        private void SetZoom(double zoom)
        {
            // From the fitted view, zooming starts at the size the page has on screen.
            if (previewPictureBox.Dock == DockStyle.Fill)
            {
                _zoom = Math.Min((double)previewPanel.ClientSize.Width / PageSize.Width, (double)previewPanel.ClientSize.Height / PageSize.Height);
                zoom *= _zoom;
            }
            // Clamped to 0.1..4.0, and the picture box is then sized explicitly so that the panel
            // can scroll.
            _zoom = Math.Min(4.0, Math.Max(0.1, zoom));
            previewPictureBox.Dock = DockStyle.None;
            previewPictureBox.SizeMode = PictureBoxSizeMode.StretchImage;
            previewPictureBox.Size = new Size((int)(PageSize.Width * _zoom), (int)(PageSize.Height * _zoom));
        }

        private void ZoomInButton_Click(object sender, EventArgs e) => SetZoom(previewPictureBox.Dock == DockStyle.Fill ? 1.25 : _zoom * 1.25);

        /// <summary>
        /// 0.8 is 1/1.25, so zooming in and then out returns to the same size.
        /// </summary>
        private void ZoomOutButton_Click(object sender, EventArgs e) => SetZoom(previewPictureBox.Dock == DockStyle.Fill ? 0.8 : _zoom / 1.25);

        /// <summary>
        /// Returns to the fitted view. _zoom is kept, but the next zoom recomputes it from the fit.
        /// </summary>
        private void ZoomFitButton_Click(object sender, EventArgs e)
        {
            previewPictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            previewPictureBox.Dock = DockStyle.Fill;
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // The form disposes the bitmap it created, since the picture box does not do that
            // itself.
            previewPictureBox.Image?.Dispose();
            base.OnFormClosed(e);
        }
    }
}
