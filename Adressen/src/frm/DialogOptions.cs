namespace Adressen.frm
{
    /// <summary>
    /// Envelope options of FrmPrintSetting, kept in AppSettings.Envelope.
    /// </summary>
    public class EnvelopeSettings
    {
        public string Sender { get; set; } = string.Empty;
        public string? PrinterName { get; set; }
        /// <summary>Name of the envelope size (DL, C6, C6/5, C5, C4).</summary>
        public string EnvelopeSize { get; set; } = "DL";
        public string FontName { get; set; } = "Segoe UI";
        public float FontSize { get; set; } = 12;
        /// <summary>Position of the recipient block from the left and top edge, in millimetres.</summary>
        public int OffsetLeft { get; set; } = 110;
        public int OffsetTop { get; set; } = 50;
    }

    /// <summary>
    /// A copy scheme of FrmCopyScheme: a text with {Feld} placeholders for the bookmark fields, kept in
    /// AppSettings.CopySchemes (the scheme used last comes first).
    /// </summary>
    public class CopyScheme
    {
        public string Name { get; set; } = string.Empty;
        public string Template { get; set; } = string.Empty;
    }
}
