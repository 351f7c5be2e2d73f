// Stand-in for part of the Google People API client (Google.Apis.PeopleService.v1), which NuGet does not serve here.
// Replaces the data class Person of that client; written from the REST shape of people.Person (JSON names as there).
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Google.Apis.PeopleService.v1.Data
{
    /// <summary>A person of the People API (the fields the program reads and writes).</summary>
    public class Person : Google.Apis.Requests.IDirectResponseSchema
    {
        [JsonProperty("resourceName")] public virtual string ResourceName { get; set; }
        [JsonProperty("metadata")] public virtual PersonMetadata Metadata { get; set; }
        [JsonProperty("names")] public virtual IList<Name> Names { get; set; }
        [JsonProperty("nicknames")] public virtual IList<Nickname> Nicknames { get; set; }
        [JsonProperty("emailAddresses")] public virtual IList<EmailAddress> EmailAddresses { get; set; }
        [JsonProperty("phoneNumbers")] public virtual IList<PhoneNumber> PhoneNumbers { get; set; }
        [JsonProperty("addresses")] public virtual IList<Address> Addresses { get; set; }
        [JsonProperty("organizations")] public virtual IList<Organization> Organizations { get; set; }
        [JsonProperty("birthdays")] public virtual IList<Birthday> Birthdays { get; set; }
        [JsonProperty("urls")] public virtual IList<Url> Urls { get; set; }
        [JsonProperty("biographies")] public virtual IList<Biography> Biographies { get; set; }
        [JsonProperty("photos")] public virtual IList<Photo> Photos { get; set; }
        [JsonProperty("memberships")] public virtual IList<Membership> Memberships { get; set; }
        [JsonProperty("userDefined")] public virtual IList<UserDefined> UserDefined { get; set; }
        [JsonProperty("etag")] public virtual string ETag { get; set; }
    }

    /// <summary>Metadata of a person: where its data comes from and when it was changed.</summary>
    public class PersonMetadata
    {
        [JsonProperty("sources")] public virtual IList<Source> Sources { get; set; }
    }

    /// <summary>A source of a person's data (type CONTACT for a contact) with its time of change.</summary>
    public class Source
    {
        [JsonProperty("type")] public virtual string Type { get; set; }
        /// <summary>RFC 3339 time of the last change, kept as the raw string.</summary>
        [JsonProperty("updateTime")] public virtual string UpdateTime { get; set; }
    }

    /// <summary>Metadata of a single field (primary flag and source).</summary>
    public class FieldMetadata
    {
        [JsonProperty("primary")] public virtual bool? Primary { get; set; }
        [JsonProperty("source")] public virtual Source Source { get; set; }
    }
}
