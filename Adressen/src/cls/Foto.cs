namespace Adressen.cls;

/// <summary>The photo of an address (JPEG or PNG bytes); loaded only when an address is shown.</summary>
public class Foto
{
    public int Id { get; set; }

    public byte[]? Fotodaten { get; set; }
}
