// Stand-in for part of the Google People API client (Google.Apis.PeopleService.v1), which NuGet does not serve here.
namespace Google.Apis.PeopleService.v1.Data
{
    /// <summary>A person of the People API (the fields the program reads and writes).</summary>
    public class Person : Google.Apis.Requests.IDirectResponseSchema
    {
        [Newtonsoft.Json.JsonProperty("etag")]
        public virtual string ETag { get; set; }
    }
}
