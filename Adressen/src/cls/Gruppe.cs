using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Adressen.cls;

/// <summary>
/// A group (label) of addresses. One Gruppe is shared by all its addresses; names are unique without regard
/// to case. "★" is the reserved group of starred addresses.
/// </summary>
public class Gruppe
{
    public int Id { get; set; }

    [Required, StringLength(100)]
    public string Name { get; set; } = string.Empty;

    /// <summary>
    /// The addresses of this group. Kept by <see cref="AdressenDbContext"/> from <see cref="Adresse.Gruppen"/>
    /// (EF Core 3.1 has no many-to-many; the links are rows of <see cref="AdresseGruppe"/>).
    /// </summary>
    [NotMapped]
    public ICollection<Adresse> Adressen { get; } = new HashSet<Adresse>();

    public override string ToString() => Name;
}

/// <summary>One link between an address and a group (table "AdresseGruppe").</summary>
public class AdresseGruppe
{
    public int AdressenId { get; set; }
    public Adresse Adresse { get; set; } = null!;
    public int GruppenId { get; set; }
    public Gruppe Gruppe { get; set; } = null!;
}
