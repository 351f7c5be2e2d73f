using System.Net.Http;

namespace Adressen.cls
{
    /// <summary>One HttpClient for the whole program (photos, update check).</summary>
    public static class HttpService
    {
        public static HttpClient Client { get; } = new HttpClient();
    }
}
