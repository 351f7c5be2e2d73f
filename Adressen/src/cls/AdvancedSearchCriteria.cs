using System.Globalization;

namespace Adressen.cls;

/// <summary>
/// The criteria of the advanced search (FrmAdvSearch): a list of <see cref="Conditions"/>, each a field
/// (a property name of <see cref="Adresse"/>/<see cref="Contact"/>, or "Gruppen" for the group names), a text
/// and a negation. A condition holds when the field contains the text, ignoring case (negated: when it does
/// not); a record matches when all conditions with a text hold. Birthdays are compared as "dd.MM.yyyy".
/// </summary>
public class AdvancedSearchCriteria
{
    /// <summary>One condition: <paramref name="Field"/> contains <paramref name="Text"/> (or, negated, does not).</summary>
    public record Condition(string Field, string Text, bool Negate = false);

    public List<Condition> Conditions { get; set; } = [];

    /// <summary>True when no condition has a text (the search would find everything).</summary>
    public bool IsEmpty => Conditions.All(c => string.IsNullOrWhiteSpace(c.Text));

    public Func<Adresse, bool> BuildAdressePredicate() =>
        BuildPredicate<Adresse>(field => field == nameof(Adresse.Gruppen) ? a => string.Join(" ", a.Gruppen.Select(g => g.Name)) : null);

    public Func<Contact, bool> BuildContactPredicate() =>
        BuildPredicate<Contact>(field => field is nameof(Adresse.Gruppen) or nameof(Contact.GroupNames) ? c => string.Join(" ", c.GroupNames) : null);

    private Func<T, bool> BuildPredicate<T>(Func<string, Func<T, string>?> groupReader)
    {
        var tests = Conditions.Where(c => !string.IsNullOrWhiteSpace(c.Text)).Select(c =>
        {
            var read = groupReader(c.Field) ?? PropertyReader<T>(c.Field);
            var text = c.Text.Trim();
            return (Func<T, bool>)(item => (read(item).IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0) != c.Negate);
        }).ToList();
        return item => tests.All(test => test(item));
    }

    private static Func<T, string> PropertyReader<T>(string field)
    {
        var property = typeof(T).GetProperty(field) ?? throw new ArgumentException($"Unbekanntes Suchfeld '{field}'.", nameof(field));
        return item => property.GetValue(item) switch
        {
            null => string.Empty,
            DateOnly date => date.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture),
            var value => Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty
        };
    }
}
