// Stand-in for Google's People API server (people.googleapis.com) and its OAuth endpoints, for runs and tests on
// this machine. Keeps persons and contact groups in memory (etags, photos, memberships, paging), optionally in a
// JSON file, and answers the REST calls the program's People client makes. Sign-in stand-in: WriteToken puts a token
// for the user "user" into a token directory; the token endpoint answers refreshes (or refuses them: RefuseRefresh)
// and code exchanges, the authorization endpoint sends the browser straight back with a code.
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GoogleServer
{
    public sealed class GooglePeopleServer : IDisposable
    {
        private const string TokenFileName = "Google.Apis.Auth.OAuth2.Responses.TokenResponse-user";
        private static readonly string[] UpdatableFields =
        {
            "names", "nicknames", "emailAddresses", "phoneNumbers", "addresses", "organizations", "birthdays",
            "urls", "biographies", "memberships", "userDefined"
        };

        private readonly HttpListener listener = new();
        private readonly object sync = new();
        private readonly string dataFile;
        private readonly List<JObject> persons = new();
        private readonly List<JObject> groups = new();
        private readonly Dictionary<string, byte[]> photos = new();
        private readonly HashSet<string> accessTokens = new();
        private long counter;

        public GooglePeopleServer(int port, string dataFile = null)
        {
            BaseAddress = $"http://127.0.0.1:{port}/";
            listener.Prefixes.Add(BaseAddress);
            this.dataFile = dataFile;
            if (dataFile != null && File.Exists(dataFile)) Load(JObject.Parse(File.ReadAllText(dataFile)));
            AddSystemGroup("myContacts", "Meine Kontakte");
            AddSystemGroup("starred", "Markiert");
        }

        public string BaseAddress { get; }
        public string TokenEndpoint => BaseAddress + "token";
        public string AuthorizationEndpoint => BaseAddress + "auth";

        /// <summary>When true, token refreshes fail with invalid_grant (an expired or revoked sign-in).</summary>
        public bool RefuseRefresh { get; set; }

        /// <summary>The most persons or groups one page holds (Google's limit is 1000).</summary>
        public int MaxPageSize { get; set; } = 1000;

        public void Start()
        {
            listener.Start();
            Task.Run(ListenAsync);
        }

        public void Dispose()
        {
            try { listener.Close(); } catch (ObjectDisposedException) { }
        }

        /// <summary>Writes the token file the sign-in would leave for "user"; an expired token must be refreshed first.</summary>
        public void WriteToken(string tokenDirectory, bool expired)
        {
            Directory.CreateDirectory(tokenDirectory);
            var issued = expired ? DateTime.UtcNow.AddDays(-1) : DateTime.UtcNow;
            var token = IssueToken(withRefreshToken: true);
            token["Issued"] = issued.ToLocalTime();
            token["IssuedUtc"] = issued;
            File.WriteAllText(Path.Combine(tokenDirectory, TokenFileName), token.ToString(Formatting.None));
        }

        /// <summary>Adds a user contact group and returns its resource name.</summary>
        public string AddContactGroup(string name)
        {
            lock (sync) { return CreateGroup(name)["resourceName"].ToString(); }
        }

        /// <summary>Adds a person given as People JSON and returns its resource name.</summary>
        public string AddPerson(string personJson)
        {
            lock (sync) { return CreatePerson(JObject.Parse(personJson))["resourceName"].ToString(); }
        }

        /// <summary>The stored person as JSON, or null.</summary>
        public string GetPersonJson(string resourceName)
        {
            lock (sync) { return FindPerson(resourceName)?.ToString(Formatting.None); }
        }

        private async Task ListenAsync()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = await listener.GetContextAsync().ConfigureAwait(false); }
                catch (Exception) { return; }
                _ = Task.Run(() => Handle(context));
            }
        }

        private void Handle(HttpListenerContext context)
        {
            var response = context.Response;
            try
            {
                string body;
                var input = context.Request.InputStream;
                // The client library sends its request bodies gzip-compressed.
                if (string.Equals(context.Request.Headers["Content-Encoding"], "gzip", StringComparison.OrdinalIgnoreCase))
                    input = new System.IO.Compression.GZipStream(input, System.IO.Compression.CompressionMode.Decompress);
                using (var reader = new StreamReader(input, Encoding.UTF8)) body = reader.ReadToEnd();
                Reply reply;
                lock (sync) { reply = Route(context.Request, body); }
                response.StatusCode = reply.Status;
                response.ContentType = reply.ContentType;
                if (reply.Location != null) response.RedirectLocation = reply.Location;
                response.ContentLength64 = reply.Body.Length;
                response.OutputStream.Write(reply.Body, 0, reply.Body.Length);
            }
            catch (Exception ex)
            {
                try
                {
                    var bytes = Error(500, "INTERNAL", ex.ToString()).Body;
                    response.StatusCode = 500;
                    response.OutputStream.Write(bytes, 0, bytes.Length);
                }
                catch (Exception) { }
            }
            finally
            {
                try { response.Close(); } catch (Exception) { }
            }
        }

        private sealed class Reply
        {
            public int Status = 200;
            public string ContentType = "application/json; charset=UTF-8";
            public byte[] Body = new byte[0];
            public string Location;

            public static Reply Json(JToken json, int status = 200) => new() { Status = status, Body = Encoding.UTF8.GetBytes(json.ToString(Formatting.None)) };
        }

        private static Reply Error(int code, string status, string message) => Reply.Json(new JObject
        {
            ["error"] = new JObject
            {
                ["code"] = code,
                ["message"] = message,
                ["status"] = status,
                ["errors"] = new JArray(new JObject { ["message"] = message, ["domain"] = "global", ["reason"] = status })
            }
        }, code);

        private Reply Route(HttpListenerRequest request, string body)
        {
            string method = request.HttpMethod;
            string path = Uri.UnescapeDataString(request.Url.AbsolutePath).TrimStart('/');
            var query = request.QueryString;

            if (path == "token" && method == "POST") return Token(body);
            if (path == "auth" && method == "GET")
            {
                // The sign-in page: no user to ask here, the browser goes straight back with a code.
                var location = $"{query["redirect_uri"]}?code={Uri.EscapeDataString(NewId("code"))}&state={Uri.EscapeDataString(query["state"] ?? "")}";
                return new Reply { Status = 302, Location = location, ContentType = "text/plain" };
            }
            if (path.StartsWith("photos/") && method == "GET")
            {
                var id = path.Substring("photos/".Length);
                return photos.TryGetValue(id, out var bytes) ? new Reply { Body = bytes, ContentType = "image/jpeg" } : Error(404, "NOT_FOUND", "Photo not found.");
            }
            if (!path.StartsWith("v1/")) return Error(404, "NOT_FOUND", "Unknown path " + path);

            var auth = request.Headers["Authorization"];
            // An access token this instance issued stays accepted for the whole run, because
            // accessTokens is never emptied, although each token reports expires_in 3599. Google
            // rejects an access token once it has expired.
            if (auth == null || !auth.StartsWith("Bearer ") || !accessTokens.Contains(auth.Substring(7)))
                return Error(401, "UNAUTHENTICATED", "Request had invalid authentication credentials. Expected OAuth 2 access token.");

            path = path.Substring(3);
            string action = null;
            int colon = path.IndexOf(':');
            if (colon >= 0) { action = path.Substring(colon + 1); path = path.Substring(0, colon); }
            JObject json = string.IsNullOrWhiteSpace(body) ? null : JObject.Parse(body);

            switch (method, path, action)
            {
                case ("GET", "people/me/connections", null): return ListConnections(query);
                case ("POST", "people", "createContact"): return CreateContact(json, query["personFields"]);
                case ("GET", "contactGroups", null): return ListGroups(query);
                case ("POST", "contactGroups", null): return CreateContactGroup(json);
            }
            if (path.StartsWith("contactGroups/") && method == "DELETE" && action == null)
                return DeleteContactGroup(path, query["deleteContacts"] == "true");
            // Only the calls routed above are served. Other People API methods, such as
            // people:searchContacts or the batch calls like people:batchCreateContacts, fall
            // through to this 404, although Google offers them.
            if (!path.StartsWith("people/")) return Error(404, "NOT_FOUND", "Unknown path " + path);

            var person = FindPerson(path);
            if (person == null) return Error(404, "NOT_FOUND", "Requested entity was not found.");
            switch (method, action)
            {
                case ("GET", null):
                    return query["personFields"] == null ? Error(400, "INVALID_ARGUMENT", "personFields mask is required. Please specify one or more valid paths.") : Reply.Json(Project(person, query["personFields"]));
                case ("PATCH", "updateContact"): return UpdateContact(person, json, query["updatePersonFields"], query["personFields"]);
                case ("PATCH", "updateContactPhoto"): return UpdatePhoto(person, json);
                case ("DELETE", "deleteContactPhoto"): return DeletePhoto(person, query["personFields"]);
                case ("DELETE", "deleteContact"):
                    persons.Remove(person);
                    photos.Remove(Id(person));
                    Save();
                    return Reply.Json(new JObject());
            }
            return Error(404, "NOT_FOUND", $"Unknown method {method} {path}:{action}");
        }

        private Reply Token(string body)
        {
            var form = body.Split('&').Select(p => p.Split('=')).Where(p => p.Length == 2)
                .ToDictionary(p => Uri.UnescapeDataString(p[0]), p => Uri.UnescapeDataString(p[1].Replace('+', ' ')));
            // The code, client id, client secret and redirect URI are never checked. Any
            // authorization_code grant gets a fresh token pair, and any non-empty refresh token is
            // accepted unless RefuseRefresh is set. Google honours only codes and refresh tokens
            // it issued to that client.
            form.TryGetValue("grant_type", out var grant);
            if (grant == "authorization_code") return Reply.Json(IssueToken(withRefreshToken: true));
            if (grant == "refresh_token" && !RefuseRefresh && form.TryGetValue("refresh_token", out var refresh) && refresh.Length > 0)
                return Reply.Json(IssueToken(withRefreshToken: false));
            return Reply.Json(new JObject { ["error"] = "invalid_grant", ["error_description"] = "Token has been expired or revoked." }, 400);
        }

        private JObject IssueToken(bool withRefreshToken)
        {
            var token = new JObject { ["access_token"] = NewId("ya29."), ["token_type"] = "Bearer", ["expires_in"] = 3599, ["scope"] = "https://www.googleapis.com/auth/contacts" };
            accessTokens.Add(token["access_token"].ToString());
            if (withRefreshToken) token["refresh_token"] = NewId("1//");
            return token;
        }

        private Reply ListConnections(System.Collections.Specialized.NameValueCollection query)
        {
            if (query["personFields"] == null) return Error(400, "INVALID_ARGUMENT", "personFields mask is required. Please specify one or more valid paths.");
            // Sync tokens and sort order are ignored, so every listing comes in stored order
            // without a nextSyncToken. Google's connections.list also takes requestSyncToken,
            // syncToken and sortOrder.
            var (page, next) = Page(persons, query);
            var answer = new JObject { ["connections"] = new JArray(page.Select(p => Project(p, query["personFields"]))), ["totalItems"] = persons.Count, ["totalPeople"] = persons.Count };
            if (next != null) answer["nextPageToken"] = next;
            return Reply.Json(answer);
        }

        private Reply ListGroups(System.Collections.Specialized.NameValueCollection query)
        {
            var (page, next) = Page(groups, query);
            var answer = new JObject { ["contactGroups"] = new JArray(page.Select(g => { var c = (JObject)g.DeepClone(); c["memberCount"] = MembersOf(g["resourceName"].ToString()).Count(); return c; })), ["totalItems"] = groups.Count };
            if (next != null) answer["nextPageToken"] = next;
            return Reply.Json(answer);
        }

        private (List<JObject> Page, string Next) Page(List<JObject> all, System.Collections.Specialized.NameValueCollection query)
        {
            int size = Math.Min(int.TryParse(query["pageSize"], out var s) && s > 0 ? s : 100, MaxPageSize);
            // The page token is the plain offset of the next item. For example, pageSize 100 over
            // 250 persons gives "100", then "200", then no token. Google hands out opaque tokens
            // instead. A token that is not a number starts again at 0.
            int start = int.TryParse(query["pageToken"], out var t) ? t : 0;
            var page = all.Skip(start).Take(size).ToList();
            return (page, start + size < all.Count ? (start + size).ToString() : null);
        }

        private Reply CreateContact(JObject json, string personFields)
        {
            if (json == null) return Error(400, "INVALID_ARGUMENT", "Request contains no person.");
            var invalid = CheckMemberships(json);
            if (invalid != null) return invalid;
            var person = CreatePerson(json);
            Save();
            return Reply.Json(Project(person, personFields ?? "names,emailAddresses,phoneNumbers,memberships,metadata"));
        }

        private Reply UpdateContact(JObject person, JObject json, string updatePersonFields, string personFields)
        {
            if (json == null) return Error(400, "INVALID_ARGUMENT", "Request contains no person.");
            if (string.IsNullOrEmpty(updatePersonFields)) return Error(400, "INVALID_ARGUMENT", "updatePersonFields mask is required. Please specify one or more valid paths.");
            var etag = json["etag"]?.ToString();
            if (string.IsNullOrEmpty(etag)) return Error(400, "INVALID_ARGUMENT", "Request must set person.etag or person.metadata.sources.etag for the source that is being updated.");
            if (etag != person["etag"]?.ToString())
                return Error(400, "FAILED_PRECONDITION", "Request person.etag is different than the current person.etag. Clear local cache and get the latest person.");
            var fields = updatePersonFields.Split(',').Select(f => f.Trim()).ToList();
            var unknown = fields.FirstOrDefault(f => !UpdatableFields.Contains(f));
            if (unknown != null) return Error(400, "INVALID_ARGUMENT", $"Invalid updatePersonFields mask path: \"{unknown}\".");
            var invalid = CheckMemberships(json);
            if (invalid != null) return invalid;
            foreach (var field in fields)
            {
                if (json[field] is JArray values && values.Count > 0) person[field] = values.DeepClone();
                else person.Remove(field);
            }
            Touch(person);
            Save();
            return Reply.Json(Project(person, personFields ?? string.Join(",", fields)));
        }

        private Reply UpdatePhoto(JObject person, JObject json)
        {
            var text = json?["photoBytes"]?.ToString();
            if (string.IsNullOrEmpty(text)) return Error(400, "INVALID_ARGUMENT", "photoBytes is required.");
            byte[] bytes;
            try
            {
                text = text.Replace('-', '+').Replace('_', '/');
                bytes = Convert.FromBase64String(text.PadRight(text.Length + (4 - text.Length % 4) % 4, '='));
            }
            catch (FormatException) { return Error(400, "INVALID_ARGUMENT", "photoBytes is not base64."); }
            string id = Id(person);
            photos[id] = bytes;
            person["photos"] = new JArray(new JObject
            {
                ["metadata"] = new JObject { ["primary"] = true, ["source"] = new JObject { ["type"] = "CONTACT", ["id"] = id } },
                ["url"] = $"{BaseAddress}photos/{id}?v={++counter}"
            });
            Touch(person);
            Save();
            return Reply.Json(new JObject { ["person"] = Project(person, json["personFields"]?.ToString() ?? "photos,metadata") });
        }

        private Reply DeletePhoto(JObject person, string personFields)
        {
            photos.Remove(Id(person));
            person.Remove("photos");
            Touch(person);
            Save();
            return Reply.Json(new JObject { ["person"] = Project(person, personFields ?? "photos,metadata") });
        }

        private Reply CreateContactGroup(JObject json)
        {
            var name = json?["contactGroup"]?["name"]?.ToString();
            if (string.IsNullOrWhiteSpace(name)) return Error(400, "INVALID_ARGUMENT", "contactGroup.name is required.");
            if (groups.Any(g => string.Equals(g["name"]?.ToString(), name, StringComparison.OrdinalIgnoreCase)))
                return Error(409, "ALREADY_EXISTS", "Contact group name already exists.");
            var group = CreateGroup(name);
            Save();
            return Reply.Json(group);
        }

        private Reply DeleteContactGroup(string resourceName, bool deleteContacts)
        {
            var group = groups.FirstOrDefault(g => g["resourceName"]?.ToString() == resourceName);
            if (group == null) return Error(404, "NOT_FOUND", "Requested entity was not found.");
            if (group["groupType"]?.ToString() == "SYSTEM_CONTACT_GROUP") return Error(400, "INVALID_ARGUMENT", "Cannot delete a system contact group.");
            groups.Remove(group);
            foreach (var person in MembersOf(resourceName).ToList())
            {
                if (deleteContacts) { persons.Remove(person); continue; }
                var memberships = (JArray)person["memberships"];
                foreach (var m in memberships.Where(m => m["contactGroupMembership"]?["contactGroupResourceName"]?.ToString() == resourceName).ToList())
                    m.Remove();
                Touch(person);
            }
            Save();
            return Reply.Json(new JObject());
        }

        private Reply CheckMemberships(JObject json)
        {
            if (json["memberships"] is not JArray memberships) return null;
            foreach (var m in memberships)
            {
                var group = m["contactGroupMembership"]?["contactGroupResourceName"]?.ToString();
                if (group == null || !groups.Any(g => g["resourceName"]?.ToString() == group))
                    return Error(400, "INVALID_ARGUMENT", $"Contact group {group} does not exist.");
            }
            return null;
        }

        private IEnumerable<JObject> MembersOf(string groupResourceName) => persons.Where(p =>
            p["memberships"] is JArray ms && ms.Any(m => m["contactGroupMembership"]?["contactGroupResourceName"]?.ToString() == groupResourceName));

        private JObject CreatePerson(JObject json)
        {
            var person = (JObject)json.DeepClone();
            string id = "c" + NewId("").Replace("-", "").Substring(0, 16);
            person["resourceName"] = "people/" + id;
            person.Remove("photos");
            if (person["memberships"] is not JArray ms || ms.Count == 0)
                person["memberships"] = new JArray(Membership("contactGroups/myContacts"));
            persons.Add(person);
            Touch(person);
            return person;
        }

        private JObject CreateGroup(string name)
        {
            var group = new JObject
            {
                ["resourceName"] = "contactGroups/" + NewId("").Replace("-", "").Substring(0, 12),
                ["etag"] = NewEtag(),
                ["groupType"] = "USER_CONTACT_GROUP",
                ["name"] = name,
                ["formattedName"] = name
            };
            groups.Add(group);
            return group;
        }

        private void AddSystemGroup(string id, string formattedName)
        {
            if (groups.Any(g => g["resourceName"]?.ToString() == "contactGroups/" + id)) return;
            groups.Add(new JObject
            {
                ["resourceName"] = "contactGroups/" + id,
                ["etag"] = NewEtag(),
                ["groupType"] = "SYSTEM_CONTACT_GROUP",
                ["name"] = id,
                ["formattedName"] = formattedName
            });
        }

        private static JObject Membership(string group) => new()
        {
            ["contactGroupMembership"] = new JObject { ["contactGroupId"] = group.Substring(group.IndexOf('/') + 1), ["contactGroupResourceName"] = group }
        };

        /// <summary>A new etag and change time for a changed person.</summary>
        private void Touch(JObject person)
        {
            var etag = NewEtag();
            person["etag"] = etag;
            person["metadata"] = new JObject
            {
                ["sources"] = new JArray(new JObject { ["type"] = "CONTACT", ["id"] = Id(person), ["etag"] = etag, ["updateTime"] = DateTime.UtcNow.ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'") })
            };
        }

        /// <summary>The person with only the requested fields (resourceName and etag always).</summary>
        private static JObject Project(JObject person, string personFields)
        {
            var fields = new HashSet<string>((personFields ?? "").Split(',').Select(f => f.Trim()));
            var answer = new JObject { ["resourceName"] = person["resourceName"], ["etag"] = person["etag"] };
            foreach (var property in person.Properties())
                if (fields.Contains(property.Name)) answer[property.Name] = property.Value.DeepClone();
            return answer;
        }

        private JObject FindPerson(string resourceName) => persons.FirstOrDefault(p => p["resourceName"]?.ToString() == resourceName);
        private static string Id(JObject person) => person["resourceName"].ToString().Substring("people/".Length);
        private string NewEtag() => "%Eg" + Convert.ToBase64String(BitConverter.GetBytes(++counter)).TrimEnd('=') + Guid.NewGuid().ToString("N").Substring(0, 8);
        private static string NewId(string prefix) => prefix + Guid.NewGuid().ToString("N");

        private void Load(JObject data)
        {
            foreach (var p in data["persons"] as JArray ?? new JArray()) persons.Add((JObject)p);
            foreach (var g in data["groups"] as JArray ?? new JArray()) groups.Add((JObject)g);
            foreach (var photo in data["photos"] as JObject ?? new JObject()) photos[photo.Key] = Convert.FromBase64String(photo.Value.ToString());
        }

        private void Save()
        {
            if (dataFile == null) return;
            var data = new JObject
            {
                ["persons"] = new JArray(persons),
                ["groups"] = new JArray(groups),
                ["photos"] = new JObject(photos.Select(p => new JProperty(p.Key, Convert.ToBase64String(p.Value))))
            };
            File.WriteAllText(dataFile, data.ToString(Formatting.Indented));
        }
    }
}
