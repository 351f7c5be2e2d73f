using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Adressen.cls;

/// <summary>A file linked to an address (table "Dokumente").</summary>
public class Dokument
{
    public int Id { get; set; }

    [Required]
    public string Dateipfad { get; set; } = string.Empty;

    public int AdressId { get; set; }

    [ForeignKey(nameof(AdressId))]
    public Adresse? Adresse { get; set; }
}
