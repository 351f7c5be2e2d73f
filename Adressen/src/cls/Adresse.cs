using System.Collections.ObjectModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Globalization;

namespace Adressen.cls;

/// <summary>
/// A local address (table "Adressen"). The data fields have the same names and types as those of
/// <see cref="Contact"/>, because the form copies values between the two by reflection without conversion.
/// A change of a data field drops the cached <see cref="SearchText"/>.
/// </summary>
public class Adresse : IContactEntity
{
    public int Id { get; set; }

    [StringLength(50)] public string? Anrede { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Praefix { get; set { field = value; _searchText = null; } }
    [StringLength(100)] public string? Vorname { get; set { field = value; _searchText = null; } }
    [StringLength(100)] public string? Zwischenname { get; set { field = value; _searchText = null; } }
    [StringLength(100)] public string? Nachname { get; set { field = value; _searchText = null; } }
    [StringLength(100)] public string? Nickname { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Suffix { get; set { field = value; _searchText = null; } }
    [StringLength(150)] public string? Firma { get; set { field = value; _searchText = null; } }
    [StringLength(150)] public string? Position { get; set { field = value; _searchText = null; } }
    [StringLength(150)] public string? Strasse { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Postfach { get; set { field = value; _searchText = null; } }
    [StringLength(20)] public string? PLZ { get; set { field = value; _searchText = null; } }
    [StringLength(100)] public string? Ort { get; set { field = value; _searchText = null; } }
    [StringLength(100)] public string? Land { get; set { field = value; _searchText = null; } }
    [StringLength(250)] public string? Betreff { get; set { field = value; _searchText = null; } }
    [StringLength(250)] public string? Grussformel { get; set { field = value; _searchText = null; } }
    [StringLength(250)] public string? Schlussformel { get; set { field = value; _searchText = null; } }
    public DateOnly? Geburtstag { get; set { field = value; _searchText = null; } }
    [StringLength(254)] public string? Mail1 { get; set { field = value; _searchText = null; } }
    [StringLength(254)] public string? Mail2 { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Telefon1 { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Telefon2 { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Mobil { get; set { field = value; _searchText = null; } }
    [StringLength(50)] public string? Fax { get; set { field = value; _searchText = null; } }
    [StringLength(500)] public string? Internet { get; set { field = value; _searchText = null; } }
    public string? Notizen { get; set { field = value; _searchText = null; } }

    /// <summary>Birthday reminder for this address (bound to the "Erinnerung" check box).</summary>
    public bool Erinnerung { get; set; } = true;

    /// <summary>Time of the last change, UTC (as <see cref="Contact.LastModified"/>); set by the context on save.</summary>
    public DateTime? LastModified { get; set; }

    /// <summary>The photo; not loaded with the address (Include or Entry(..).Reference(..).Load).</summary>
    public Foto? Foto { get; set; }

    /// <summary>The groups; the context keeps the link rows in step with this collection.</summary>
    [NotMapped]
    public ICollection<Gruppe> Gruppen { get; } = new ObservableCollection<Gruppe>();

    public ICollection<Dokument> Dokumente { get; set; } = new List<Dokument>();

    private string? _searchText;
    private string? _temporaryId;

    public Adresse() => ((ObservableCollection<Gruppe>)Gruppen).CollectionChanged += (_, _) => _searchText = null;

    [NotMapped]
    public string DisplayName
    {
        get
        {
            var name = string.Join(" ", new[] { Vorname?.Trim(), Nachname?.Trim() }.Where(s => !string.IsNullOrEmpty(s)));
            return name.Length > 0 ? name : Firma ?? Mail1 ?? string.Empty;
        }
    }

    /// <summary>Lower-case text of all data fields and group names, built once per change.</summary>
    [NotMapped]
    public string SearchText => _searchText ??= string.Join(" ", new[]
        {
            Anrede, Praefix, Vorname, Zwischenname, Nachname, Nickname, Suffix, Firma, Position, Strasse, Postfach,
            PLZ, Ort, Land, Betreff, Grussformel, Schlussformel, Geburtstag?.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture),
            Mail1, Mail2, Telefon1, Telefon2, Mobil, Fax, Internet, Notizen
        }.Concat(Gruppen.Select(g => g.Name))
        // Phone numbers also in digits only, so a caller's number (FRITZ!Box) finds them.
        .Concat(new[] { Telefon1, Telefon2, Mobil, Fax }.Select(n => Utils.NormalizePhoneNumber(n ?? string.Empty)))
        .Where(s => !string.IsNullOrEmpty(s))).ToLowerInvariant();

    /// <summary>The database key, or for an address not yet stored a key of this object.</summary>
    [NotMapped]
    public string UniqueId => Id != 0 ? Id.ToString(CultureInfo.InvariantCulture) : _temporaryId ??= "neu-" + Guid.NewGuid().ToString("N");

    /// <summary>The value of the property with this name, or null if there is none.</summary>
    public object? GetPropertyValue(string propertyName) => GetType().GetProperty(propertyName)?.GetValue(this);

    /// <summary>A new image made from <see cref="Foto"/> (which must be loaded), or null.</summary>
    public Task<Image?> GetPhotoAsync()
    {
        if (Foto?.Fotodaten is not { Length: > 0 } bytes) return Task.FromResult<Image?>(null);
        using var stream = new MemoryStream(bytes);
        using var image = Image.FromStream(stream);
        return Task.FromResult<Image?>(new Bitmap(image));
    }

    public override string ToString() => DisplayName;
}
