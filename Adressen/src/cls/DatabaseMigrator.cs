/*
 * Converts an old-layout address file to the current schema in one transaction. It reads each
 * address's old group, document and birthday text into memory, renames the old table and creates
 * the missing schema. It then copies the shared columns across and turns each text into group
 * links, document rows or a date. Last, it drops the old tables and stamps the schema version. Any
 * exception leaves the transaction uncommitted and returns false with the log so far.
 */
using System.Globalization;
using Adressen.data;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;

namespace Adressen.cls;

/// <summary>
/// Converts a file of the old layout (a "Settings" table, and in "Adressen" the text columns Gruppen,
/// Dokumente and Geburtstag; see <see cref="LegacyRawData"/>) to the current schema in one transaction.
/// Old texts: Gruppen = names separated by "," or ";"; Dokumente = paths separated by line breaks or "|";
/// Geburtstag = "d.M.yyyy" or "yyyy-MM-dd" (anything else is dropped and logged).
/// </summary>
public static class DatabaseMigrator
{
    private static readonly string[] BirthdayFormats = ["d.M.yyyy", "dd.MM.yyyy", "yyyy-MM-dd"];

    public static (bool Success, List<string> Logs) MigrateLegacyData(AdressenDbContext context)
    {
        var logs = new List<string>();
        var database = context.Database;
        var tables = database.GetTableNames();
        var oldColumns = database.SqlQueryRaw<string>("SELECT name FROM pragma_table_info('Adressen')").ToList();
        // Geburtstag alone does not mark the old layout, because the current Adressen table has
        // that column too.
        if (!tables.Contains("Settings") && !oldColumns.Contains("Gruppen") && !oldColumns.Contains("Dokumente"))
        {
            logs.Add("Die Datei hat bereits das aktuelle Format.");
            return (true, logs);
        }

        var addressType = context.Model.FindEntityType(typeof(Adresse))!;
        try
        {
            using var transaction = database.BeginTransaction();
            // The old texts must be read before the rename. Column puts NULL in place of an absent
            // column, so the same query works on any old layout.
            var rows = database.SqlQueryRawRows(
                $"SELECT Id, {Column(oldColumns, "Gruppen")}, {Column(oldColumns, "Dokumente")}, {Column(oldColumns, "Geburtstag")} FROM Adressen")
                .Select(r => new LegacyRawData(Convert.ToInt32(r[0], CultureInfo.InvariantCulture), r[1] as string, r[2] as string, r[3] as string)).ToList();
            logs.Add($"{rows.Count} Adressen gelesen.");

            // The old rows stay in Adressen_alt for the copy below and are dropped only after
            // every row has been converted.
            database.ExecuteSqlRaw("ALTER TABLE Adressen RENAME TO Adressen_alt");
            database.ExecuteSqlRaw(Version5Migration.CreateMissingSchemaScript());

            // Columns of both layouts are copied; new columns that must have a value get that of a new Adresse.
            var defaults = new Adresse();
            var targets = new List<string>();
            var sources = new List<string>();
            var values = new List<object>();
            // Shared columns are copied by name. A new column that must have a value and has a
            // property gets a parameter holding a fresh Adresse's value, named @p0, @p1, … in the
            // order of values. Any other new column gets the table's default.
            foreach (var property in addressType.GetProperties())
            {
                var name = property.GetColumnName();
                // The old birthday text is in another format, so it is written per row further
                // down.
                if (name == nameof(Adresse.Geburtstag)) continue;
                if (oldColumns.Contains(name))
                {
                    targets.Add($"\"{name}\"");
                    sources.Add($"\"{name}\"");
                }
                else if (!property.IsNullable && property.PropertyInfo != null)
                {
                    targets.Add($"\"{name}\"");
                    sources.Add("@p" + values.Count);
                    values.Add(property.PropertyInfo.GetValue(defaults)!);
                }
            }
            database.ExecuteSqlRaw($"INSERT INTO Adressen ({string.Join(", ", targets)}) SELECT {string.Join(", ", sources)} FROM Adressen_alt", values);

            // Existing groups are loaded first and compared case-insensitively, so "Familie" and
            // "familie" end up as one group.
            var groupIds = new Dictionary<string, long>(StringComparer.OrdinalIgnoreCase);
            foreach (var name in database.SqlQueryRawRows("SELECT Id, Name FROM Gruppen"))
                groupIds[(string)name[1]!] = Convert.ToInt64(name[0], CultureInfo.InvariantCulture);
            int links = 0, documents = 0, birthdays = 0;
            foreach (var row in rows)
            {
                foreach (var groupName in Split(row.Gruppen, ',', ';'))
                {
                    if (!groupIds.TryGetValue(groupName, out var groupId))
                    {
                        database.ExecuteSqlRaw("INSERT INTO Gruppen (Name) VALUES (@p0)", new SqliteParameter("@p0", groupName));
                        // The new group is inserted on the same open connection, so
                        // last_insert_rowid returns its Id.
                        groupId = database.SqlQueryRaw<long>("SELECT last_insert_rowid()").First();
                        groupIds[groupName] = groupId;
                    }
                    // INSERT OR IGNORE returns 0 for a link that already exists, so links counts
                    // only new ones.
                    links += database.ExecuteSqlRaw("INSERT OR IGNORE INTO AdresseGruppe (AdressenId, GruppenId) VALUES (@p0, @p1)",
                        new SqliteParameter("@p0", row.Id), new SqliteParameter("@p1", groupId));
                }
                foreach (var path in Split(row.Dokumente, '\r', '\n', '|'))
                    documents += database.ExecuteSqlRaw("INSERT INTO Dokumente (Dateipfad, AdressId) VALUES (@p0, @p1)",
                        new SqliteParameter("@p0", path), new SqliteParameter("@p1", row.Id));
                if (!string.IsNullOrWhiteSpace(row.Geburtstag))
                {
                    // For example, "5.3.1970" parses to 5 March 1970 and is stored as
                    // "1970-03-05".
                    if (DateOnly.TryParseExact(row.Geburtstag!.Trim(), BirthdayFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var birthday))
                    {
                        birthdays += database.ExecuteSqlRaw("UPDATE Adressen SET Geburtstag = @p0 WHERE Id = @p1",
                            new SqliteParameter("@p0", birthday.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)), new SqliteParameter("@p1", row.Id));
                    }
                    else
                    {
                        logs.Add($"Adresse {row.Id}: Geburtstag '{row.Geburtstag}' nicht lesbar, verworfen.");
                    }
                }
            }

            database.ExecuteSqlRaw("DROP TABLE Adressen_alt");
            database.ExecuteSqlRaw("DROP TABLE IF EXISTS Settings");
            // The drops and the version stamp run before Commit, so they take effect together with
            // the copied data.
            database.ExecuteSqlRaw($"PRAGMA user_version = {AdressenDbContext.DbVersion}");
            transaction.Commit();
            logs.Add($"{groupIds.Count} Gruppen mit {links} Zuordnungen, {documents} Dokumente und {birthdays} Geburtstage übernommen.");
            return (true, logs);
        }
        catch (Exception ex)
        {
            // The transaction is disposed without Commit here, which rolls back every step above.
            logs.Add("Migration abgebrochen, die Datei ist unverändert: " + ex.Message);
            return (false, logs);
        }
    }

    /// <summary>
    /// For example, a layout without Dokumente gets NULL, so that column reads as null for every
    /// row.
    /// </summary>
    private static string Column(List<string> columns, string name) => columns.Contains(name) ? $"\"{name}\"" : "NULL";

    /// <summary>
    /// Pieces are trimmed, blanks removed and duplicates dropped case-insensitively, keeping the
    /// first. For example, "Familie; familie ,Freunde" gives "Familie" and "Freunde", and null
    /// gives nothing.
    /// </summary>
    private static IEnumerable<string> Split(string? text, params char[] separators) =>
        (text ?? string.Empty).Split(separators, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).Where(s => s.Length > 0)
            .Distinct(StringComparer.OrdinalIgnoreCase);
}
