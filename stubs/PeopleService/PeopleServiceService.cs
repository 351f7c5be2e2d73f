// Stand-in for part of the Google People API client (Google.Apis.PeopleService.v1), which NuGet does not serve here.
// Replaces PeopleServiceService with the people, people.connections and contactGroups requests the program makes.
// Built on the served Google.Apis (BaseClientService, ClientServiceRequest<T>) from the REST shape of the People API
// v1, so every call goes over HTTP to BaseUri and a failed call comes back as GoogleApiException.
using System.Collections.Generic;
using Google.Apis.PeopleService.v1.Data;
using Google.Apis.Requests;
using Google.Apis.Services;
using Google.Apis.Util;

namespace Google.Apis.PeopleService.v1
{
    /// <summary>
    /// Unlike the real service, this one has no OtherContacts resource, and its People and
    /// ContactGroups resources offer only the requests defined in this file.
    /// </summary>
    public class PeopleServiceService : BaseClientService
    {
        public const string DefaultBaseUri = "https://people.googleapis.com/";

        /// <summary>OAuth scopes of the People API.</summary>
        public static class Scope
        {
            /// <summary>See, edit, download and permanently delete the user's contacts.</summary>
            public const string Contacts = "https://www.googleapis.com/auth/contacts";
        }

        public PeopleServiceService(Initializer initializer) : base(initializer)
        {
            People = new PeopleResource(this);
            ContactGroups = new ContactGroupsResource(this);
        }

        public override IList<string> Features => new string[0];
        public override string Name => "people";
        public override string BaseUri => BaseUriOverride ?? DefaultBaseUri;
        public override string BasePath => "";
        public override string BatchUri => BaseUri + "batch";
        public override string BatchPath => "batch";

        public virtual PeopleResource People { get; }
        public virtual ContactGroupsResource ContactGroups { get; }
    }

    /// <summary>Base of every People request: the service and a path parameter "resourceName" when the path has one.</summary>
    public abstract class PeopleServiceBaseServiceRequest<TResponse> : ClientServiceRequest<TResponse>
    {
        /// <summary>
        /// The real base class also declares the API's standard query parameters, such as fields,
        /// key, quotaUser and prettyPrint; none exist here, so those options can't be set on these
        /// requests.
        /// </summary>
        protected PeopleServiceBaseServiceRequest(IClientService service) : base(service) { }

        protected void AddPathParameter(string name)
        {
            // The real client gives resourceName parameters a Pattern for the library's parameter
            // check; none is set here, so a malformed resource name is not caught before the
            // request is sent.
            RequestParameters.Add(name, new Google.Apis.Discovery.Parameter { Name = name, IsRequired = true, ParameterType = "path" });
        }

        protected void AddQueryParameter(string name)
        {
            RequestParameters.Add(name, new Google.Apis.Discovery.Parameter { Name = name, IsRequired = false, ParameterType = "query" });
        }
    }

    public class PeopleResource
    {
        private readonly IClientService service;

        public PeopleResource(IClientService service)
        {
            this.service = service;
            Connections = new ConnectionsResource(service);
        }

        public virtual ConnectionsResource Connections { get; }

        public virtual GetRequest Get(string resourceName) => new GetRequest(service, resourceName);
        public virtual CreateContactRequest CreateContact(Person body) => new CreateContactRequest(service, body);
        public virtual UpdateContactRequest UpdateContact(Person body, string resourceName) => new UpdateContactRequest(service, body, resourceName);
        public virtual DeleteContactRequest DeleteContact(string resourceName) => new DeleteContactRequest(service, resourceName);
        public virtual UpdateContactPhotoRequest UpdateContactPhoto(Data.UpdateContactPhotoRequest body, string resourceName) => new UpdateContactPhotoRequest(service, body, resourceName);
        public virtual DeleteContactPhotoRequest DeleteContactPhoto(string resourceName) => new DeleteContactPhotoRequest(service, resourceName);

        public class ConnectionsResource
        {
            private readonly IClientService service;
            public ConnectionsResource(IClientService service) { this.service = service; }

