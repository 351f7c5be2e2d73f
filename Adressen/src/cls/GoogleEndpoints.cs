namespace Adressen.cls
{
    /// <summary>
    /// Adressen der Google-Dienste (People API, Anmeldeseite und Token-Endpunkt). Die Umgebungsvariablen
    /// ADRESSEN_GOOGLE_BASE, ADRESSEN_GOOGLE_AUTH und ADRESSEN_GOOGLE_TOKEN lenken sie auf einen anderen Server,
    /// z. B. den Stand-in unter stubs/GoogleServer auf 127.0.0.1.
    /// </summary>
    public static class GoogleEndpoints
    {
        public const string BaseVariable = "ADRESSEN_GOOGLE_BASE";
        public const string TokenVariable = "ADRESSEN_GOOGLE_TOKEN";
        public const string AuthorizationVariable = "ADRESSEN_GOOGLE_AUTH";

        /// <summary>Basisadresse der People API, endet mit "/".</summary>
        public static string PeopleBaseUri
        {
            get
            {
                var value = Environment.GetEnvironmentVariable(BaseVariable);
                if (string.IsNullOrWhiteSpace(value)) { return "https://people.googleapis.com/"; }
                return value.EndsWith('/') ? value : value + "/";
            }
        }

        /// <summary>Adresse, an der Zugriffstoken ausgestellt und erneuert werden.</summary>
        public static string TokenServerUrl
        {
            get
            {
                var value = Environment.GetEnvironmentVariable(TokenVariable);
                return string.IsNullOrWhiteSpace(value) ? "https://oauth2.googleapis.com/token" : value;
            }
        }

        /// <summary>Anmeldeseite, die der Browser bei der ersten Anmeldung öffnet.</summary>
        public static string AuthorizationUrl
        {
            get
            {
                var value = Environment.GetEnvironmentVariable(AuthorizationVariable);
                return string.IsNullOrWhiteSpace(value) ? "https://accounts.google.com/o/oauth2/v2/auth" : value;
            }
        }
    }
}
