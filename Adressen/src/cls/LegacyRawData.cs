/*
 * Holds an id with optional group, document and birthday strings.
 */
namespace Adressen.cls;

internal record LegacyRawData(int Id, string? Gruppen, string? Dokumente, string? Geburtstag);