            /// <summary>Lists the contacts of the person (always "people/me").</summary>
            public virtual ListRequest List(string resourceName) => new ListRequest(service, resourceName);

            /// <summary>
            /// The real list request also takes sortOrder, sources, syncToken, requestSyncToken and
            /// requestMask.includeField, which this one lacks.
            /// </summary>
            public class ListRequest : PeopleServiceBaseServiceRequest<ListConnectionsResponse>
            {
                public ListRequest(IClientService service, string resourceName) : base(service)
                {
                    ResourceName = resourceName;
                    InitParameters();
                }

                [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }
                [RequestParameter("pageSize", RequestParameterType.Query)] public virtual int? PageSize { get; set; }
                [RequestParameter("pageToken", RequestParameterType.Query)] public virtual string PageToken { get; set; }
                [RequestParameter("personFields", RequestParameterType.Query)] public virtual object PersonFields { get; set; }

                public override string MethodName => "list";
                public override string HttpMethod => "GET";
                public override string RestPath => "v1/{+resourceName}/connections";

                protected override void InitParameters()
                {
                    base.InitParameters();
                    AddPathParameter("resourceName");
                    AddQueryParameter("pageSize");
                    AddQueryParameter("pageToken");
                    AddQueryParameter("personFields");
                }
            }
        }

        /// <summary>
        /// The real get request also takes sources and requestMask.includeField query parameters,
        /// which are absent here.
        /// </summary>
        public class GetRequest : PeopleServiceBaseServiceRequest<Person>
        {
            public GetRequest(IClientService service, string resourceName) : base(service)
            {
                ResourceName = resourceName;
                InitParameters();
            }

            [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }
            [RequestParameter("personFields", RequestParameterType.Query)] public virtual object PersonFields { get; set; }

            public override string MethodName => "get";
            public override string HttpMethod => "GET";
            public override string RestPath => "v1/{+resourceName}";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddPathParameter("resourceName");
                AddQueryParameter("personFields");
            }
        }

        /// <summary>
        /// This request lacks the sources query parameter of the real request, and so do the
        /// update-contact and delete-contact-photo requests below.
        /// </summary>
        public class CreateContactRequest : PeopleServiceBaseServiceRequest<Person>
        {
            public CreateContactRequest(IClientService service, Person body) : base(service)
            {
                Body = body;
                InitParameters();
            }

            [RequestParameter("personFields", RequestParameterType.Query)] public virtual object PersonFields { get; set; }
            private Person Body { get; }
            protected override object GetBody() => Body;

