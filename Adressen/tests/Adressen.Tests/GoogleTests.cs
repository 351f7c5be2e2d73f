/*
 * Runs GooglePeopleManager against a GooglePeopleServer on a free loopback port. The constructor
 * points the three GoogleEndpoints environment variables at that server, writes a client secret
 * and an unexpired token into a fresh temp directory, clears the manager's static service cache,
 * and seeds one contact group and three persons. Each test then loads, edits, creates or deletes
 * through the manager and checks the outcome by reloading or by reading the server's JSON. Dispose
 * undoes all of this so that the process-wide variables and cache do not carry over into the next
 * test, and the "Google" collection keeps these tests from running in parallel.
 */
using System.Drawing.Imaging;
using System.Net;
using System.Net.Sockets;
using Google;
using GoogleServer;

namespace Adressen.Tests;

/// <summary>GooglePeopleManager against the People stand-in server on 127.0.0.1, signed in with a stored token.</summary>
[Collection("Google")]
public sealed class GoogleTests : IDisposable
{
    private readonly GooglePeopleServer server;
    /// <summary>
    /// A unique directory per test instance holds the client secret and the token folder; Dispose
    /// deletes it and ignores an IOException.
    /// </summary>
    private readonly string directory = Path.Combine(Path.GetTempPath(), "adressen-google-" + Guid.NewGuid().ToString("N"));
    private readonly string tokenDirectory;
    private readonly GooglePeopleManager manager;
    /// <summary>
    /// The resource name the server assigned to the Familie group, used as a key into GroupMap and
    /// inside the seeded membership JSON.
    /// </summary>
    private readonly string familie;

    public GoogleTests()
    {
        // Binding port 0 lets the OS choose a free port; the probe is stopped right away so the
        // server can bind that port itself.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        server = new GooglePeopleServer(port);
        server.Start();
        Environment.SetEnvironmentVariable(GoogleEndpoints.BaseVariable, server.BaseAddress);
        Environment.SetEnvironmentVariable(GoogleEndpoints.TokenVariable, server.TokenEndpoint);
        Environment.SetEnvironmentVariable(GoogleEndpoints.AuthorizationVariable, server.AuthorizationEndpoint);

        Directory.CreateDirectory(directory);
        string secretPath = Path.Combine(directory, "client_secret.json");
        File.WriteAllText(secretPath, """{"installed":{"client_id":"adressen-test","client_secret":"geheim","redirect_uris":["http://127.0.0.1"]}}""");
        tokenDirectory = Path.Combine(directory, "token");
        // With an unexpired token a load needs no interactive sign-in, which the load test checks
        // through LastAuthorizationWasInteractive.
        server.WriteToken(tokenDirectory, expired: false);
        // The static cache is cleared before the manager is built, so nothing cached for an
        // earlier test's server and port is reused.
        GooglePeopleManager.ClearServiceCache();
        manager = new GooglePeopleManager(secretPath, tokenDirectory);

        familie = server.AddContactGroup("Familie");
        // In a $$$ raw string interpolation needs three braces, so {{{familie}}} inserts the group
        // name while the JSON's single and double braces stay literal. The work address is listed
        // before the home address, yet Mail1 must come out as the home one.
        server.AddPerson($$$"""
            {"names":[{"givenName":"Erika","familyName":"Muster"}],
             "emailAddresses":[{"value":"erika@firma.de","type":"work"},{"value":"erika@privat.de","type":"home"}],
             "phoneNumbers":[{"value":"0171 1234567","type":"mobile"}],
             "addresses":[{"type":"home","streetAddress":"Hauptstr. 1","postalCode":"12345","city":"Musterstadt"}],
             "birthdays":[{"date":{"year":1980,"month":5,"day":17}}],
             "userDefined":[{"key":"Anrede","value":"Frau"}],
             "memberships":[{"contactGroupMembership":{"contactGroupResourceName":"contactGroups/myContacts"}},
                            {"contactGroupMembership":{"contactGroupResourceName":"{{{familie}}}"}},
                            {"contactGroupMembership":{"contactGroupResourceName":"contactGroups/starred"}}]}
            """);
        server.AddPerson("""{"names":[{"givenName":"Max","familyName":"Beispiel"}]}""");
        // A person with only an organization; it loads with a null Vorname and the organization
        // name as Firma.
        server.AddPerson("""{"organizations":[{"name":"Beispiel GmbH"}]}""");
    }

