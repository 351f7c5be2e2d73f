using System.ComponentModel;

namespace Adressen.cls
{
    /// <summary>
    /// TextBox mit eingebautem Innenabstand links und rechts. Der Abstand wird bei jedem neuen
    /// Fensterhandle (z. B. nach einem Wechsel von BorderStyle) und nach jedem Schriftwechsel
    /// erneut gesetzt, weil das native Eingabefeld ihn dabei verwirft.
    /// </summary>
    [DesignerCategory("Code")]
    public class PaddedTextBox : TextBox
    {
        private const int WM_PAINT = 0x000F;
        private string _placeholderText = string.Empty;

        /// <summary>
        /// Grauer Hinweistext, solange die Box leer ist und keinen Fokus hat (wie TextBox.PlaceholderText
        /// neuerer .NET-Versionen, das net48 fehlt).
        /// </summary>
        [DefaultValue("")]
        public string PlaceholderText
        {
            get => _placeholderText;
            set
            {
                value ??= string.Empty;
                if (value == _placeholderText) return;
                _placeholderText = value;
                Invalidate();
            }
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            // The native edit control paints without OnPaint, so the hint is drawn over its result.
            if (m.Msg == WM_PAINT && _placeholderText.Length > 0 && TextLength == 0 && !Focused) DrawPlaceholder();
        }

        private void DrawPlaceholder()
        {
            using var graphics = CreateGraphics();
            var bounds = ClientRectangle;
            bounds.Inflate(-TextMargins.Margin, 0);
            var flags = TextFormatFlags.NoPadding | TextFormatFlags.EndEllipsis | (Multiline ? TextFormatFlags.WordBreak : TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine)
                | (TextAlign == HorizontalAlignment.Right ? TextFormatFlags.Right : TextAlign == HorizontalAlignment.Center ? TextFormatFlags.HorizontalCenter : TextFormatFlags.Left);
            // Halfway between text and background colour, so the hint is readable in light and dark mode.
            var hint = Color.FromArgb((ForeColor.R + BackColor.R) / 2, (ForeColor.G + BackColor.G) / 2, (ForeColor.B + BackColor.B) / 2);
            TextRenderer.DrawText(graphics, _placeholderText, Font, bounds, hint, flags);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (_placeholderText.Length > 0) Invalidate();
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            if (_placeholderText.Length > 0) Invalidate();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            if (_placeholderText.Length > 0) Invalidate();
        }

        protected override void OnContextMenuStripChanged(EventArgs e)
        {
            base.OnContextMenuStripChanged(e);
            // Mono's TextBox brings its own ContextMenu, which would be shown instead of the strip.
            if (ContextMenuStrip != null) ContextMenu = null;
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            ApplyTextMargins();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            ApplyTextMargins();
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            Invalidate();
        }

        protected override void OnForeColorChanged(EventArgs e)
        {
            base.OnForeColorChanged(e);
            Invalidate();
        }

        private void ApplyTextMargins()
        {
            if (!IsHandleCreated) return;
            // The message goes through the control's own window procedure, so no native import is
            // needed. Text boxes that draw themselves (Mono) ignore it.
            var message = TextMargins.CreateMessage(Handle);
            WndProc(ref message);
        }
    }

    /// <summary>MaskedTextBox mit demselben eingebauten Innenabstand wie <see cref="PaddedTextBox"/>.</summary>
    [DesignerCategory("Code")]
    public class PaddedMaskedTextBox : MaskedTextBox
    {
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            ApplyTextMargins();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            ApplyTextMargins();
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            Invalidate();
        }

        protected override void OnForeColorChanged(EventArgs e)
        {
            base.OnForeColorChanged(e);
            Invalidate();
        }

        private void ApplyTextMargins()
        {
            if (!IsHandleCreated) return;
            var message = TextMargins.CreateMessage(Handle);
            WndProc(ref message);
        }
    }

    /// <summary>Die Nachricht EM_SETMARGINS für den linken und rechten Innenabstand.</summary>
    internal static class TextMargins
    {
        private const int EM_SETMARGINS = 0xD3;
        private const int EC_LEFTMARGIN = 0x1;
        private const int EC_RIGHTMARGIN = 0x2;

        /// <summary>Innenabstand in Pixeln auf jeder Seite.</summary>
        internal const int Margin = 4;

        internal static Message CreateMessage(IntPtr handle)
        {
            // The low word of lParam holds the left margin, the high word the right margin.
            return Message.Create(handle, EM_SETMARGINS, (IntPtr)(EC_LEFTMARGIN | EC_RIGHTMARGIN), (IntPtr)(Margin | (Margin << 16)));
        }
    }
}