            public override string MethodName => "createContact";
            public override string HttpMethod => "POST";
            public override string RestPath => "v1/people:createContact";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddQueryParameter("personFields");
            }
        }

        /// <summary>Changes the fields named in UpdatePersonFields; the body carries the person's etag.</summary>
        public class UpdateContactRequest : PeopleServiceBaseServiceRequest<Person>
        {
            public UpdateContactRequest(IClientService service, Person body, string resourceName) : base(service)
            {
                Body = body;
                ResourceName = resourceName;
                InitParameters();
            }

            [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }
            [RequestParameter("updatePersonFields", RequestParameterType.Query)] public virtual object UpdatePersonFields { get; set; }
            [RequestParameter("personFields", RequestParameterType.Query)] public virtual object PersonFields { get; set; }
            private Person Body { get; }
            protected override object GetBody() => Body;

            public override string MethodName => "updateContact";
            public override string HttpMethod => "PATCH";
            public override string RestPath => "v1/{+resourceName}:updateContact";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddPathParameter("resourceName");
                AddQueryParameter("updatePersonFields");
                AddQueryParameter("personFields");
            }
        }

        public class DeleteContactRequest : PeopleServiceBaseServiceRequest<Empty>
        {
            public DeleteContactRequest(IClientService service, string resourceName) : base(service)
            {
                ResourceName = resourceName;
                InitParameters();
            }

            [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }

            public override string MethodName => "deleteContact";
            public override string HttpMethod => "DELETE";
            public override string RestPath => "v1/{+resourceName}:deleteContact";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddPathParameter("resourceName");
            }
        }

        public class UpdateContactPhotoRequest : PeopleServiceBaseServiceRequest<UpdateContactPhotoResponse>
        {
            public UpdateContactPhotoRequest(IClientService service, Data.UpdateContactPhotoRequest body, string resourceName) : base(service)
            {
                Body = body;
                ResourceName = resourceName;
                InitParameters();
            }

            [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }
            private Data.UpdateContactPhotoRequest Body { get; }
            protected override object GetBody() => Body;

            public override string MethodName => "updateContactPhoto";
            public override string HttpMethod => "PATCH";
            public override string RestPath => "v1/{+resourceName}:updateContactPhoto";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddPathParameter("resourceName");
            }
        }

        public class DeleteContactPhotoRequest : PeopleServiceBaseServiceRequest<DeleteContactPhotoResponse>
        {
            public DeleteContactPhotoRequest(IClientService service, string resourceName) : base(service)
            {
                ResourceName = resourceName;
                InitParameters();
            }

            [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }
            [RequestParameter("personFields", RequestParameterType.Query)] public virtual object PersonFields { get; set; }

            public override string MethodName => "deleteContactPhoto";
            public override string HttpMethod => "DELETE";
            public override string RestPath => "v1/{+resourceName}:deleteContactPhoto";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddPathParameter("resourceName");
                AddQueryParameter("personFields");
            }
        }
    }

    public class ContactGroupsResource
    {
        private readonly IClientService service;
        public ContactGroupsResource(IClientService service) { this.service = service; }

        public virtual ListRequest List() => new ListRequest(service);
        public virtual CreateRequest Create(CreateContactGroupRequest body) => new CreateRequest(service, body);
        public virtual DeleteRequest Delete(string resourceName) => new DeleteRequest(service, resourceName);

        /// <summary>
        /// The real list request also takes groupFields and syncToken; without groupFields, the
        /// server's default set of group fields comes back.
        /// </summary>
        public class ListRequest : PeopleServiceBaseServiceRequest<ListContactGroupsResponse>
        {
            public ListRequest(IClientService service) : base(service) { InitParameters(); }

            [RequestParameter("pageSize", RequestParameterType.Query)] public virtual int? PageSize { get; set; }
            [RequestParameter("pageToken", RequestParameterType.Query)] public virtual string PageToken { get; set; }

            public override string MethodName => "list";
            public override string HttpMethod => "GET";
            public override string RestPath => "v1/contactGroups";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddQueryParameter("pageSize");
                AddQueryParameter("pageToken");
            }
        }

        public class CreateRequest : PeopleServiceBaseServiceRequest<ContactGroup>
        {
            public CreateRequest(IClientService service, CreateContactGroupRequest body) : base(service)
            {
                Body = body;
                InitParameters();
            }

            private CreateContactGroupRequest Body { get; }
            protected override object GetBody() => Body;

            public override string MethodName => "create";
            public override string HttpMethod => "POST";
            public override string RestPath => "v1/contactGroups";
        }

        /// <summary>Deletes a contact group; its contacts stay.</summary>
        public class DeleteRequest : PeopleServiceBaseServiceRequest<Empty>
        {
            /// <summary>
            /// The real request has a deleteContacts query flag; it is absent here, so a group's
            /// members are never deleted along with it.
            /// </summary>
            public DeleteRequest(IClientService service, string resourceName) : base(service)
            {
                ResourceName = resourceName;
                InitParameters();
            }

            [RequestParameter("resourceName", RequestParameterType.Path)] public virtual string ResourceName { get; private set; }

            public override string MethodName => "delete";
            public override string HttpMethod => "DELETE";
            public override string RestPath => "v1/{+resourceName}";

            protected override void InitParameters()
            {
                base.InitParameters();
                AddPathParameter("resourceName");
            }
        }
    }
}
