namespace Adressen.frm
{
    /// <summary>
    /// Gives a dialog the background and text colour of the main window's colour scheme
    /// (see FrmAdressen.SetColorScheme). Child controls take the form's colours unless they set their own.
    /// </summary>
    internal static class DialogColorScheme
    {
        internal static void Apply(Form form, string? colorScheme)
        {
            // Any scheme name other than blue, pale or dark, including null, keeps the default colours.
            (form.BackColor, form.ForeColor) = colorScheme switch
            {
                "blue" => (SystemColors.GradientInactiveCaption, SystemColors.ControlText),
                "pale" => (SystemColors.ControlLightLight, SystemColors.ControlText),
                "dark" => (SystemColors.ControlDark, SystemColors.HighlightText),
                _ => (SystemColors.Control, SystemColors.ControlText)
            };
        }
    }
}
