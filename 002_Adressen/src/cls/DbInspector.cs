using System.Collections.Generic;

namespace Adressen.cls;

/// <summary>Specifikace sloupce (název a DDL) pro porovnávání schématu.</summary>
internal sealed record ColumnSpec(string Name, string Ddl);

/// <summary>Stav databáze zjištěný při kontrole.</summary>
internal enum DbState { Fresh, Current, NeedsUpgrade, Legacy, TooNew }

/// <summary>
/// Result of one database check: its state, schema version, and the columns the schema still lacks.
/// </summary>
internal sealed record DbInspection(DbState State, int Version,
    IReadOnlyList<ColumnSpec> MissingColumns);
