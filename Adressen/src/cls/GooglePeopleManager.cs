/*
 * Loads, creates, changes and deletes Google contacts, their photos and contact groups through the
 * People API, and translates between the API's Person and the program's Contact. Every public call
 * goes through CallAsync, which gets a signed-in PeopleServiceService from GetServiceAsync and
 * turns refused sign-ins into UnauthorizedAccessException. ToContact reads a Person into a
 * Contact, and SetPersonFieldAsync writes one person field at a time back into a request body,
 * starting from a copy of the raw person so that entries the Contact does not hold survive.
 * PersonFieldOf maps each Contact property to its person field, so an update sends only the fields
 * that changed. The signed-in service is held in static fields shared by all instances and guarded
 * by CacheSync. After every write, Adopt stores the server's answer on the contact, so the next
 * update carries the current etag.
 */
using System.Drawing.Imaging;
using System.Globalization;
using System.Net;
using System.Reflection;
using Google;
using Google.Apis.Auth.OAuth2;
using Google.Apis.Auth.OAuth2.Flows;
using Google.Apis.Auth.OAuth2.Responses;
using Google.Apis.PeopleService.v1;
using Google.Apis.PeopleService.v1.Data;
using Google.Apis.Services;
using Google.Apis.Util.Store;
using Newtonsoft.Json;

namespace Adressen.cls;

/// <summary>
/// Google-Kontakte über die People API: Anmeldung (Token in <c>tokenDirectory</c> unter dem Benutzer "user"),
/// Laden, Anlegen, Ändern und Löschen von Kontakten, Fotos und Kontaktgruppen.
/// Die Adressen der Dienste kommen aus <see cref="GoogleEndpoints"/>.
/// </summary>
public class GooglePeopleManager(string clientSecretPath, string tokenDirectory)
{
    /// <summary>
    /// Key of the stored token in the FileDataStore; the broker, GetServiceAsync and
    /// ForgetSignInAsync must all use the same key.
    /// </summary>
    private const string UserKey = "user";
    /// <summary>
    /// Google's group for starred contacts; on the Contact side it appears as the group name Star.
    /// </summary>
    private const string StarredGroup = "contactGroups/starred";
    private const string MyContactsGroup = "contactGroups/myContacts";
    private const string Star = "★";
    /// <summary>
    /// Requested on every read and write, so that the raw person and Adopt have every field
    /// SetPersonFieldAsync writes back, plus memberships and metadata for groups and
    /// LastModifiedOf.
    /// </summary>
    private const string PersonFields = "names,nicknames,emailAddresses,phoneNumbers,addresses,organizations,birthdays,urls,biographies,photos,memberships,userDefined,metadata";

    /// <summary>The person field (People API) that holds each field of <see cref="Contact"/>.</summary>
    private static readonly Dictionary<string, string> PersonFieldOf = new()
    {
        [nameof(Contact.Praefix)] = "names", [nameof(Contact.Vorname)] = "names", [nameof(Contact.Zwischenname)] = "names",
        [nameof(Contact.Nachname)] = "names", [nameof(Contact.Suffix)] = "names",
        [nameof(Contact.Nickname)] = "nicknames",
        [nameof(Contact.Firma)] = "organizations", [nameof(Contact.Position)] = "organizations",
        [nameof(Contact.Strasse)] = "addresses", [nameof(Contact.Postfach)] = "addresses", [nameof(Contact.PLZ)] = "addresses",
        [nameof(Contact.Ort)] = "addresses", [nameof(Contact.Land)] = "addresses",
        [nameof(Contact.Mail1)] = "emailAddresses", [nameof(Contact.Mail2)] = "emailAddresses",
        [nameof(Contact.Telefon1)] = "phoneNumbers", [nameof(Contact.Telefon2)] = "phoneNumbers",
        [nameof(Contact.Mobil)] = "phoneNumbers", [nameof(Contact.Fax)] = "phoneNumbers",
        [nameof(Contact.Internet)] = "urls",
        [nameof(Contact.Notizen)] = "biographies",
        [nameof(Contact.Geburtstag)] = "birthdays",
        // Fields the People API has no place for are kept as user-defined key/value pairs.
        [nameof(Contact.Anrede)] = "userDefined", [nameof(Contact.Betreff)] = "userDefined",
        [nameof(Contact.Grussformel)] = "userDefined", [nameof(Contact.Schlussformel)] = "userDefined",
        [nameof(Contact.GroupNames)] = "memberships",
    };

