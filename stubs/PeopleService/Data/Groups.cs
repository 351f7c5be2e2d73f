// Stand-in for part of the Google People API client (Google.Apis.PeopleService.v1), which NuGet does not serve here.
// Replaces the data classes for contact groups and list/photo answers (people.Membership, ContactGroupMembership,
// ContactGroup, CreateContactGroupRequest, ListConnectionsResponse, ListContactGroupsResponse,
// UpdateContactPhotoRequest/Response, DeleteContactPhotoResponse, Empty), written from the REST shape.
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Google.Apis.PeopleService.v1.Data
{
    public class Membership
    {
        [JsonProperty("metadata")] public virtual FieldMetadata Metadata { get; set; }
        /// <summary>
        /// The real Membership also has a domainMembership property, which this class lacks.
        /// </summary>
        [JsonProperty("contactGroupMembership")] public virtual ContactGroupMembership ContactGroupMembership { get; set; }
    }

    public class ContactGroupMembership
    {
        [JsonProperty("contactGroupResourceName")] public virtual string ContactGroupResourceName { get; set; }
    }

    /// <summary>
    /// The real ContactGroup also carries memberCount, memberResourceNames, metadata and
    /// clientData; this class has no properties for them, so those values are lost when a group is
    /// read here.
    /// </summary>
    public class ContactGroup : Google.Apis.Requests.IDirectResponseSchema
    {
        [JsonProperty("resourceName")] public virtual string ResourceName { get; set; }
        /// <summary>USER_CONTACT_GROUP or SYSTEM_CONTACT_GROUP.</summary>
        [JsonProperty("groupType")] public virtual string GroupType { get; set; }
        [JsonProperty("name")] public virtual string Name { get; set; }
        [JsonProperty("formattedName")] public virtual string FormattedName { get; set; }
        [JsonProperty("etag")] public virtual string ETag { get; set; }
    }

    public class CreateContactGroupRequest
    {
        [JsonProperty("contactGroup")] public virtual ContactGroup ContactGroup { get; set; }
    }

    /// <summary>
    /// Lacks the nextSyncToken, totalItems and totalPeople properties of the real response.
    /// </summary>
    public class ListConnectionsResponse : Google.Apis.Requests.IDirectResponseSchema
    {
        [JsonProperty("connections")] public virtual IList<Person> Connections { get; set; }
        [JsonProperty("nextPageToken")] public virtual string NextPageToken { get; set; }
        public virtual string ETag { get; set; }
    }

    public class ListContactGroupsResponse : Google.Apis.Requests.IDirectResponseSchema
    {
        [JsonProperty("contactGroups")] public virtual IList<ContactGroup> ContactGroups { get; set; }
        [JsonProperty("nextPageToken")] public virtual string NextPageToken { get; set; }
        public virtual string ETag { get; set; }
    }

    public class UpdateContactPhotoRequest
    {
        /// <summary>The picture, base64 (URL-safe) encoded.</summary>
        [JsonProperty("photoBytes")] public virtual string PhotoBytes { get; set; }
        [JsonProperty("personFields")] public virtual string PersonFields { get; set; }
    }

    public class UpdateContactPhotoResponse : Google.Apis.Requests.IDirectResponseSchema
    {
        [JsonProperty("person")] public virtual Person Person { get; set; }
        public virtual string ETag { get; set; }
    }

    public class DeleteContactPhotoResponse : Google.Apis.Requests.IDirectResponseSchema
    {
        [JsonProperty("person")] public virtual Person Person { get; set; }
        public virtual string ETag { get; set; }
    }

    /// <summary>The empty answer of the delete calls.</summary>
    public class Empty : Google.Apis.Requests.IDirectResponseSchema
    {
        public virtual string ETag { get; set; }
    }
}
