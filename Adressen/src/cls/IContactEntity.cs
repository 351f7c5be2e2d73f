namespace Adressen.cls;

/// <summary>
/// What a local address (<see cref="Adresse"/>) and a Google contact (<see cref="Contact"/>) have in common
/// for the lists that show both kinds (birthdays, photo box, search cache).
/// </summary>
public interface IContactEntity
{
    /// <summary>Identifies the record within its list (database key or Google resource name).</summary>
    string UniqueId { get; }

    /// <summary>Name for lists and messages.</summary>
    string DisplayName { get; }

    DateOnly? Geburtstag { get; }

    /// <summary>Whether the birthday is to be reminded of.</summary>
    bool Erinnerung { get; }

    /// <summary>Lower-case text of all fields that the quick search looks through.</summary>
    string SearchText { get; }

    /// <summary>A new image the caller owns (and disposes), or null when there is no photo.</summary>
    Task<Image?> GetPhotoAsync();
}