    /// <summary>
    /// The order of these arrays matters: Assign pairs fields with entries in this order, so an
    /// earlier field gets the first free untyped entry.
    /// </summary>
    private static readonly string[] EmailFields = [nameof(Contact.Mail1), nameof(Contact.Mail2)];
    private static readonly string[] PhoneFields = [nameof(Contact.Telefon1), nameof(Contact.Telefon2), nameof(Contact.Mobil), nameof(Contact.Fax)];
    private static readonly string[] UrlFields = [nameof(Contact.Internet)];
    private static readonly string[] UserDefinedFields = [nameof(Contact.Anrede), nameof(Contact.Betreff), nameof(Contact.Grussformel), nameof(Contact.Schlussformel)];

    /// <summary>
    /// Static, so all instances share one signed-in service; the lock guards only the two fields
    /// below.
    /// </summary>
    private static readonly object CacheSync = new();
    private static PeopleServiceService? cachedService;
    private static string? cachedServiceKey;

    /// <summary>True when the last sign-in had to ask the user in the browser (no usable token was stored).</summary>
    public bool LastAuthorizationWasInteractive { get; private set; }

    /// <summary>Forgets the signed-in service, so the next call signs in again (after the token was deleted).</summary>
    public static void ClearServiceCache()
    {
        lock (CacheSync)
        {
            cachedService = null;
            cachedServiceKey = null;
        }
    }

    /// <summary>All contacts (every page) and the contact groups as resourceName → name.</summary>
    internal Task<LoadContactsResult> LoadContactsAsync(CancellationToken token) => CallAsync(async service =>
    {
        // Loaded first, so ToContact can turn membership resource names into group names.
        var groupMap = await LoadGroupMapAsync(service, token).ConfigureAwait(false);
        var contacts = new List<Contact>();
        string? pageToken = null;
        do
        {
            var request = service.People.Connections.List("people/me");
            request.PersonFields = PersonFields;
            request.PageSize = 1000;
            request.PageToken = pageToken;
            var response = await request.ExecuteAsync(token).ConfigureAwait(false);
            // A page without connections gives a null list, so it is treated as empty.
            foreach (var person in response.Connections ?? [])
                contacts.Add(ToContact(person, groupMap));
            pageToken = response.NextPageToken;
        } while (!string.IsNullOrEmpty(pageToken));
        return new LoadContactsResult(contacts, groupMap);
    }, token);

    /// <summary>Creates the contact at Google (then its photo, if any) and returns it with resource name and etag.</summary>
    public Task<Contact> CreateContactAsync(Contact contact, Image? photo, ImageFormat? format, CancellationToken token) => CallAsync(async service =>
    {
        // The group map is only needed to resolve group names; without groups an empty map is
        // enough.
        var groupMap = contact.GroupNames.Count > 0 ? await LoadGroupMapAsync(service, token).ConfigureAwait(false) : [];
        var body = new Person();
        // Several Contact properties share a person field, so Distinct sends each field once;
        // memberships are only written when the contact has groups.
        var fields = PersonFieldOf.Values.Distinct().Where(f => f != "memberships" || contact.GroupNames.Count > 0);
        foreach (var field in fields)
            await SetPersonFieldAsync(service, body, field, contact, null, null, groupMap, token).ConfigureAwait(false);

        var request = service.People.CreateContact(body);
        request.PersonFields = PersonFields;
        var created = await request.ExecuteAsync(token).ConfigureAwait(false);
        // Adopted before the upload, so the contact already has its resource name and etag; the
        // photo answer is then adopted over it.
        Adopt(contact, created);
        if (photo != null)
            Adopt(contact, await UploadPhotoAsync(service, created.ResourceName, photo, format, token).ConfigureAwait(false));
        return contact;
    }, token);

