using System.Collections.Generic;

namespace Adressen.cls;

/// <summary>A column (name and DDL) to compare against the schema.</summary>
internal sealed record ColumnSpec(string Name, string Ddl);

/// <summary>State of the database as found by the check.</summary>
internal enum DbState { Fresh, Current, NeedsUpgrade, Legacy, TooNew }

/// <summary>
/// Result of one database check: its state, schema version, and the columns the schema still lacks.
/// </summary>
internal sealed record DbInspection(DbState State, int Version,
    IReadOnlyList<ColumnSpec> MissingColumns);
