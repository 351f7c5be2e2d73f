using System.Collections.Specialized;
using System.Globalization;
using Adressen.data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;

namespace Adressen.cls;

/// <summary>
/// The address database: one SQLite file (.adb), opened with <c>Data Source={filePath}</c>.
/// <para>
/// The first use of <see cref="Adressen"/>, <see cref="Gruppen"/> or <see cref="Dokumente"/> switches the file
/// to WAL mode and loads all addresses, groups, documents and group links into the change tracker, because
/// the form works on <c>.Local</c> only. Photos stay in the file until asked for.
/// </para>
/// <para>
/// EF Core 3.1 (the last for .NET Framework) has no many-to-many relation, so <see cref="Adresse.Gruppen"/> and
/// <see cref="Gruppe.Adressen"/> are plain collections and the links are rows of <see cref="AdresseGruppe"/>;
/// the context adds and removes those rows as soon as an address's <see cref="Adresse.Gruppen"/> changes, and
/// clears the collections when an address or a group is removed.
/// </para>
/// </summary>
public class AdressenDbContext : DbContext
{
    /// <summary>The schema version of this program (PRAGMA user_version).</summary>
    public const int DbVersion = 5;

    private readonly string _filePath;
    private bool _loaded, _loading, _syncing, _disposed;
    private AnsichtStore? _ansicht;
    private readonly HashSet<Adresse> _observed = [];

    public AdressenDbContext(string filePath)
    {
        _filePath = filePath;
        ChangeTracker.Tracked += OnTracked;
        ChangeTracker.StateChanged += OnStateChanged;
    }

    public DbSet<Adresse> Adressen { get { EnsureLoaded(); return Set<Adresse>(); } }
    public DbSet<Gruppe> Gruppen { get { EnsureLoaded(); return Set<Gruppe>(); } }
    public DbSet<Dokument> Dokumente { get { EnsureLoaded(); return Set<Dokument>(); } }
    public DbSet<Contact> Contact => Set<Contact>();
    public DbSet<Parameter> Parameter => Set<Parameter>();

    /// <summary>The grid view state of this file, kept in <c>&lt;db&gt;.ansicht</c> beside it.</summary>
    public AnsichtStore Ansicht => _ansicht ??= AnsichtStore.Load(Path.ChangeExtension(_filePath, Constants.AnsichtExtension));

