namespace Adressen.cls;

/// <summary>
/// The group filter of the filter dialog: a record passes when it belongs to at least one of the
/// <see cref="included"/> groups (or <see cref="included"/> is empty) and to none of the
/// <see cref="excluded"/> groups. Names are compared without regard to case.
/// </summary>
public class GroupFilter
{
    public ICollection<string> included = new List<string>();
    public ICollection<string> excluded = new List<string>();

    public bool AddressPassesFilter(Adresse address) => Passes(address.Gruppen.Select(g => g.Name));

    public bool ContactPassesFilter(Contact contact) => Passes(contact.GroupNames ?? []);

    private bool Passes(IEnumerable<string> groupNames)
    {
        var names = new HashSet<string>(groupNames, StringComparer.OrdinalIgnoreCase);
        return (included.Count == 0 || included.Any(names.Contains)) && !excluded.Any(names.Contains);
    }
}
