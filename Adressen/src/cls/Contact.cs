using System.Collections.Concurrent;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Globalization;
using Google.Apis.PeopleService.v1.Data;

namespace Adressen.cls;

/// <summary>
/// A Google contact as the form shows and edits it. The data fields have the same names and types as those
/// of <see cref="Adresse"/> (values are copied between them by reflection). <see cref="GoogleFieldAttribute"/>
/// names the Google type ("home", "work", ...) of fields that Google keeps in typed lists.
/// The context also maps it (table "Contact") so that a file can hold contacts.
/// </summary>
public class Contact : IContactEntity, ICloneable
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
    [GoogleField("home"), StringLength(150)] public string? Strasse { get; set { field = value; _searchText = null; } }
    [GoogleField("home"), StringLength(50)] public string? Postfach { get; set { field = value; _searchText = null; } }
    [GoogleField("home"), StringLength(20)] public string? PLZ { get; set { field = value; _searchText = null; } }
    [GoogleField("home"), StringLength(100)] public string? Ort { get; set { field = value; _searchText = null; } }
    [GoogleField("home"), StringLength(100)] public string? Land { get; set { field = value; _searchText = null; } }
    [StringLength(250)] public string? Betreff { get; set { field = value; _searchText = null; } }
    [StringLength(250)] public string? Grussformel { get; set { field = value; _searchText = null; } }
    [StringLength(250)] public string? Schlussformel { get; set { field = value; _searchText = null; } }
    public DateOnly? Geburtstag { get; set { field = value; _searchText = null; } }
    [GoogleField("home"), StringLength(254)] public string? Mail1 { get; set { field = value; _searchText = null; } }
    [GoogleField("work"), StringLength(254)] public string? Mail2 { get; set { field = value; _searchText = null; } }
    [GoogleField("home"), StringLength(50)] public string? Telefon1 { get; set { field = value; _searchText = null; } }
    [GoogleField("work"), StringLength(50)] public string? Telefon2 { get; set { field = value; _searchText = null; } }
    [GoogleField("mobile"), StringLength(50)] public string? Mobil { get; set { field = value; _searchText = null; } }
    [GoogleField("homeFax"), StringLength(50)] public string? Fax { get; set { field = value; _searchText = null; } }
    [GoogleField("homePage"), StringLength(500)] public string? Internet { get; set { field = value; _searchText = null; } }
    public string? Notizen { get; set { field = value; _searchText = null; } }

    /// <summary>Birthday reminder (as <see cref="Adresse.Erinnerung"/>); kept only in this program, not at Google.</summary>
    public bool Erinnerung { get; set; } = true;

    /// <summary>"people/c…" at Google; empty for a contact not yet created there.</summary>
    public string? ResourceName { get; set; }

    public string? ETag { get; set; }

    public string? PhotoUrl { get; set; }

    /// <summary>Names of the contact groups (labels) the contact belongs to.</summary>
    [NotMapped]
    public List<string> GroupNames { get; set { field = value ?? []; _searchText = null; } } = [];

    /// <summary>Time of the last change at Google, UTC.</summary>
    public DateTime? LastModified { get; set; }

    /// <summary>The person as last read from Google (for updates that must keep the other fields).</summary>
    [NotMapped]
    public Person? RawGooglePerson { get; set; }

    private string? _searchText;
    private string? _temporaryId;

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
    public string SearchText => _searchText ??= string.Join(" ", DataProperties
        .Select(p => p.GetValue(this) is DateOnly d ? d.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture) : p.GetValue(this) as string)
        .Concat(GroupNames)
        // Phone numbers also in digits only, so a caller's number (FRITZ!Box) finds them.
        .Concat(new[] { Telefon1, Telefon2, Mobil, Fax }.Select(n => Utils.NormalizePhoneNumber(n ?? string.Empty)))
        .Where(s => !string.IsNullOrEmpty(s))).ToLowerInvariant();

    /// <summary>Drops the cached <see cref="SearchText"/> (after changes the setters do not see, e.g. in GroupNames).</summary>
    public void ResetSearchCache() => _searchText = null;

    [NotMapped]
    public string UniqueId => !string.IsNullOrEmpty(ResourceName) ? ResourceName! : _temporaryId ??= "neu-" + Guid.NewGuid().ToString("N");

    /// <summary>The data fields (those shared with <see cref="Adresse"/>, without key and Google bookkeeping).</summary>
    internal static readonly System.Reflection.PropertyInfo[] DataProperties = typeof(Contact).GetProperties()
        .Where(p => p.CanWrite && p.DeclaringType == typeof(Contact) && (p.PropertyType == typeof(string) || p.PropertyType == typeof(DateOnly?))
                    && p.Name is not (nameof(ResourceName) or nameof(ETag) or nameof(PhotoUrl)))
        .ToArray();

    /// <summary>A copy with its own group list (the Google person is shared).</summary>
    public object Clone()
    {
        var copy = (Contact)MemberwiseClone();
        copy.GroupNames = [.. GroupNames];
        return copy;
    }

    /// <summary>Takes over every value of <paramref name="other"/> (used to undo edits from a snapshot).</summary>
    public void CopyFrom(Contact other)
    {
        foreach (var property in typeof(Contact).GetProperties().Where(p => p.CanWrite && p.Name != nameof(GroupNames)))
            property.SetValue(this, property.GetValue(other));
        GroupNames = [.. other.GroupNames];
        _searchText = null;
    }

    /// <summary>
    /// Names of the data fields that differ from <paramref name="original"/> (null and "" count as equal),
    /// and "GroupNames" when the groups differ (regardless of order).
    /// </summary>
    public List<string> GetChangedFields(Contact original)
    {
        var changed = DataProperties
            .Where(p => p.PropertyType == typeof(string)
                ? !string.Equals(p.GetValue(this) as string ?? string.Empty, p.GetValue(original) as string ?? string.Empty, StringComparison.Ordinal)
                : !Equals(p.GetValue(this), p.GetValue(original)))
            .Select(p => p.Name).ToList();
        if (!GroupNames.OrderBy(n => n, StringComparer.Ordinal).SequenceEqual(original.GroupNames.OrderBy(n => n, StringComparer.Ordinal)))
            changed.Add(nameof(GroupNames));
        return changed;
    }

    private static readonly ConcurrentDictionary<string, byte[]> PhotoCache = new();

    /// <summary>Forgets the downloaded bytes of a photo (after it was replaced or deleted at Google).</summary>
    public static void RemoveFromPhotoCache(string? photoUrl)
    {
        if (!string.IsNullOrEmpty(photoUrl)) PhotoCache.TryRemove(photoUrl!, out _);
    }

    /// <summary>A new image of <see cref="PhotoUrl"/>, downloaded once per address and then taken from the cache.</summary>
    public async Task<Image?> GetPhotoAsync()
    {
        var url = PhotoUrl;
        if (string.IsNullOrEmpty(url)) return null;
        if (!PhotoCache.TryGetValue(url!, out var bytes))
        {
            bytes = await HttpService.Client.GetByteArrayAsync(url).ConfigureAwait(false);
            PhotoCache[url!] = bytes;
        }
        using var stream = new MemoryStream(bytes);
        using var image = Image.FromStream(stream);
        return new Bitmap(image);
    }

    public override string ToString() => DisplayName;
}
