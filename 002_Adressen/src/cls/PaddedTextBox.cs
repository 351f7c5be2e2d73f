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
