/*
 * Tests the data layer against real SQLite files in a per-instance temporary folder. The files are
 * created through AdressenDbContext, or through raw SqliteConnection SQL for foreign or legacy
 * schemas. Most tests write in one context, dispose it, and reopen the file in a fresh context, so
 * that what they check has really gone through the database. They cover migration of older and
 * legacy files, change analysis and revert, group and advanced-search filters, the view-state side
 * file, the contact photo cache, and settings persistence.
 */
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;

namespace Adressen.Tests;

/// <summary>The data layer as the main window uses it: create, open checks, migration, change analysis, filters, settings.</summary>
public sealed class DataTests : IDisposable
{
    /// <summary>
    /// The GUID suffix gives each test instance its own folder, so test runs do not share database
    /// files.
    /// </summary>
    private readonly string _folder = Path.Combine(Path.GetTempPath(), "adressen-data-" + Guid.NewGuid().ToString("N"));

    public DataTests() => Directory.CreateDirectory(_folder);

    public void Dispose()
    {
        // Pooled SQLite connections can keep the files open; clearing the pools first lets the
        // folder be deleted. A remaining IOException is ignored, so cleanup cannot fail a test.
        SqliteConnection.ClearAllPools();
        try { Directory.Delete(_folder, true); } catch (IOException) { }
    }

    private string NewPath(string name = "Adressen.adb") => Path.Combine(_folder, name);

    /// <summary>As FrmAdressen.CreateNewDatabase: EnsureCreated, then user_version 5.</summary>
    private static string CreateNewDatabase(string path)
    {
        using var context = new AdressenDbContext(path);
        context.Database.EnsureCreated();
        // The tests below expect AdressenDbContext.DbVersion to equal this value, so a freshly
        // created file counts as current and needs no migration.
        context.Database.ExecuteSqlRaw("PRAGMA user_version = 5");
        return path;
    }

    /// <summary>
    /// Only constant table names are passed in; the result is the row count read as a single int.
    /// </summary>
    private static int Count(AdressenDbContext context, string table) =>
        context.Database.SqlQueryRaw<int>($"SELECT COUNT(*) FROM {table}").Single();