    public void Dispose()
    {
        GooglePeopleManager.ClearServiceCache();
        server.Dispose();
        foreach (var name in new[] { GoogleEndpoints.BaseVariable, GoogleEndpoints.TokenVariable, GoogleEndpoints.AuthorizationVariable })
            Environment.SetEnvironmentVariable(name, null);
        try { Directory.Delete(directory, true); } catch (IOException) { }
    }

    [Fact]
    public async Task Load_ReturnsEveryPageWithFieldsByCategoryAndGroups()
    {
        // With three persons and at most two per page, the manager has to follow a second page to
        // return all three.
        server.MaxPageSize = 2;
        var result = await manager.LoadContactsAsync(CancellationToken.None);

        Assert.False(manager.LastAuthorizationWasInteractive);
        Assert.Equal(3, result.Contacts.Count);
        Assert.Equal("Familie", result.GroupMap[familie]);
        Assert.Equal("starred", result.GroupMap["contactGroups/starred"]);
        var erika = result.Contacts.Single(c => c.Vorname == "Erika");
        Assert.Equal(("Muster", "erika@privat.de", "erika@firma.de", "0171 1234567", "Musterstadt", "Frau"),
            (erika.Nachname, erika.Mail1, erika.Mail2, erika.Mobil, erika.Ort, erika.Anrede));
        Assert.Null(erika.Telefon1);
        Assert.Equal(new DateOnly(1980, 5, 17), erika.Geburtstag);
        // Of the three memberships, myContacts is not shown and starred appears as ★, so two names
        // remain.
        Assert.Equal(["Familie", "★"], erika.GroupNames);
        Assert.StartsWith("people/", erika.ResourceName);
        Assert.False(string.IsNullOrEmpty(erika.ETag));
        Assert.Equal("Beispiel GmbH", result.Contacts.Single(c => c.Vorname == null).Firma);
    }

    [Fact]
    public async Task Update_SendsOnlyChangedFieldsAndStaleEtagRaisesTheCaughtException()
    {
        var loaded = await manager.LoadContactsAsync(CancellationToken.None);
        var (erika, groupMap) = (loaded.Contacts.Single(c => c.Vorname == "Erika"), loaded.GroupMap);
        // This clone is taken before the edits and keeps the etag from the load, which the update
        // below makes stale.
        var snapshot = (Contact)erika.Clone();
        erika.Vorname = "Erika Maria";
        erika.Ort = "nur lokal geändert";
        erika.GroupNames = ["Verein"];

        // Only Vorname and GroupNames are named as changed, so the local Ort edit must not reach
        // the server, as the reload confirms.
        await manager.UpdateContactAsync(erika, ["Vorname", "GroupNames"], groupMap, snapshot, true, CancellationToken.None);

        var reloaded = (await manager.LoadContactsAsync(CancellationToken.None)).Contacts.Single(c => c.Vorname == "Erika Maria");
        Assert.Equal(("Musterstadt", "erika@privat.de"), (reloaded.Ort, reloaded.Mail1));
        Assert.Equal(["Verein"], reloaded.GroupNames);
        // Verein did not exist on the server; the update must create it and add it to the groupMap
        // that was passed in.
        Assert.Contains("Verein", groupMap.Values);
        // Replacing GroupNames still keeps the myContacts membership, which is not one of the
        // shown group names.
        Assert.Contains("contactGroups/myContacts", server.GetPersonJson(erika.ResourceName));
        Assert.Equal(reloaded.ETag, erika.ETag);

        // The snapshot still carries the etag from before the update, as a contact changed meanwhile elsewhere would.
        snapshot.Nachname = "Neu";
        var ex = await Assert.ThrowsAsync<GoogleApiException>(() =>
            manager.UpdateContactAsync(snapshot, ["Nachname"], groupMap, null, true, CancellationToken.None));
        // The exception must carry status 412, 400 or 409 and mention an etag or a precondition in
        // its message.
        Assert.True(ex.HttpStatusCode is HttpStatusCode.PreconditionFailed or HttpStatusCode.BadRequest or HttpStatusCode.Conflict);
        Assert.True(ex.Message.Contains("etag", StringComparison.OrdinalIgnoreCase) || ex.Message.Contains("precondition", StringComparison.OrdinalIgnoreCase), ex.Message);
    }

