using System.ComponentModel;
using System.Drawing.Drawing2D;

namespace Adressen.cls
{
    /// <summary>
    /// PictureBox, die ihr Bild so groß wie möglich ohne Verzerrung zeigt, waagerecht mittig und
    /// oben bündig. Das Bild gehört dem Aufrufer: die Box gibt es nie frei.
    /// </summary>
    [DesignerCategory("Code")]
    public class TopAlignZoomPictureBox : PictureBox
    {
        private Image? _image;

        public TopAlignZoomPictureBox()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
        }

        /// <summary>Das angezeigte Bild; es wird selbst gezeichnet, nicht von der PictureBox.</summary>
        public new Image? Image
        {
            get => _image;
            set
            {
                if (ReferenceEquals(_image, value)) return;
                _image = value;
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
            var bounds = GetImageBounds();
            if (_image == null || bounds.IsEmpty) return;
            pe.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
            pe.Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
            pe.Graphics.DrawImage(_image, bounds);
        }

        /// <summary>Zielrechteck des Bildes: eingepasst, mittig, oben bündig.</summary>
        internal Rectangle GetImageBounds()
        {
            var area = ClientRectangle;
            if (_image == null || _image.Width <= 0 || _image.Height <= 0 || area.Width <= 0 || area.Height <= 0)
                return Rectangle.Empty;
            float scale = Math.Min((float)area.Width / _image.Width, (float)area.Height / _image.Height);
            int width = (int)Math.Round(_image.Width * scale);
            int height = (int)Math.Round(_image.Height * scale);
            return new Rectangle(area.X + (area.Width - width) / 2, area.Y, width, height);
        }
    }
}