    private static Adresse AddSample(AdressenDbContext context, string nachname, params string[] groups)
    {
        var address = new Adresse { Vorname = "Max", Nachname = nachname, Ort = "Entenhausen" };
        foreach (var name in groups)
        {
            // Looking the group up in Local without regard to case makes "familie" reuse a tracked
            // "Familie" group instead of adding a second group row.
            var group = context.Gruppen.Local.FirstOrDefault(g => g.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
            if (group == null) context.Gruppen.Add(group = new Gruppe { Name = name });
            address.Gruppen.Add(group);
        }
        context.Adressen.Add(address);
        return address;
    }

    [Fact]
    public void NewFile_OpensAsCurrent_AndKeepsAddressWithGroupsPhotoDocumentBirthday()
    {
        // A new file must contain Parameter but not the legacy Settings table. The open checks use
        // these two tables to tell a current file from a legacy one.
        var path = CreateNewDatabase(NewPath());
        using (var context = new AdressenDbContext(path))
        {
            var tables = context.Database.GetTableNames();
            Assert.Contains("Parameter", tables);
            Assert.DoesNotContain("Settings", tables);
            Assert.Equal(AdressenDbContext.DbVersion, context.Database.SqlQueryRaw<int>("PRAGMA user_version").AsEnumerable().FirstOrDefault());
            Assert.True(context.Database.GetMigrations().Any());

            // As the Google backup builds it: groups not in the set yet, photo and document, all before Add.
            var address = new Adresse { Nachname = "Mustermann", Geburtstag = new DateOnly(1995, 3, 6), Foto = new Foto { Fotodaten = [1, 2, 3] } };
            // Document and groups are attached to an address that is not tracked yet, so Add must
            // pick up the whole graph.
            address.Dokumente.Add(new Dokument { Dateipfad = @"C:\Briefe\a.docx" });
            address.Gruppen.Add(new Gruppe { Name = "Familie" });
            address.Gruppen.Add(new Gruppe { Name = "★" });
            context.Adressen.Add(address);
            // Through AddSample's lookup this second address shares the "Familie" group of the
            // first, which is why that group later has two addresses.
            AddSample(context, "Musterfrau", "familie");
            Assert.True(context.ChangeTracker.HasChanges());
            context.SaveChanges();
        }

        using (var context = new AdressenDbContext(path))
        {
            // Nothing is loaded by the caller: the form binds Local straight away, then tidies the view state
            // and reads the parameters.
            Assert.Equal(2, context.Adressen.Local.ToBindingList().Count);
            // Contact is a separate set whose Local stays empty here; only the addresses are
            // expected to be there after opening.
            Assert.Empty(context.Contact.Local.ToBindingList());
            context.CleanupAnsicht();
            Assert.Empty(Parameter.LoadFrom(context));
            var address = Assert.Single(context.Adressen.Local, a => a.Nachname == "Mustermann");
            Assert.Equal(new DateOnly(1995, 3, 6), address.Geburtstag);
            Assert.Equal(["Familie", "★"], address.Gruppen.Select(g => g.Name).OrderBy(n => n, StringComparer.Ordinal));
            Assert.Equal(2, context.Gruppen.Local.Single(g => g.Name == "Familie").Adressen.Count);
            Assert.Equal(@"C:\Briefe\a.docx", Assert.Single(context.Dokumente.Local).Dateipfad);
            // LastModified was never set by the test, so saving must have filled it in.
            Assert.NotNull(address.LastModified);
            Assert.Equal("wal", context.Database.SqlQueryRaw<string>("PRAGMA journal_mode").Single());
            // The photo is not loaded along with the address; it only appears after the explicit
            // reference load that follows.
            Assert.Null(address.Foto);
            context.Entry(address).Reference(a => a.Foto!).Load();
            Assert.Equal(new byte[] { 1, 2, 3 }, address.Foto!.Fotodaten);

            // Dropping a group keeps the group row; removing the address takes photo, document and links along.
            address.Gruppen.Remove(address.Gruppen.Single(g => g.Name == "★"));
            Assert.Equal(2, context.SaveChanges()); // the link row and the address's LastModified
            // Three link rows existed (Mustermann–Familie, Mustermann–★, Musterfrau–Familie);
            // dropping ★ leaves two.
            Assert.Equal(2, Count(context, "AdresseGruppe"));
            context.Adressen.Remove(address);
            // The group's Adressen collection already shrinks in memory before SaveChanges,
            // because the removal is reflected in the tracked relationship.
            Assert.Single(context.Gruppen.Local.Single(g => g.Name == "Familie").Adressen);
            context.SaveChanges();
            // Photo and document rows go with the address and so does its remaining link. The
            // other address's link stays, and both group rows stay.
            Assert.Equal([0, 0, 1, 2], new[] { "Foto", "Dokumente", "AdresseGruppe", "Gruppen" }.Select(t => Count(context, t)));

            // Removing a group removes its links and empties the addresses' collections.
            context.Gruppen.Remove(context.Gruppen.Local.Single(g => g.Name == "Familie"));
            // Removing the group clears the remaining address's Gruppen collection in memory
            // before saving.
            Assert.Empty(context.Adressen.Local.Single().Gruppen);
            context.SaveChanges();
            Assert.Equal(0, Count(context, "AdresseGruppe"));
        }
    }

    [Fact]
    public void OlderVersion_IsMigratedToCurrent()
    {
        var path = CreateNewDatabase(NewPath());
        using (var context = new AdressenDbContext(path))
        {
            AddSample(context, "Alt", "Verein");
            context.SaveChanges();
            // Dropping Contact and lowering user_version to 4 makes the file look older. The
            // reopen must then take the migration path.
            context.Database.ExecuteSqlRaw("DROP TABLE Contact");
            context.Database.ExecuteSqlRaw("PRAGMA user_version = 4");
        }

        using (var context = new AdressenDbContext(path))
        {
            // The open path: version below DbVersion → Migrate().
            int version = context.Database.SqlQueryRaw<int>("PRAGMA user_version").AsEnumerable().FirstOrDefault();
            // The file's version is below DbVersion and its data is still readable, which is the
            // case where the open path calls Migrate.
            Assert.True(version < AdressenDbContext.DbVersion);
            Assert.True(context.Database.GetMigrations().Any() && context.Adressen.Any());
            context.Database.Migrate();
        }

        using (var context = new AdressenDbContext(path))
        {
            Assert.Equal(AdressenDbContext.DbVersion, context.Database.SqlQueryRaw<int>("PRAGMA user_version").Single());
            // Migrate must recreate the dropped Contact table and raise user_version, and the
            // existing address with its group must survive.
            Assert.Contains("Contact", context.Database.GetTableNames());
            Assert.Equal("Verein", context.Adressen.Local.Single().Gruppen.Single().Name);
        }
    }

    [Theory]
    [InlineData("CREATE TABLE Foo (Id INTEGER)", false, false)]
    [InlineData("CREATE TABLE Parameter (Name TEXT); CREATE TABLE Settings (Name TEXT)", true, true)]
    public void OpenChecks_TellForeignAndLegacyFilesApart(string schema, bool hasParameter, bool hasSettings)
    {
        // The file is written with raw SQL so that it has only the given tables. The context is
        // then used just to list them, with no EnsureCreated.
        var path = NewPath("fremd.adb");
        using (var connection = new SqliteConnection($"Data Source={path}"))
        {
            connection.Open();
            using var command = connection.CreateCommand();
            command.CommandText = schema;
            command.ExecuteNonQuery();
        }
        using var context = new AdressenDbContext(path);
        var tables = context.Database.GetTableNames();
        Assert.Equal(hasParameter, tables.Contains("Parameter"));
        Assert.Equal(hasSettings, tables.Contains("Settings"));
    }

    [Fact]
    public void LegacyFile_IsConvertedWithGroupsDocumentsAndBirthdays()
    {
        var path = NewPath("alt.adb");
        using (var connection = new SqliteConnection($"Data Source={path}"))
        {
            connection.Open();
            using var command = connection.CreateCommand();
            // The legacy layout keeps groups as "; "-separated text, documents as "|"-separated
            // paths and birthdays as day.month.year text. The second row has a lower-case group
            // name and a birthday that cannot be parsed.
            command.CommandText = "CREATE TABLE Settings (Name TEXT); CREATE TABLE Parameter (Name TEXT PRIMARY KEY, Wert TEXT);"
                + "CREATE TABLE Adressen (Id INTEGER PRIMARY KEY, Vorname TEXT, Nachname TEXT, Gruppen TEXT, Dokumente TEXT, Geburtstag TEXT);"
                + @"INSERT INTO Adressen VALUES (7, 'Erika', 'Muster', 'Familie; Verein', 'C:\a.pdf|C:\b.pdf', '6.3.1995');"
                + "INSERT INTO Adressen VALUES (8, 'Otto', 'Normal', 'familie', NULL, 'irgendwann');";
            command.ExecuteNonQuery();
        }

        using (var context = new AdressenDbContext(path))
        {
            var (success, logs) = DatabaseMigrator.MigrateLegacyData(context);
            Assert.True(success, string.Join("\n", logs));
            // The unparseable birthday must not fail the conversion; it shows up in the log
            // instead.
            Assert.Contains(logs, l => l.Contains("irgendwann"));
        }

        using (var context = new AdressenDbContext(path))
        {
            // After conversion the Settings table is gone and user_version is current, so the file
            // no longer counts as legacy.
            Assert.DoesNotContain("Settings", context.Database.GetTableNames());
            Assert.Equal(AdressenDbContext.DbVersion, context.Database.SqlQueryRaw<int>("PRAGMA user_version").Single());
            var erika = context.Adressen.Local.Single(a => a.Id == 7);
            Assert.Equal(new DateOnly(1995, 3, 6), erika.Geburtstag);
            Assert.Equal(["Familie", "Verein"], erika.Gruppen.Select(g => g.Name).OrderBy(n => n, StringComparer.Ordinal));
            Assert.Equal(2, erika.Dokumente.Count);
            var otto = context.Adressen.Local.Single(a => a.Id == 8);
            Assert.Null(otto.Geburtstag);
            // For the row whose birthday could not be read, the birthday is null and Erinnerung is
            // expected to be true.
            Assert.True(otto.Erinnerung);
            // "familie" and "Familie" must end up as one shared group object, not two groups.
            Assert.Same(erika.Gruppen.Single(g => g.Name == "Familie"), otto.Gruppen.Single());
        }
    }

    [Fact]
    public async Task ChangeAnalyzer_FindsRealChangesOnly_AndRevertsThem()
    {
        var path = CreateNewDatabase(NewPath());
        using (var context = new AdressenDbContext(path))
        {
            var sample = AddSample(context, "Mustermann", "Familie");
            sample.Foto = new Foto { Fotodaten = [9] };
            sample.Dokumente.Add(new Dokument { Dateipfad = "/brief.odt" });
            context.SaveChanges();
        }
        using (var context = new AdressenDbContext(path))
        {
            var address = context.Adressen.Local.Single();
            context.Entry(address).Reference(a => a.Foto!).Load();
            // Changing only the surrounding spaces of a value is not counted as a real change.
            address.Vorname = " Max ";
            Assert.False(DbChangeAnalyzer.AnalyzeChanges(context).HasChanges);

            address.Ort = "Gansingen";
            // SearchText follows the new town in lower case right away. The revert below must
            // bring it back.
            Assert.Contains("gansingen", address.SearchText);
            address.Gruppen.Clear();
            address.Foto = null;
            address.Dokumente.Clear();
            context.Adressen.Add(new Adresse { Nachname = "Neu" });
            var analysis = DbChangeAnalyzer.AnalyzeChanges(context);
            Assert.True(analysis.HasChanges);
            Assert.Contains("1 neue Adresse", analysis.DialogText);
            Assert.Contains("1 geänderte Adresse", analysis.DialogText);
            Assert.Contains("Ort", analysis.ExpanderText);
            // The expected fragments need the changed names listed with ", " in between: Gruppen
            // directly before Ort, Dokumente directly before Foto. The untouched Vorname must not
            // be listed.
            Assert.Contains("Gruppen, Ort", analysis.ExpanderText);
            Assert.Contains("Dokumente, Foto", analysis.ExpanderText);
            Assert.DoesNotContain("Vorname", analysis.ExpanderText);

            using var bindingSource = new BindingSource { DataSource = context.Adressen.Local.ToBindingList() };
            // The revert must restore scalar values, photo, documents and groups of the changed
            // address, and drop the newly added one from Local. After that a second analysis finds
            // nothing.
            await DbChangeAnalyzer.RevertChangesAsync(analysis.RealChanges, bindingSource);
            Assert.Equal("Entenhausen", address.Ort);
            Assert.DoesNotContain("gansingen", address.SearchText);
            Assert.Equal(new byte[] { 9 }, address.Foto?.Fotodaten);
            Assert.Equal("/brief.odt", address.Dokumente.Single().Dateipfad);
            Assert.Equal("Familie", address.Gruppen.Single().Name);
            Assert.Single(context.Adressen.Local);
            Assert.False(DbChangeAnalyzer.AnalyzeChanges(context).HasChanges);
        }
    }

    [Fact]
    public void ViewState_IsKeptBesideTheDatabase()
    {
        var path = CreateNewDatabase(NewPath());
        using (var context = new AdressenDbContext(path))
        {
            // Two view entries are set; after cleanup and disposal only "Address" is expected to
            // survive in the side file.
            context.Ansicht["Address"] = new Adressen.data.AnsichtEintrag { Dgv = new Adressen.data.DgvAnsicht { ColumnWidths = [50, 80], HideColumns = ["Fax"] } };
            context.Ansicht["Alt"] = new Adressen.data.AnsichtEintrag { Dgv = new Adressen.data.DgvAnsicht { ColumnWidths = [1] } };
            context.CleanupAnsicht();
        }
        // The view state lives in a file with the database's name and the extension ".ansicht",
        // not inside the database.
        Assert.True(File.Exists(Path.ChangeExtension(path, ".ansicht")));
        using (var context = new AdressenDbContext(path))
        {
            Assert.Equal([50, 80], context.Ansicht["Address"]?.Dgv?.ColumnWidths);
            // An entry under an unused key is dropped, and a key that was never stored reads as
            // null.
            Assert.Null(context.Ansicht["Alt"]);
            Assert.Null(context.Ansicht["Contact"]);
        }
    }

    [Theory]
    [InlineData("", "", true)]
    [InlineData("familie", "", true)]
    [InlineData("Verein", "", false)]
    [InlineData("Verein;Familie", "", true)]
    [InlineData("", "★", false)]
    [InlineData("Familie", "Verein", true)]
    public void GroupFilter_IncludesAndExcludes(string included, string excluded, bool passes)
    {
        // Semicolon-separated test input becomes the list of group names, and an empty string
        // becomes an empty list.
        static List<string> Names(string text) => text.Split([';'], StringSplitOptions.RemoveEmptyEntries).ToList();
        // The address and the contact both belong to "Familie" and "★". A row passes when it has
        // any included group, or when no groups are included, and it has none of the excluded
        // groups. Included names are matched without regard to case.
        var filter = new GroupFilter { included = Names(included), excluded = Names(excluded) };
        var address = new Adresse();
        address.Gruppen.Add(new Gruppe { Name = "Familie" });
        address.Gruppen.Add(new Gruppe { Name = "★" });
        var contact = new Contact { GroupNames = ["Familie", "★"] };
        Assert.Equal(passes, filter.AddressPassesFilter(address));
        Assert.Equal(passes, filter.ContactPassesFilter(contact));
    }

    [Theory]
    [InlineData("Ort", "hausen", false, true)]
    [InlineData("Ort", "hausen", true, false)]
    [InlineData("Nachname", "Muster", false, false)]
    [InlineData("Geburtstag", "03.1995", false, true)]
    [InlineData("Gruppen", "famil", false, true)]
    public void AdvancedSearch_MatchesFieldText_OrItsNegation(string field, string text, bool negate, bool matches)
    {
        // The extra negated Vorname condition has empty text and must not change the result of the
        // first condition.
        var criteria = new AdvancedSearchCriteria
        {
            Conditions = [new(field, text, negate), new("Vorname", "", true)]
        };
        Assert.False(criteria.IsEmpty);
        var address = new Adresse { Vorname = "Max", Nachname = "Mustermann", Ort = "Entenhausen", Geburtstag = new DateOnly(1995, 3, 6) };
        address.Gruppen.Add(new Gruppe { Name = "Familie" });
        var contact = new Contact { Vorname = "Max", Nachname = "Mustermann", Ort = "Entenhausen", Geburtstag = new DateOnly(1995, 3, 6), GroupNames = ["Familie"] };
        // For the Nachname case the surname is changed, so "Muster" no longer occurs and the row
        // must fail.
        if (field == "Nachname") address.Nachname = contact.Nachname = "Schmidt";
        // The address and contact predicates must agree. Birthdays are matched as dd.MM.yyyy text
        // ("03.1995" lies inside "06.03.1995"), and Gruppen matches part of a group name.
        Assert.Equal(matches, criteria.BuildAdressePredicate()(address));
        Assert.Equal(matches, criteria.BuildContactPredicate()(contact));
        // A condition whose text is only whitespace counts as empty.
        Assert.True(new AdvancedSearchCriteria { Conditions = [new("Ort", " ")] }.IsEmpty);
    }

    [Fact]
    public async Task ContactPhoto_IsDownloadedOnce_UntilRemovedFromCache()
    {
        using var bitmap = new Bitmap(2, 2);
        using var png = new MemoryStream();
        bitmap.Save(png, System.Drawing.Imaging.ImageFormat.Png);
        // Binding to port 0 lets the system pick a free port. The listener is stopped at once so
        // that HttpListener can take that port.
        var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
        listener.Start();
        int port = ((System.Net.IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        using var server = new System.Net.HttpListener();
        server.Prefixes.Add($"http://127.0.0.1:{port}/");
        server.Start();
        int requests = 0;
        // The background loop answers every request with the same PNG and counts the requests;
        // Interlocked keeps the count correct across threads.
        _ = Task.Run(async () =>
        {
            while (server.IsListening)
            {
                var call = await server.GetContextAsync();
                Interlocked.Increment(ref requests);
                await call.Response.OutputStream.WriteAsync(png.ToArray(), 0, (int)png.Length);
                call.Response.Close();
            }
        });

        // The GUID makes the URL unique, so no photo cached earlier can answer this request.
        var contact = new Contact { PhotoUrl = $"http://127.0.0.1:{port}/foto-{Guid.NewGuid():N}.png" };
        using (var first = await contact.GetPhotoAsync()) Assert.Equal(2, first!.Width);
        using (var second = await contact.GetPhotoAsync()) Assert.NotNull(second);
        // The second call must be answered from the cache, so only one request reached the server.
        Assert.Equal(1, requests);
        Contact.RemoveFromPhotoCache(contact.PhotoUrl);
        using (var third = await contact.GetPhotoAsync()) Assert.NotNull(third);
        // After removing the URL from the cache, the next call has to download again.
        Assert.Equal(2, requests);
        server.Stop();
    }

    [Fact]
    public void Settings_SurviveSaveAndLoad_AndADamagedFileFallsBackToDefaults()
    {
        var path = Path.Combine(_folder, "cfg", "Adressen.json");
        var settings = new AppSettings { WordProcessorProgram = false, CopyWindowPosition = new WindowPlacement { X = 5, Width = 300 } };
        // Twelve paths are added, then one of them again, then "/D/5.ADB" is put first. The loaded
        // list must start with it, keep the others in order, and hold exactly MaxRecentFiles
        // entries.
        for (int i = 0; i < 12; i++) settings.AddRecentFile($"/d/{i}.adb", false);
        settings.AddRecentFile("/d/3.adb", false);
        settings.SetDbPathFirst("/D/5.ADB");
        SettingsManager.Save(settings, path);

        var loaded = SettingsManager.Load(path);
        Assert.Equal(["/D/5.ADB", "/d/0.adb", "/d/1.adb"], loaded.RecentFiles.Take(3));
        Assert.Equal(AppSettings.MaxRecentFiles, loaded.RecentFiles.Count);
        Assert.False(loaded.WordProcessorProgram);
        Assert.Equal(300, loaded.CopyWindowPosition!.Width);
        var clone = loaded.DeepClone();
        // Clearing the clone's list must leave the original's list untouched, so the two do not
        // share the list.
        clone.RecentFiles.Clear();
        Assert.NotEmpty(loaded.RecentFiles);

        // The JSON is cut off in the middle, so loading it must fail.
        File.WriteAllText(path, "{ \"RecentFiles\": [ \"/d/1.adb\" ");
        var fallback = SettingsManager.Load(path);
        Assert.Empty(fallback.RecentFiles);
        // AskBeforeDelete is expected to be true on a fresh default object, which shows the load
        // fell back to defaults.
        Assert.True(fallback.AskBeforeDelete);
        Assert.NotNull(SettingsManager.LastLoadProblem);
        // The damaged content is kept byte for byte in a copy with ".defekt" appended to the file
        // name.
        Assert.Equal("{ \"RecentFiles\": [ \"/d/1.adb\" ", File.ReadAllText(path + ".defekt"));
    }
}