    [Fact]
    public async Task CreateWithPhoto_ThenDeletePhotoAndContact()
    {
        using var photo = new Bitmap(3, 2);
        var contact = new Contact { Vorname = "Neu", Mail2 = "neu@firma.de", GroupNames = ["Familie"] };

        var created = await manager.CreateContactAsync(contact, photo, ImageFormat.Png, CancellationToken.None);

        Assert.StartsWith("people/", created.ResourceName);
        // The 3×2 PNG is fetched back from PhotoUrl and must decode to the same size.
        using (var downloaded = Image.FromStream(new MemoryStream(await HttpService.Client.GetByteArrayAsync(created.PhotoUrl))))
            Assert.Equal(new Size(3, 2), downloaded.Size);
        var person = await manager.GetRawPersonAsync(created.ResourceName, CancellationToken.None);
        Assert.Equal(created.ETag, person.ETag);
        // Mail2 is sent as the work address.
        Assert.Equal("work", person.EmailAddresses.Single().Type);
        Assert.Contains(person.Memberships, m => m.ContactGroupMembership.ContactGroupResourceName == familie);

        // Deleting the photo returns no URL and a new etag, because the person has changed.
        var (photoUrl, etag) = await manager.DeleteContactPhotoAsync(created.ResourceName, CancellationToken.None);
        Assert.Null(photoUrl);
        Assert.NotEqual(created.ETag, etag);

        await manager.DeleteContactAsync(created.ResourceName, CancellationToken.None);
        var ex = await Assert.ThrowsAsync<GoogleApiException>(() => manager.GetRawPersonAsync(created.ResourceName, CancellationToken.None));
        Assert.Equal(HttpStatusCode.NotFound, ex.HttpStatusCode);
    }

    [Fact]
    public async Task DeleteGroup_RemovesItsMembershipsButKeepsTheContacts()
    {
        await manager.DeleteContactGroupAsync(familie, CancellationToken.None);

        var result = await manager.LoadContactsAsync(CancellationToken.None);
        Assert.DoesNotContain(familie, result.GroupMap.Keys);
        // The contact itself survives, and only the starred marker remains among its groups.
        Assert.Equal(["★"], result.Contacts.Single(c => c.Vorname == "Erika").GroupNames);
    }

    [Fact]
    public async Task SignInWithoutToken_OpensTheSignInPageThroughXdgOpen_AndStoresTheToken()
    {
        // Emptying the token directory forces an interactive sign-in; LogXdgOpen starts recording
        // the URLs passed to xdg-open.
        foreach (var file in Directory.GetFiles(tokenDirectory)) File.Delete(file);
        MainWindow.LogXdgOpen();

        var load = manager.LoadContactsAsync(CancellationToken.None);
        // Waits for a recorded URL that starts with the authorization endpoint followed by a
        // query; if none arrives, the failure message shows any exception the load has already
        // raised.
        string? url = MainWindow.XdgOpened(line => line.StartsWith(server.AuthorizationEndpoint + "?"));
        Assert.True(url != null, load.Exception?.ToString());
        // The browser: the stand-in's sign-in page sends it straight back to the program's receiver with a code.
        await HttpService.Client.GetStringAsync(url);

        Assert.Equal(3, (await load).Contacts.Count);
        Assert.True(manager.LastAuthorizationWasInteractive);
        // The completed sign-in leaves exactly one token file.
        Assert.Single(Directory.GetFiles(tokenDirectory));
    }

    [Theory]
    [InlineData(false)]
    [InlineData(true)]
    public async Task ExpiredSignIn_IsRefreshedOrSurfacesAsUnauthorizedAccess(bool refuseRefresh)
    {
        // An expired token forces a refresh, and RefuseRefresh decides whether the server grants
        // it.
        server.WriteToken(tokenDirectory, expired: true);
        server.RefuseRefresh = refuseRefresh;

        if (!refuseRefresh)
        {
            Assert.Equal(3, (await manager.LoadContactsAsync(CancellationToken.None)).Contacts.Count);
            return;
        }
        await Assert.ThrowsAsync<UnauthorizedAccessException>(() => manager.LoadContactsAsync(CancellationToken.None));
        // The refused token is gone, so the next load signs in anew instead of failing again.
        Assert.Empty(Directory.GetFiles(tokenDirectory));
    }
}
