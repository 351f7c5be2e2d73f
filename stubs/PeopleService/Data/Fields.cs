// Stand-in for part of the Google People API client (Google.Apis.PeopleService.v1), which NuGet does not serve here.
// Replaces the data classes of a person's fields (people.Name, EmailAddress, PhoneNumber, Address, Organization,
// Birthday/Date, Url, Biography, Photo, Nickname, UserDefined), written from the REST shape (JSON names as there).
using Newtonsoft.Json;

namespace Google.Apis.PeopleService.v1.Data
{
    public class Name
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("honorificPrefix")] public virtual string HonorificPrefix { get; set; }
        [JsonProperty("givenName")] public virtual string GivenName { get; set; }
        [JsonProperty("middleName")] public virtual string MiddleName { get; set; }
        [JsonProperty("familyName")] public virtual string FamilyName { get; set; }
        [JsonProperty("honorificSuffix")] public virtual string HonorificSuffix { get; set; }
    }

    public class Nickname
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("value")] public virtual string Value { get; set; }
    }

    public class EmailAddress
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("value")] public virtual string Value { get; set; }
        [JsonProperty("type")] public virtual string Type { get; set; }
    }

    public class PhoneNumber
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("value")] public virtual string Value { get; set; }
        [JsonProperty("type")] public virtual string Type { get; set; }
    }

    public class Address
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("type")] public virtual string Type { get; set; }
        [JsonProperty("streetAddress")] public virtual string StreetAddress { get; set; }
        [JsonProperty("poBox")] public virtual string PoBox { get; set; }
        [JsonProperty("postalCode")] public virtual string PostalCode { get; set; }
        [JsonProperty("city")] public virtual string City { get; set; }
        [JsonProperty("country")] public virtual string Country { get; set; }
    }

    public class Organization
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("name")] public virtual string Name { get; set; }
        [JsonProperty("title")] public virtual string Title { get; set; }
    }

    public class Birthday
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("date")] public virtual Date Date { get; set; }
        [JsonProperty("text")] public virtual string Text { get; set; }
    }

    /// <summary>A calendar date; Year is null or 0 when the year is unknown.</summary>
    public class Date
    {
        [JsonProperty("year")] public virtual int? Year { get; set; }
        [JsonProperty("month")] public virtual int? Month { get; set; }
        [JsonProperty("day")] public virtual int? Day { get; set; }
    }

    public class Url
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("value")] public virtual string Value { get; set; }
        [JsonProperty("type")] public virtual string Type { get; set; }
    }

    public class Biography
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("value")] public virtual string Value { get; set; }
        [JsonProperty("contentType")] public virtual string ContentType { get; set; }
    }

    public class Photo
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("url")] public virtual string Url { get; set; }
        /// <summary>True for the generated placeholder picture (no photo of the user's own).</summary>
        [JsonProperty("default")] public virtual bool? Default__ { get; set; }
    }

    /// <summary>A key/value pair the user defined (used for fields the People API has no place for).</summary>
    public class UserDefined
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        [JsonProperty("key")] public virtual string Key { get; set; }
        [JsonProperty("value")] public virtual string Value { get; set; }
    }
}
