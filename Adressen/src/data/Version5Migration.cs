using Adressen.cls;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;

namespace Adressen.data;

/// <summary>
/// The one migration of the program: it brings a file of an older schema version (user_version below
/// <see cref="AdressenDbContext.DbVersion"/>) to the current schema by creating every table and index of the
/// model that the file lacks (CREATE ... IF NOT EXISTS, from the model's own create script), and sets
/// user_version. New files are made with EnsureCreated and get user_version set by their creator.
/// </summary>
[DbContext(typeof(AdressenDbContext))]
[Migration("20000000000005_Version5")]
public class Version5Migration : Migration
{
    protected override void Up(MigrationBuilder migrationBuilder)
    {
        migrationBuilder.Sql(CreateMissingSchemaScript());
        migrationBuilder.Sql($"PRAGMA user_version = {AdressenDbContext.DbVersion};");
    }

    /// <summary>The model's create script with every CREATE made conditional.</summary>
    internal static string CreateMissingSchemaScript()
    {
        using var model = new AdressenDbContext(":memory:");
        return model.Database.GenerateCreateScript()
            .Replace("CREATE TABLE ", "CREATE TABLE IF NOT EXISTS ")
            .Replace("CREATE INDEX ", "CREATE INDEX IF NOT EXISTS ")
            .Replace("CREATE UNIQUE INDEX ", "CREATE UNIQUE INDEX IF NOT EXISTS ");
    }
}