    /// <summary>
    /// Sends only the person fields behind <paramref name="changedFields"/>, with the contact's etag (a stale etag
    /// gives a GoogleApiException 400 "precondition"). With <paramref name="syncMemberships"/> the groups added or
    /// removed since <paramref name="originalSnapshot"/> are applied; unknown group names are created and added to
    /// <paramref name="groupMap"/>.
    /// </summary>
    public Task UpdateContactAsync(Contact contact, List<string> changedFields, Dictionary<string, string> groupMap,
        Contact? originalSnapshot, bool syncMemberships, CancellationToken token) => CallAsync<object?>(async service =>
    {
        // Changed properties without a person field are dropped; e.g. Vorname, Nachname and Mail2
        // become "names" and "emailAddresses".
        var fields = changedFields.Where(PersonFieldOf.ContainsKey).Select(f => PersonFieldOf[f])
            .Where(f => syncMemberships || f != "memberships").Distinct().ToList();
        // Nothing to send: no request is made and the contact keeps its etag.
        if (fields.Count == 0) return null;

        // A copy of the raw person, so that a refused update leaves the contact's raw person as it was.
        var raw = contact.RawGooglePerson == null ? null
            : JsonConvert.DeserializeObject<Person>(JsonConvert.SerializeObject(contact.RawGooglePerson));
        // The etag in the body is what makes Google refuse an update based on an older version.
        var body = new Person { ETag = contact.ETag };
        foreach (var field in fields)
            await SetPersonFieldAsync(service, body, field, contact, raw, originalSnapshot, groupMap, token).ConfigureAwait(false);

        var request = service.People.UpdateContact(body, contact.ResourceName);
        // The update mask lists exactly the fields set in the body, so other fields at Google stay
        // as they are.
        request.UpdatePersonFields = string.Join(",", fields);
        request.PersonFields = PersonFields;
        // The answer replaces raw person and etag, so a following update starts from the new
        // version.
        Adopt(contact, await request.ExecuteAsync(token).ConfigureAwait(false));
        return null;
    }, token);

    /// <summary>The person as Google holds it now (with a current etag).</summary>
    public Task<Person> GetRawPersonAsync(string resourceName, CancellationToken token) => CallAsync(service =>
    {
        var request = service.People.Get(resourceName);
        request.PersonFields = PersonFields;
        return request.ExecuteAsync(token);
    }, token);

    /// <summary>Replaces the contact's photo; returns the new photo URL and etag.</summary>
    public Task<(string? PhotoUrl, string? ETag)> UpdateContactPhotoAsync(string resourceName, Image image, ImageFormat format, CancellationToken token) => CallAsync(async service =>
    {
        var person = await UploadPhotoAsync(service, resourceName, image, format, token).ConfigureAwait(false);
        // A missing person in the answer gives null for both URL and etag.
        return (PhotoUrlOf(person), person?.ETag);
    }, token);

    /// <summary>Removes the contact's photo; returns the photo URL left (null without a photo) and the new etag.</summary>
    public Task<(string? PhotoUrl, string? ETag)> DeleteContactPhotoAsync(string resourceName, CancellationToken token) => CallAsync(async service =>
    {
        var request = service.People.DeleteContactPhoto(resourceName);
        request.PersonFields = PersonFields;
        var person = (await request.ExecuteAsync(token).ConfigureAwait(false)).Person;
        return (PhotoUrlOf(person), person?.ETag);
    }, token);

    /// <summary>
    /// Removes the contact itself at Google; local data is not touched here.
    /// </summary>
    public Task DeleteContactAsync(string resourceName, CancellationToken token) =>
        CallAsync(service => service.People.DeleteContact(resourceName).ExecuteAsync(token), token);

    /// <summary>Deletes a contact group; its contacts stay and only lose the membership.</summary>
    public Task DeleteContactGroupAsync(string groupResourceName, CancellationToken token) =>
        CallAsync(service => service.ContactGroups.Delete(groupResourceName).ExecuteAsync(token), token);

    #region Anmeldung
    /// <summary>
    /// Runs a call with the signed-in service. A refused token (expired or revoked sign-in) becomes an
    /// UnauthorizedAccessException, and the stored token is dropped so the next attempt signs in again.
    /// </summary>
    private async Task<T> CallAsync<T>(Func<PeopleServiceService, Task<T>> call, CancellationToken token)
    {
        // GetServiceAsync sits inside the try too, so a failing sign-in is mapped the same way as
        // a failing call.
        try
        {
            var service = await GetServiceAsync(token).ConfigureAwait(false);
            return await call(service).ConfigureAwait(false);
        }
        catch (TokenResponseException ex)
        {
            // Only "invalid_grant" deletes the stored token; other token errors only clear the
            // cached service.
            await ForgetSignInAsync(ex.Error?.Error == "invalid_grant").ConfigureAwait(false);
            throw new UnauthorizedAccessException("Die Google-Anmeldung ist abgelaufen oder wurde widerrufen.", ex);
        }
        catch (GoogleApiException ex) when (ex.HttpStatusCode == HttpStatusCode.Unauthorized)
        {
            // A 401 keeps the stored token; the next call builds a new service from it.
            await ForgetSignInAsync(false).ConfigureAwait(false);
            throw new UnauthorizedAccessException("Google hat die Anmeldung nicht angenommen.", ex);
        }
    }

