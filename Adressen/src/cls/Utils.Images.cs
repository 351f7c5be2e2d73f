using System.Drawing.Drawing2D;
using System.Drawing.Imaging;

namespace Adressen.cls
{
    public static partial class Utils
    {
        /// <summary>EXIF-Tag "Orientation".</summary>
        private const int ExifOrientationId = 0x0112;

        /// <summary>
        /// Neues Bild mit der Breite <paramref name="maxWidth"/> und der Höhe im selben
        /// Seitenverhältnis. Das Original bleibt unverändert und wird nicht freigegeben.
        /// </summary>
        public static Image? SkaliereBildDaten(Image image, int maxWidth)
        {
            int height = Math.Max(1, (int)Math.Round(image.Height * (double)maxWidth / image.Width));
            return Zeichne(image, new Rectangle(0, 0, image.Width, image.Height), maxWidth, height);
        }

        /// <summary>
        /// Schneidet das Bild auf ein Quadrat mit der kürzeren Kante zu (neues Bild). Bei einem
        /// Hochformat entscheidet <paramref name="newAlignToBottom"/>, was bleibt: null = oben,
        /// false = Mitte, true = unten. Ein Querformat wird mittig beschnitten.
        /// </summary>
        public static Image BeschneideZuQuadrat(Image image, bool? newAlignToBottom)
        {
            int side = Math.Min(image.Width, image.Height);
            int x = (image.Width - side) / 2;
            int y = newAlignToBottom switch
            {
                null => 0,
                false => (image.Height - side) / 2,
                true => image.Height - side,
            };
            return Zeichne(image, new Rectangle(x, y, side, side), side, side);
        }

        /// <summary>
        /// Verkleinert das Bild so, dass die längere Kante höchstens <paramref name="maxSize"/>
        /// Pixel misst, im selben Seitenverhältnis (so lädt Google Kontaktfotos). Immer ein neues Bild.
        /// </summary>
        public static Image ReduziereWieGoogle(Image image, int maxSize)
        {
            double factor = Math.Min(1.0, (double)maxSize / Math.Max(image.Width, image.Height));
            int width = Math.Max(1, (int)Math.Round(image.Width * factor));
            int height = Math.Max(1, (int)Math.Round(image.Height * factor));
            return Zeichne(image, new Rectangle(0, 0, image.Width, image.Height), width, height);
        }

        /// <summary>
        /// Dreht bzw. spiegelt das Bild an Ort und Stelle nach seinem EXIF-Tag "Orientation" und
        /// setzt den Tag danach auf 1, damit die Drehung nicht doppelt angewandt wird.
        /// </summary>
        public static void WendeExifOrientierungAn(Image image)
        {
            if (!image.PropertyIdList.Contains(ExifOrientationId)) return;
            PropertyItem item = image.GetPropertyItem(ExifOrientationId);
            if (item.Value == null || item.Value.Length < 2) return;
            int orientation = BitConverter.ToUInt16(item.Value, 0);
            RotateFlipType? rotation = orientation switch
            {
                2 => RotateFlipType.RotateNoneFlipX,
                3 => RotateFlipType.Rotate180FlipNone,
                4 => RotateFlipType.Rotate180FlipX,
                5 => RotateFlipType.Rotate90FlipX,
                6 => RotateFlipType.Rotate90FlipNone,
                7 => RotateFlipType.Rotate270FlipX,
                8 => RotateFlipType.Rotate270FlipNone,
                _ => null,
            };
            if (rotation == null) return;
            image.RotateFlip(rotation.Value);
            item.Value = BitConverter.GetBytes((ushort)1);
            item.Len = 2;
            try
            {
                image.SetPropertyItem(item);
            }
            catch (Exception ex) when (ex is NotSupportedException or ArgumentException)
            {
                // Mono's GDI+ cannot write EXIF tags; the tag then goes away instead.
                image.RemovePropertyItem(ExifOrientationId);
            }
        }

        private static Bitmap Zeichne(Image image, Rectangle source, int width, int height)
        {
            var bitmap = new Bitmap(width, height);
            if (image.HorizontalResolution > 0 && image.VerticalResolution > 0)
                bitmap.SetResolution(image.HorizontalResolution, image.VerticalResolution);
            using (var graphics = Graphics.FromImage(bitmap))
            using (var attributes = new ImageAttributes())
            {
                graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
                graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
                graphics.CompositingQuality = CompositingQuality.HighQuality;
                // Kacheln verhindert einen hellen Saum am Rand beim Verkleinern.
                attributes.SetWrapMode(WrapMode.TileFlipXY);
                graphics.DrawImage(image, new Rectangle(0, 0, width, height), source.X, source.Y, source.Width, source.Height, GraphicsUnit.Pixel, attributes);
            }
            return bitmap;
        }
    }
}
