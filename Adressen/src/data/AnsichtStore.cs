using System.Text.Json;

namespace Adressen.data;

/// <summary>
/// The grid view state of one database, kept as JSON in the file <c>&lt;db&gt;.ansicht</c> beside it (so that
/// backups and restores carry it along). Entries are named "Address" and "Contact".
/// </summary>
public class AnsichtStore
{
    /// <summary>The names of the grids whose state is kept.</summary>
    public static readonly string[] Keys = ["Address", "Contact"];

    private readonly string _path;
    private Dictionary<string, AnsichtEintrag> _entries;

    private AnsichtStore(string path, Dictionary<string, AnsichtEintrag> entries)
    {
        _path = path;
        _entries = entries;
    }

    /// <summary>The state of one grid, or null if none is kept; setting it takes effect in the file with <see cref="Cleanup"/>.</summary>
    public AnsichtEintrag? this[string key]
    {
        get => _entries.TryGetValue(key, out var entry) ? entry : null;
        set
        {
            if (value == null) _entries.Remove(key);
            else _entries[key] = value;
        }
    }

    /// <summary>Reads the file; a missing or unreadable file gives an empty store.</summary>
    public static AnsichtStore Load(string path)
    {
        Dictionary<string, AnsichtEintrag>? entries = null;
        try
        {
            if (File.Exists(path)) entries = JsonSerializer.Deserialize<Dictionary<string, AnsichtEintrag>>(File.ReadAllText(path));
        }
        catch (Exception ex) when (ex is JsonException or IOException or UnauthorizedAccessException)
        {
        }
        return new AnsichtStore(path, new Dictionary<string, AnsichtEintrag>(entries ?? [], StringComparer.OrdinalIgnoreCase));
    }

    /// <summary>
    /// Drops entries of unknown grids and entries without any state, and writes the rest to the file
    /// (which is deleted when nothing is left).
    /// </summary>
    public void Cleanup()
    {
        _entries = _entries
            .Where(e => Keys.Contains(e.Key, StringComparer.OrdinalIgnoreCase) && e.Value.Dgv is { } dgv
                        && (dgv.HideColumnArr.Length > 0 || dgv.ColumnWidths.Length > 0 || dgv.HideColumns.Count > 0))
            .ToDictionary(e => e.Key, e => e.Value, StringComparer.OrdinalIgnoreCase);
        try
        {
            if (_entries.Count == 0)
            {
                if (File.Exists(_path)) File.Delete(_path);
            }
            else
            {
                File.WriteAllText(_path, JsonSerializer.Serialize(_entries, new JsonSerializerOptions { WriteIndented = true }));
            }
        }
        catch (Exception ex) when (ex is IOException or UnauthorizedAccessException)
        {
            // The view state is a convenience; a read-only folder must not stop opening or saving the database.
        }
    }
}

/// <summary>The kept state of one view.</summary>
public class AnsichtEintrag
{
    public DgvAnsicht? Dgv { get; set; }
}

/// <summary>Column state of a DataGridView.</summary>
public class DgvAnsicht
{
    /// <summary>Per column position: true = hidden.</summary>
    public bool[] HideColumnArr { get; set; } = [];

    /// <summary>Per column position: width in pixels.</summary>
    public int[] ColumnWidths { get; set; } = [];

    /// <summary>Data property names of columns that stay hidden (applied after the arrays).</summary>
    public List<string> HideColumns { get; set; } = [];
}