    private async Task ForgetSignInAsync(bool deleteToken)
    {
        // The cache is cleared first, so even if deleting the token fails no stale service is
        // reused.
        ClearServiceCache();
        if (deleteToken)
            await new FileDataStore(tokenDirectory, true).DeleteAsync<TokenResponse>(UserKey).ConfigureAwait(false);
    }

    private async Task<PeopleServiceService> GetServiceAsync(CancellationToken token)
    {
        // The cache key covers the secret file, token folder and endpoints, so changing any of
        // them forces a new sign-in.
        string key = string.Join("|", clientSecretPath, tokenDirectory, GoogleEndpoints.PeopleBaseUri, GoogleEndpoints.TokenServerUrl);
        lock (CacheSync)
        {
            // A cached service means no browser was needed for this call.
            if (cachedService != null && cachedServiceKey == key)
            {
                LastAuthorizationWasInteractive = false;
                return cachedService;
            }
        }

        // With fullPath true the folder is used as given rather than under the application data
        // folder.
        var dataStore = new FileDataStore(tokenDirectory, true);
        // The broker asks in the browser exactly when no token is stored or it can no longer be refreshed.
        var stored = await dataStore.GetAsync<TokenResponse>(UserKey).ConfigureAwait(false);
        // Read before the broker runs: a stale token without a refresh token, or no token at all,
        // needs the browser, while a stale token with a refresh token is renewed silently.
        LastAuthorizationWasInteractive = stored == null || (stored.RefreshToken == null && stored.IsStale);

        var initializer = new FlowInitializer(GoogleEndpoints.AuthorizationUrl, GoogleEndpoints.TokenServerUrl)
        {
            ClientSecrets = GoogleClientSecrets.FromFile(clientSecretPath).Secrets
        };
        // The broker loads and saves the token in dataStore under UserKey and asks for the
        // Contacts scope only; CodeReceiver opens the sign-in page.
        var credential = await GoogleWebAuthorizationBroker.AuthorizeAsync(initializer, [PeopleServiceService.Scope.Contacts], UserKey, token, dataStore, new CodeReceiver()).ConfigureAwait(false);

        var service = new PeopleServiceService(new BaseClientService.Initializer
        {
            HttpClientInitializer = credential,
            ApplicationName = "Adressen",
            BaseUri = GoogleEndpoints.PeopleBaseUri
        });
        // The lock is not held across the awaited sign-in; it only keeps the service and its key
        // consistent with each other.
        lock (CacheSync)
        {
            cachedService = service;
            cachedServiceKey = key;
        }
        return service;
    }

    /// <summary>The Google sign-in flow with the sign-in page and token endpoint of <see cref="GoogleEndpoints"/>.</summary>
    private sealed class FlowInitializer(string authorizationUrl, string tokenServerUrl)
        : GoogleAuthorizationCodeFlow.Initializer(authorizationUrl, tokenServerUrl, GoogleAuthConsts.RevokeTokenUrl);

    /// <summary>The broker's local code receiver, opening the sign-in page as the program opens every address (<see cref="Utils.ShellOpen"/>).</summary>
    private sealed class CodeReceiver : LocalServerCodeReceiver
    {
        /// <summary>
        /// Returning true tells the receiver the page was opened, so it waits for the redirect.
        /// </summary>
        protected override bool OpenBrowser(string url)
        {
            Utils.ShellOpen(url);
            return true;
        }
    }
    #endregion

    #region Gruppen und Fotos
    /// <summary>The user's contact groups plus "starred", as resourceName → name.</summary>
    private static async Task<Dictionary<string, string>> LoadGroupMapAsync(PeopleServiceService service, CancellationToken token)
    {
        // Later pages overwrite earlier entries with the same resource name.
        var map = new Dictionary<string, string>();
        string? pageToken = null;
        do
        {
            var request = service.ContactGroups.List();
            request.PageSize = 1000;
            request.PageToken = pageToken;
            var response = await request.ExecuteAsync(token).ConfigureAwait(false);
            foreach (var group in response.ContactGroups ?? [])
            {
                // Only user groups and the starred group are kept; system groups such as
                // myContacts are not in the map, so ToContact skips those memberships.
                if (group.GroupType == "USER_CONTACT_GROUP" || group.ResourceName == StarredGroup)
                    map[group.ResourceName] = group.ResourceName == StarredGroup ? "starred" : group.FormattedName ?? group.Name;
            }
            pageToken = response.NextPageToken;
        } while (!string.IsNullOrEmpty(pageToken));
        return map;
    }

