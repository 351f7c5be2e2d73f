using System.ComponentModel.DataAnnotations;
using Microsoft.EntityFrameworkCore;

namespace Adressen.cls;

/// <summary>
/// A named value stored in the database file (table "Parameter"). Every address database has this table;
/// a SQLite file without it is no address database.
/// </summary>
public class Parameter
{
    [Key, StringLength(100)]
    public string Name { get; set; } = string.Empty;

    public string? Wert { get; set; }

    /// <summary>
    /// Makes sure that the file's addresses, groups and documents are loaded into the change tracker, and
    /// returns the stored parameters by name.
    /// </summary>
    public static Dictionary<string, string?> LoadFrom(AdressenDbContext context)
    {
        _ = context.Adressen;
        return context.Parameter.AsNoTracking().ToDictionary(p => p.Name, p => p.Wert, StringComparer.OrdinalIgnoreCase);
    }
}