    /// <summary>Tidies the view state (<see cref="AnsichtStore.Cleanup"/>) and writes it to its file.</summary>
    public void CleanupAnsicht() => Ansicht.Cleanup();

    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        if (!optionsBuilder.IsConfigured) optionsBuilder.UseSqlite($"Data Source={_filePath}");
    }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        // Through the setters, so that loading and reverting also drop the cached SearchText.
        modelBuilder.UsePropertyAccessMode(PropertyAccessMode.Property);

        // DateOnly is stored as TEXT "yyyy-MM-dd" (EF Core 3.1 knows no DateOnly).
        var dateConverter = new ValueConverter<DateOnly, string>(
            date => date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
            text => DateOnly.ParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None));

        modelBuilder.Entity<Adresse>(entity =>
        {
            entity.Property(a => a.Geburtstag).HasConversion(dateConverter);
            entity.HasOne(a => a.Foto).WithOne().HasForeignKey<Foto>("AdresseId").IsRequired().OnDelete(DeleteBehavior.Cascade);
            entity.HasMany(a => a.Dokumente).WithOne(d => d.Adresse!).HasForeignKey(d => d.AdressId).IsRequired().OnDelete(DeleteBehavior.Cascade);
        });
        modelBuilder.Entity<Foto>().ToTable("Foto");
        modelBuilder.Entity<Gruppe>().Property(g => g.Name).HasColumnType("TEXT COLLATE NOCASE");
        modelBuilder.Entity<AdresseGruppe>(entity =>
        {
            entity.ToTable("AdresseGruppe");
            entity.HasKey(l => new { l.AdressenId, l.GruppenId });
            entity.HasOne(l => l.Adresse).WithMany().HasForeignKey(l => l.AdressenId).OnDelete(DeleteBehavior.Cascade);
            entity.HasOne(l => l.Gruppe).WithMany().HasForeignKey(l => l.GruppenId).OnDelete(DeleteBehavior.Cascade);
        });
        modelBuilder.Entity<Contact>().Property(c => c.Geburtstag).HasConversion(dateConverter);
    }

    /// <summary>
    /// Switches the file to WAL and loads addresses, groups, documents and group links (once per context).
    /// </summary>
    private void EnsureLoaded()
    {
        if (_loaded || _loading) return;
        _loading = true;
        try
        {
            Database.ExecuteSqlRaw("PRAGMA journal_mode=WAL;");
            Set<Gruppe>().Load();
            Set<Adresse>().Load();
            Set<Dokument>().Load();
            Set<AdresseGruppe>().Load();
            RebuildGroupCollections();
            _loaded = true;
        }
        finally
        {
            _loading = false;
        }
    }

    /// <summary>Fills <see cref="Adresse.Gruppen"/> and <see cref="Gruppe.Adressen"/> from the tracked links.</summary>
    internal void RebuildGroupCollections()
    {
        var links = LinkEntries().Where(e => e.State != EntityState.Deleted).Select(e => e.Entity).ToList();
        _syncing = true;
        try
        {
            foreach (var address in Set<Adresse>().Local) address.Gruppen.Clear();
            foreach (var group in Set<Gruppe>().Local) group.Adressen.Clear();
            foreach (var link in links)
            {
                if (!link.Adresse.Gruppen.Contains(link.Gruppe)) link.Adresse.Gruppen.Add(link.Gruppe);
                link.Gruppe.Adressen.Add(link.Adresse);
            }
        }
        finally
        {
            _syncing = false;
        }
    }

    private List<EntityEntry<AdresseGruppe>> LinkEntries()
    {
        bool autoDetect = ChangeTracker.AutoDetectChangesEnabled;
        ChangeTracker.AutoDetectChangesEnabled = false;
        try { return ChangeTracker.Entries<AdresseGruppe>().ToList(); }
        finally { ChangeTracker.AutoDetectChangesEnabled = autoDetect; }
    }

    private void OnTracked(object? sender, EntityTrackedEventArgs e)
    {
        if (e.Entry.Entity is not Adresse address) return;
        if (_observed.Add(address))
            ((INotifyCollectionChanged)address.Gruppen).CollectionChanged += (_, _) => OnGruppenChanged(address);
        if (!e.FromQuery && address.Gruppen.Count > 0) SyncLinks(address);
    }

    private void OnGruppenChanged(Adresse address)
    {
        if (_syncing || _disposed || Entry(address).State == EntityState.Detached) return;
        SyncLinks(address);
    }

    /// <summary>Adds and removes link rows so that they match <see cref="Adresse.Gruppen"/>.</summary>
    private void SyncLinks(Adresse address)
    {
        var wanted = address.Gruppen.Distinct().ToList();
        var links = LinkEntries().Where(e => e.Entity.Adresse == address).ToList();
        foreach (var link in links.Where(l => l.State != EntityState.Deleted && !wanted.Contains(l.Entity.Gruppe)))
        {
            link.State = link.State == EntityState.Added ? EntityState.Detached : EntityState.Deleted;
            link.Entity.Gruppe.Adressen.Remove(address);
        }
        foreach (var group in wanted)
        {
            if (links.Any(l => l.Entity.Gruppe == group && l.State is not (EntityState.Deleted or EntityState.Detached))) continue;
            var removed = links.FirstOrDefault(l => l.Entity.Gruppe == group && l.State == EntityState.Deleted);
            if (removed != null) removed.State = EntityState.Unchanged;
            else Set<AdresseGruppe>().Add(new AdresseGruppe { Adresse = address, Gruppe = group });
            group.Adressen.Add(address);
        }
    }

    private void OnStateChanged(object? sender, EntityStateChangedEventArgs e)
    {
        if (_syncing || e.NewState is not (EntityState.Deleted or EntityState.Detached)) return;
        if (e.Entry.Entity is Adresse address)
        {
            foreach (var group in address.Gruppen) group.Adressen.Remove(address);
            if (e.NewState == EntityState.Detached)
                foreach (var link in LinkEntries().Where(l => l.Entity.Adresse == address)) link.State = EntityState.Detached;
        }
        else if (e.Entry.Entity is Gruppe group)
        {
            var members = group.Adressen.ToList();
            _syncing = true;
            try
            {
                foreach (var member in members) member.Gruppen.Remove(group);
            }
            finally
            {
                _syncing = false;
            }
            foreach (var link in LinkEntries().Where(l => l.Entity.Gruppe == group && l.State != EntityState.Deleted))
                link.State = link.State == EntityState.Added ? EntityState.Detached : EntityState.Deleted;
            group.Adressen.Clear();
        }
    }

    /// <summary>Stamps <see cref="Adresse.LastModified"/> of new and changed addresses (also when only their groups changed).</summary>
    private void StampModified()
    {
        ChangeTracker.DetectChanges();
        var now = DateTime.UtcNow;
        var touched = ChangeTracker.Entries<Adresse>().Where(e => e.State is EntityState.Added or EntityState.Modified).Select(e => e.Entity)
            .Concat(LinkEntries().Where(l => l.State is EntityState.Added or EntityState.Deleted).Select(l => l.Entity.Adresse))
            .Where(a => Entry(a).State is EntityState.Added or EntityState.Modified or EntityState.Unchanged)
            .Distinct().ToList();
        foreach (var address in touched) address.LastModified = now;
    }

    public override int SaveChanges(bool acceptAllChangesOnSuccess)
    {
        StampModified();
        return base.SaveChanges(acceptAllChangesOnSuccess);
    }

    /// <summary>
    /// Saves synchronously: under Mono, EF Core 3.1's asynchronous save fails in Microsoft.Data.Sqlite's
    /// BeginTransactionAsync (two ValueTask types meet).
    /// </summary>
    public override Task<int> SaveChangesAsync(bool acceptAllChangesOnSuccess, CancellationToken cancellationToken = default)
        => Task.FromResult(SaveChanges(acceptAllChangesOnSuccess));

    public override void Dispose()
    {
        _disposed = true;
        base.Dispose();
    }

    public override ValueTask DisposeAsync()
    {
        _disposed = true;
        return base.DisposeAsync();
    }
}