    /// <summary>The resource name of a group name ("★" is the starred group); a missing group is created.</summary>
    private static async Task<string> GroupResourceAsync(PeopleServiceService service, string name, Dictionary<string, string> groupMap, CancellationToken token)
    {
        // The starred group is never created or looked up by name.
        if (name == Star) return StarredGroup;
        // Matched without regard to case; the starred entry is skipped so a user group called
        // "starred" is not confused with it.
        var known = groupMap.FirstOrDefault(g => g.Key != StarredGroup && string.Equals(g.Value, name, StringComparison.OrdinalIgnoreCase));
        // A KeyValuePair default has a null key, which means no group of that name is known.
        if (known.Key != null) return known.Key;
        var created = await service.ContactGroups.Create(new CreateContactGroupRequest { ContactGroup = new ContactGroup { Name = name } })
            .ExecuteAsync(token).ConfigureAwait(false);
        // Added to the caller's map, so later names in the same update, and the caller itself,
        // reuse the new group instead of creating it again.
        groupMap[created.ResourceName] = created.Name ?? name;
        return created.ResourceName;
    }

    private static async Task<Person> UploadPhotoAsync(PeopleServiceService service, string resourceName, Image image, ImageFormat? format, CancellationToken token)
    {
        var request = service.People.UpdateContactPhoto(new UpdateContactPhotoRequest
        {
            PhotoBytes = Convert.ToBase64String(EncodePhoto(image, format)),
            PersonFields = PersonFields
        }, resourceName);
        // The answer carries the person with PersonFields, so its photo URL and new etag can be
        // adopted.
        return (await request.ExecuteAsync(token).ConfigureAwait(false)).Person;
    }

    /// <summary>The picture in its own format when that is JPEG, PNG, GIF or BMP, else as JPEG.</summary>
    private static byte[] EncodePhoto(Image image, ImageFormat? format)
    {
        // ImageFormat instances are compared by Guid, because the image's format object need not
        // be the same instance; a null or other format, e.g. TIFF, becomes JPEG.
        ImageFormat[] accepted = [ImageFormat.Jpeg, ImageFormat.Png, ImageFormat.Gif, ImageFormat.Bmp];
        var target = accepted.FirstOrDefault(f => f.Guid == format?.Guid) ?? ImageFormat.Jpeg;
        using var stream = new MemoryStream();
        image.Save(stream, target);
        return stream.ToArray();
    }

    /// <summary>
    /// Placeholder photos (Default__ true) are skipped and a primary photo preferred; with only
    /// placeholders the URL is null.
    /// </summary>
    private static string? PhotoUrlOf(Person? person) =>
        person?.Photos?.Where(p => p.Default__ != true).OrderByDescending(p => p.Metadata?.Primary == true).FirstOrDefault()?.Url;
    #endregion

    #region Person ↔ Contact
    /// <summary>Takes the server's answer into the contact: resource name, etag, photo, time of change, raw person.</summary>
    private static void Adopt(Contact contact, Person? person)
    {
        // A null answer leaves the contact as it was.
        if (person == null) return;
        contact.RawGooglePerson = person;
        // Resource name and time of change keep their old values when the answer lacks them.
        contact.ResourceName = person.ResourceName ?? contact.ResourceName;
        contact.ETag = person.ETag;
        contact.PhotoUrl = PhotoUrlOf(person);
        contact.LastModified = LastModifiedOf(person) ?? contact.LastModified;
    }

