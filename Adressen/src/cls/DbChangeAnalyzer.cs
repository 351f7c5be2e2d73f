using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;

namespace Adressen.cls;

/// <summary>The pending changes of a context, told apart from edits that change nothing, with texts for the save prompt.</summary>
public sealed class DbChangeAnalysis
{
    public bool HasChanges => RealChanges.Count > 0;
    public string DialogHeading { get; init; } = string.Empty;
    public string DialogText { get; init; } = string.Empty;
    /// <summary>Per address the changed fields; null when there is nothing to detail.</summary>
    public string? ExpanderText { get; init; }
    /// <summary>The entries that really change the file (for <see cref="DbChangeAnalyzer.RevertChangesAsync"/>).</summary>
    public IReadOnlyList<EntityEntry> RealChanges { get; init; } = [];
}

/// <summary>Looks through the change tracker before saving, and undoes changes.</summary>
public static class DbChangeAnalyzer
{
    /// <summary>
    /// Collects the added, deleted and really modified entries (a text field counts as changed only if it differs
    /// after trimming, null and "" being equal) and describes them.
    /// </summary>
    public static DbChangeAnalysis AnalyzeChanges(AdressenDbContext context)
    {
        context.ChangeTracker.DetectChanges();
        var real = new List<EntityEntry>();
        var details = new Dictionary<Adresse, SortedSet<string>>();
        int added = 0, deleted = 0, modified = 0, other = 0;

        void Note(Adresse? address, string what)
        {
            if (address == null) return;
            if (!details.TryGetValue(address, out var set)) details[address] = set = [];
            set.Add(what);
        }

        foreach (var entry in context.ChangeTracker.Entries().ToList())
        {
            switch (entry.State)
            {
                case EntityState.Added:
                case EntityState.Deleted:
                    real.Add(entry);
                    bool isAdded = entry.State == EntityState.Added;
                    switch (entry.Entity)
                    {
                        case Adresse: if (isAdded) added++; else deleted++; break;
                        case AdresseGruppe: Note(OwnerOf(context, entry, nameof(AdresseGruppe.AdressenId)), "Gruppen"); break;
                        case Dokument: Note(OwnerOf(context, entry, nameof(Dokument.AdressId)), "Dokumente"); break;
                        case Foto: Note(OwnerOf(context, entry, "AdresseId"), "Foto"); break;
                        default: other++; break;
                    }
                    break;
                case EntityState.Modified:
                    var changed = entry.Properties.Where(p => p.IsModified && !SameValue(p.OriginalValue, p.CurrentValue))
                        .Select(p => p.Metadata.Name).Where(n => n != nameof(Adresse.LastModified)).ToList();
                    if (changed.Count == 0) break;
                    real.Add(entry);
                    switch (entry.Entity)
                    {
                        case Adresse address: foreach (var name in changed) Note(address, name); break;
                        case Foto: Note(OwnerOf(context, entry, "AdresseId"), "Foto"); break;
                        case Dokument: Note(OwnerOf(context, entry, nameof(Dokument.AdressId)), "Dokumente"); break;
                        default: other++; break;
                    }
                    break;
            }
        }

        modified = details.Keys.Count(a => context.Entry(a).State is not (EntityState.Added or EntityState.Deleted));
        var lines = new List<string>();
        if (added > 0) lines.Add(added == 1 ? "1 neue Adresse" : $"{added} neue Adressen");
        if (modified > 0) lines.Add(modified == 1 ? "1 geänderte Adresse" : $"{modified} geänderte Adressen");
        if (deleted > 0) lines.Add(deleted == 1 ? "1 gelöschte Adresse" : $"{deleted} gelöschte Adressen");
        if (other > 0) lines.Add(other == 1 ? "1 weitere Änderung (z. B. Gruppen)" : $"{other} weitere Änderungen (z. B. Gruppen)");

        var expander = string.Join("\n", details
            .Where(d => context.Entry(d.Key).State is not (EntityState.Added or EntityState.Deleted))
            .Select(d => $"• {(string.IsNullOrWhiteSpace(d.Key.DisplayName) ? "(ohne Namen)" : d.Key.DisplayName)}: {string.Join(", ", d.Value)}"));

        return new DbChangeAnalysis
        {
            RealChanges = real,
            DialogHeading = "Sollen die Änderungen gespeichert werden?",
            DialogText = lines.Count > 0 ? string.Join("\n", lines) + "." : string.Empty,
            ExpanderText = expander.Length > 0 ? expander : null
        };
    }

    /// <summary>
    /// Undoes the given changes: added entries are dropped, modified and deleted ones get their stored values
    /// back; a photo or document taken away from an address is put back. The group collections are rebuilt
    /// and <paramref name="bindingSource"/> (if given) is refreshed.
    /// </summary>
    public static Task RevertChangesAsync(IReadOnlyList<EntityEntry> changes, BindingSource? bindingSource = null)
    {
        foreach (var entry in changes.OrderBy(e => e.Entity is AdresseGruppe ? 0 : 1))
        {
            switch (entry.State)
            {
                case EntityState.Added:
                    entry.State = EntityState.Detached;
                    break;
                case EntityState.Deleted when entry.Entity is Foto foto:
                    // A photo taken from its address carries a pending "conceptual null" key that would delete it
                    // again; it is tracked anew with its stored values and given back to its address.
                    var original = entry.OriginalValues.Clone();
                    var context = entry.Context;
                    entry.State = EntityState.Detached;
                    var fresh = context.Entry(foto);
                    fresh.State = EntityState.Unchanged;
                    fresh.CurrentValues.SetValues(original);
                    fresh.OriginalValues.SetValues(original);
                    fresh.State = EntityState.Unchanged;
                    break;
                case EntityState.Modified:
                case EntityState.Deleted:
                    entry.CurrentValues.SetValues(entry.OriginalValues);
                    entry.State = EntityState.Unchanged;
                    if (entry.Entity is Dokument document && entry.Context.Set<Adresse>().Local.FirstOrDefault(a => a.Id == document.AdressId) is { } owner
                        && !owner.Dokumente.Contains(document))
                        owner.Dokumente.Add(document);
                    break;
            }
        }
        foreach (var context in changes.Select(e => e.Context).OfType<AdressenDbContext>().Distinct())
            context.RebuildGroupCollections();
        bindingSource?.ResetBindings(false);
        return Task.CompletedTask;
    }

    private static bool SameValue(object? original, object? current) =>
        original is string || current is string
            ? string.Equals(((original as string) ?? string.Empty).Trim(), ((current as string) ?? string.Empty).Trim(), StringComparison.Ordinal)
            : original is byte[] a && current is byte[] b ? a.SequenceEqual(b) : Equals(original, current);

    /// <summary>The address a photo, document or link belongs (or belonged) to, found by its key.</summary>
    private static Adresse? OwnerOf(AdressenDbContext context, EntityEntry entry, string foreignKey)
    {
        var property = entry.Property(foreignKey);
        var id = entry.State == EntityState.Added ? property.CurrentValue : property.OriginalValue;
        return entry.Entity switch
        {
            AdresseGruppe link when entry.State == EntityState.Added => link.Adresse,
            Dokument { Adresse: { } address } when entry.State == EntityState.Added => address,
            _ => context.Set<Adresse>().Local.FirstOrDefault(a => Equals(a.Id, id))
        };
    }
}