    private static DateTime? LastModifiedOf(Person person)
    {
        // The update time of the CONTACT source, read as UTC; text that does not parse gives null,
        // so Adopt keeps the old time.
        var text = person.Metadata?.Sources?.FirstOrDefault(s => s.Type == "CONTACT")?.UpdateTime;
        return DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal, out var time) ? time : null;
    }

    private static Contact ToContact(Person person, Dictionary<string, string> groupMap)
    {
        var contact = new Contact();
        // Each single-valued field is read from the primary entry, or the first entry when none is
        // primary.
        var name = Primary(person.Names, n => n.Metadata);
        contact.Praefix = name?.HonorificPrefix;
        contact.Vorname = name?.GivenName;
        contact.Zwischenname = name?.MiddleName;
        contact.Nachname = name?.FamilyName;
        contact.Suffix = name?.HonorificSuffix;
        contact.Nickname = Primary(person.Nicknames, n => n.Metadata)?.Value;
        var organization = Primary(person.Organizations, o => o.Metadata);
        contact.Firma = organization?.Name;
        contact.Position = organization?.Title;
        var address = AddressOf(person.Addresses);
        contact.Strasse = address?.StreetAddress;
        contact.Postfach = address?.PoBox;
        contact.PLZ = address?.PostalCode;
        contact.Ort = address?.City;
        contact.Land = address?.Country;
        // Typed lists go through Assign, so e.g. a mobile number lands in Mobil whatever its
        // position in the list.
        ReadTyped(contact, EmailFields, person.EmailAddresses, e => e.Type, e => e.Value);
        ReadTyped(contact, PhoneFields, person.PhoneNumbers, p => p.Type, p => p.Value);
        ReadTyped(contact, UrlFields, person.Urls, u => u.Type, u => u.Value);
        contact.Notizen = Primary(person.Biographies, b => b.Metadata)?.Value;
        // Month and day must both be set and positive; a birthday with a year but no day is not
        // read.
        var date = Primary(person.Birthdays, b => b.Metadata)?.Date;
        // A birthday without a year keeps year 1, so that writing it back leaves the year out again.
        if (date?.Month is int month && date.Day is int day && month > 0 && day > 0)
            contact.Geburtstag = new DateOnly(date.Year is int year && year > 0 ? year : 1, month, day);
        // User-defined entries are found by the property name used as key, the same key
        // SetPersonFieldAsync writes.
        foreach (var field in UserDefinedFields)
            Property(field).SetValue(contact, person.UserDefined?.FirstOrDefault(u => u.Key == field)?.Value);

        var groups = new List<string>();
        foreach (var membership in person.Memberships ?? [])
        {
            var resource = membership.ContactGroupMembership?.ContactGroupResourceName;
            // Starred is skipped here and added once as Star below; resources not in the map, such
            // as system groups, are dropped.
            if (resource == StarredGroup) continue;
            if (resource != null && groupMap.TryGetValue(resource, out var groupName)) groups.Add(groupName);
        }
        if (IsStarred(person)) groups.Add(Star);
        contact.GroupNames = groups;

        // Adopt also stores the person as raw person, which later updates copy and write back
        // over.
        Adopt(contact, person);
        contact.ResetSearchCache();
        return contact;
    }

    /// <summary>Fills one person field of <paramref name="body"/> from the contact, keeping what the raw person has beyond it.</summary>
    private static async Task SetPersonFieldAsync(PeopleServiceService service, Person body, string personField, Contact contact,
        Person? raw, Contact? snapshot, Dictionary<string, string> groupMap, CancellationToken token)
    {
        // Each case sets exactly one body property; when the contact has no text for a field, an
        // empty list is sent so the field is written empty.
        switch (personField)
        {
            case "names":
                // The raw primary name object is reused, so its other properties are kept; raw is
                // a deserialized copy, so changing it does not touch the contact's raw person.
                // Other raw names are not sent.
                var name = Primary(raw?.Names, n => n.Metadata) ?? new Name();
                name.HonorificPrefix = contact.Praefix;
                name.GivenName = contact.Vorname;
                name.MiddleName = contact.Zwischenname;
                name.FamilyName = contact.Nachname;
                name.HonorificSuffix = contact.Suffix;
                body.Names = AnyText(contact.Praefix, contact.Vorname, contact.Zwischenname, contact.Nachname, contact.Suffix) ? [name] : [];
                break;
            case "nicknames":
                // Only one nickname is written; further raw nicknames are not kept.
                body.Nicknames = AnyText(contact.Nickname) ? [new Nickname { Value = contact.Nickname }] : [];
                break;
            case "organizations":
                var organization = Primary(raw?.Organizations, o => o.Metadata) ?? new Organization();
                organization.Name = contact.Firma;
                organization.Title = contact.Position;
                body.Organizations = AnyText(contact.Firma, contact.Position) ? [organization] : [];
                break;
            case "addresses":
                // The whole raw address list is kept and only the assigned address is edited;
                // without any address text that one entry is removed and the others stay.
                var addresses = raw?.Addresses?.ToList() ?? [];
                var address = AddressOf(addresses);
                // A new address gets the GoogleField category of Strasse as its type.
                if (address == null) addresses.Add(address = new Address { Type = Category(nameof(Contact.Strasse)) });
                address.StreetAddress = contact.Strasse;
                address.PoBox = contact.Postfach;
                address.PostalCode = contact.PLZ;
                address.City = contact.Ort;
                address.Country = contact.Land;
                if (!AnyText(contact.Strasse, contact.Postfach, contact.PLZ, contact.Ort, contact.Land)) addresses.Remove(address);
                body.Addresses = addresses;
                break;
            case "emailAddresses":
                body.EmailAddresses = WriteTyped(contact, EmailFields, raw?.EmailAddresses, e => e.Type, (e, v) => e.Value = v, (t, v) => new EmailAddress { Type = t, Value = v });
                break;
            case "phoneNumbers":
                body.PhoneNumbers = WriteTyped(contact, PhoneFields, raw?.PhoneNumbers, p => p.Type, (p, v) => p.Value = v, (t, v) => new PhoneNumber { Type = t, Value = v });
                break;
            case "urls":
                body.Urls = WriteTyped(contact, UrlFields, raw?.Urls, u => u.Type, (u, v) => u.Value = v, (t, v) => new Url { Type = t, Value = v });
                break;
            case "biographies":
                body.Biographies = AnyText(contact.Notizen) ? [new Biography { Value = contact.Notizen, ContentType = "TEXT_PLAIN" }] : [];
                break;
            case "birthdays":
                // Year 1 stands for "no year" as in ToContact: a birthday read as 0001-03-01 goes
                // back as month 3, day 1 without year.
                body.Birthdays = contact.Geburtstag is DateOnly birthday
                    ? [new Birthday { Date = new Date { Year = birthday.Year > 1 ? birthday.Year : null, Month = birthday.Month, Day = birthday.Day } }]
                    : [];
                break;
            case "userDefined":
                // Raw user-defined entries with other keys are kept; the four own keys are
                // rebuilt, and empty values are left out.
                var entries = raw?.UserDefined?.Where(u => !UserDefinedFields.Contains(u.Key)).ToList() ?? [];
                foreach (var field in UserDefinedFields)
                    if (Property(field).GetValue(contact) is string value && value.Length > 0)
                        entries.Add(new UserDefined { Key = field, Value = value });
                body.UserDefined = entries;
                break;
            case "memberships":
                body.Memberships = await MembershipsAsync(service, contact, raw, snapshot, groupMap, token).ConfigureAwait(false);
                break;
        }
    }

    /// <summary>
    /// The memberships after the change: those of the raw person (system groups such as "myContacts" stay),
    /// less the groups removed and plus the groups added since the snapshot (or since the raw person).
    /// </summary>
    private static async Task<IList<Membership>> MembershipsAsync(PeopleServiceService service, Contact contact, Person? raw,
        Contact? snapshot, Dictionary<string, string> groupMap, CancellationToken token)
    {
        // Without a raw person (a new contact) the list starts with the myContacts membership.
        var memberships = raw?.Memberships?.ToList() ?? [NewMembership(MyContactsGroup)];
        // The groups before the change: the snapshot's, else those read from the raw person, else
        // none.
        IEnumerable<string> before = snapshot?.GroupNames ?? (raw == null ? [] : ToContact(raw, groupMap).GroupNames);
        // Both differences ignore case, so renaming "Work" to "work" neither removes nor adds;
        // blank names are never added.
        var removed = before.Except(contact.GroupNames, StringComparer.OrdinalIgnoreCase).ToList();
        var added = contact.GroupNames.Except(before, StringComparer.OrdinalIgnoreCase).Where(n => !string.IsNullOrWhiteSpace(n)).ToList();

        foreach (var groupName in removed)
        {
            // Names are resolved as in GroupResourceAsync, but a removed name is never created.
            var resource = groupName == Star ? StarredGroup
                : groupMap.FirstOrDefault(g => g.Key != StarredGroup && string.Equals(g.Value, groupName, StringComparison.OrdinalIgnoreCase)).Key;
            memberships.RemoveAll(m => m.ContactGroupMembership?.ContactGroupResourceName == resource);
        }
        foreach (var groupName in added)
        {
            var resource = await GroupResourceAsync(service, groupName, groupMap, token).ConfigureAwait(false);
            // A group already present is not added a second time.
            if (!memberships.Any(m => m.ContactGroupMembership?.ContactGroupResourceName == resource))
                memberships.Add(NewMembership(resource));
        }
        return memberships;
    }

    private static Membership NewMembership(string groupResourceName) => new()
    {
        ContactGroupMembership = new ContactGroupMembership { ContactGroupResourceName = groupResourceName }
    };

    private static bool IsStarred(Person person) =>
        person.Memberships?.Any(m => m.ContactGroupMembership?.ContactGroupResourceName == StarredGroup) == true;

    /// <summary>
    /// Pairs fields with list entries: first each field with an entry of its GoogleField category, then the fields
    /// left over with the entries left over, in order.
    /// </summary>
    private static int[] Assign<T>(string[] fields, IList<T>? entries, Func<T, string?> typeOf)
    {
        // -1 marks a field with no entry. Example: first field with category "home", second
        // without, entries [work, home]; pass one gives the first field entry 1, pass two gives
        // the second field entry 0, since "work" is no field's category.
        var result = Enumerable.Repeat(-1, fields.Length).ToArray();
        var used = new HashSet<int>();
        for (int f = 0; f < fields.Length; f++)
        {
            var category = Category(fields[f]);
            // Fields without a category skip the typed pass and only take leftovers.
            for (int e = 0; category != null && e < (entries?.Count ?? 0); e++)
            {
                if (!used.Contains(e) && string.Equals(typeOf(entries![e]), category, StringComparison.OrdinalIgnoreCase))
                {
                    result[f] = e;
                    used.Add(e);
                    break;
                }
            }
        }
        var categories = fields.Select(Category).Where(c => c != null).ToList();
        for (int f = 0; f < fields.Length; f++)
        {
            if (result[f] >= 0) continue;
            // Entries whose type another field stands for wait for that field; the others are taken in order.
            for (int e = 0; e < (entries?.Count ?? 0); e++)
            {
                // An entry without a type is not any field's category, so it is taken in order.
                if (!used.Contains(e) && !categories.Contains(typeOf(entries![e]), StringComparer.OrdinalIgnoreCase))
                {
                    result[f] = e;
                    used.Add(e);
                    break;
                }
            }
        }
        return result;
    }

    private static void ReadTyped<T>(Contact contact, string[] fields, IList<T>? entries, Func<T, string?> typeOf, Func<T, string?> valueOf)
    {
        // A field with no entry is set to null, so a value removed at Google is cleared locally.
        var assigned = Assign(fields, entries, typeOf);
        for (int f = 0; f < fields.Length; f++)
            Property(fields[f]).SetValue(contact, assigned[f] >= 0 ? valueOf(entries![assigned[f]]) : null);
    }

    /// <summary>The raw list with the contact's values written into their entries (new ones typed by category, empty ones removed).</summary>
    private static List<T> WriteTyped<T>(Contact contact, string[] fields, IList<T>? rawEntries, Func<T, string?> typeOf,
        Action<T, string> setValue, Func<string?, string, T> create)
    {
        // Works on a copy; entries beyond the fields' count stay untouched in the result.
        var entries = rawEntries?.ToList() ?? [];
        var assigned = Assign(fields, entries, typeOf);
        var removed = new List<T>();
        for (int f = 0; f < fields.Length; f++)
        {
            var value = Property(fields[f]).GetValue(contact) as string;
            if (assigned[f] >= 0)
            {
                // Entries are collected and removed only after the loop, so the indexes from
                // Assign stay valid while writing.
                if (string.IsNullOrEmpty(value)) removed.Add(entries[assigned[f]]);
                else setValue(entries[assigned[f]], value!);
            }
            else if (!string.IsNullOrEmpty(value)) entries.Add(create(Category(fields[f]), value!));
        }
        entries.RemoveAll(removed.Contains);
        return entries;
    }

    private static Address? AddressOf(IList<Address>? addresses)
    {
        // The address with Strasse's category, else the first address; null for a null or empty
        // list.
        var assigned = Assign([nameof(Contact.Strasse)], addresses, a => a.Type);
        return assigned[0] >= 0 ? addresses![assigned[0]] : null;
    }

    /// <summary>
    /// Null for a null or empty list.
    /// </summary>
    private static T? Primary<T>(IList<T>? entries, Func<T, FieldMetadata?> metadataOf) where T : class =>
        entries?.FirstOrDefault(e => metadataOf(e)?.Primary == true) ?? entries?.FirstOrDefault();

    /// <summary>
    /// Null when the property has no GoogleField attribute; such fields only take leftovers in
    /// Assign.
    /// </summary>
    private static string? Category(string field) => Property(field).GetCustomAttribute<GoogleFieldAttribute>()?.Category;

    /// <summary>
    /// Field names come from nameof on Contact, so the property is expected to exist.
    /// </summary>
    private static PropertyInfo Property(string field) => typeof(Contact).GetProperty(field)!;

    /// <summary>
    /// Whitespace-only values count as no text, so such fields are written as empty.
    /// </summary>
    private static bool AnyText(params string?[] values) => values.Any(v => !string.IsNullOrWhiteSpace(v));
    #endregion
}
