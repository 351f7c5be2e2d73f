using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;

namespace Adressen.cls
{
    public static partial class Utils
    {
        private static readonly StringComparer NameComparer = StringComparer.Create(CultureInfo.GetCultureInfo("de-DE"), ignoreCase: true);

        /// <summary>
        /// Die alphabetische Reihenfolge der Listen: Nachname (ohne Nachname der Anzeigename, z. B.
        /// die Firma), dann Vorname, dann Firma.
        /// </summary>
        private static int CompareNames(string? nachname, string? vorname, string? firma, string displayName,
                                        string? otherNachname, string? otherVorname, string? otherFirma, string otherDisplayName)
        {
            int result = NameComparer.Compare(string.IsNullOrWhiteSpace(nachname) ? displayName : nachname,
                                              string.IsNullOrWhiteSpace(otherNachname) ? otherDisplayName : otherNachname);
            if (result == 0) result = NameComparer.Compare(vorname ?? string.Empty, otherVorname ?? string.Empty);
            if (result == 0) result = NameComparer.Compare(firma ?? string.Empty, otherFirma ?? string.Empty);
            return result;
        }

        private static int CompareAddresses(Adresse a, Adresse b) =>
            CompareNames(a.Nachname, a.Vorname, a.Firma, a.DisplayName, b.Nachname, b.Vorname, b.Firma, b.DisplayName);

        private static int CompareContacts(Contact a, Contact b) =>
            CompareNames(a.Nachname, a.Vorname, a.Firma, a.DisplayName, b.Nachname, b.Vorname, b.Firma, b.DisplayName);

        /// <summary>Sortiert die Google-Kontakte an Ort und Stelle alphabetisch (Nachname, Vorname).</summary>
        public static void SortContacts(BindingList<Contact> contacts) => SortInPlace(contacts, CompareContacts);

        /// <summary>
        /// Sortiert die Liste hinter der BindingSource an Ort und Stelle alphabetisch (Nachname,
        /// Vorname), ob es die Liste aus dem Kontext (Adressen.Local) oder eine gefilterte Liste ist.
        /// </summary>
        public static void SortAddresses(BindingSource source)
        {
            if (source.List is IList<Adresse> list) SortInPlace(list, CompareAddresses);
        }

        /// <summary>
        /// Die Stelle, an der <paramref name="adresse"/> in die nach <see cref="SortAddresses"/>
        /// sortierte Liste gehört (hinter gleichnamige Einträge), 0 bis Count.
        /// </summary>
        public static int GetAddressInsertIndex(BindingSource source, Adresse adresse)
        {
            IList list = source.List;
            for (int i = 0; i < list.Count; i++)
            {
                if (list[i] is Adresse other && CompareAddresses(other, adresse) > 0) return i;
            }
            return list.Count;
        }

        /// <summary>
        /// Sortiert stabil, ohne Einträge zu entfernen oder einzufügen: Eine Liste aus dem Kontext
        /// (ToBindingList) würde jedes Entfernen an den Kontext als Löschen weitergeben. Die Aufrufer
        /// frischen die Bindung danach selbst auf (ResetBindings).
        /// </summary>
        private static void SortInPlace<T>(IList<T> list, Comparison<T> comparison)
        {
            IList<T> items = list;
            if (list is Collection<T>)
            {
                // Collection<T>.Items ist die innere Liste ohne Benachrichtigungen.
                PropertyInfo itemsProperty = typeof(Collection<T>).GetProperty("Items", BindingFlags.Instance | BindingFlags.NonPublic)!;
                items = (IList<T>)itemsProperty.GetValue(list)!;
            }
            List<T> sorted = items.Select((item, index) => (item, index))
                .OrderBy(x => x.item, Comparer<T>.Create(comparison)).ThenBy(x => x.index)
                .Select(x => x.item).ToList();
            for (int i = 0; i < sorted.Count; i++)
            {
                items[i] = sorted[i];
            }
        }

        /// <summary>
        /// Füllt im Hintergrund den Suchtext (SearchText) aller Einträge vor, damit die erste Suche
        /// nicht warten muss. Die Einträge werden sofort übernommen; die Liste darf sich danach ändern.
        /// </summary>
        public static void StartSearchCacheWarmup(IEnumerable<IContactEntity> items)
        {
            List<IContactEntity> snapshot = items.ToList();
            _ = Task.Run(() =>
            {
                try
                {
                    foreach (IContactEntity item in snapshot)
                    {
                        _ = item.SearchText;
                    }
                }
                catch (Exception ex)
                {
                    Trace.TraceWarning($"Suchtext vorfüllen: {ex.Message}");
                }
            });
        }

        /// <summary>
        /// Geburtstage, an die erinnert werden soll: vom <paramref name="remindAfter"/>-ten Tag vor heute
        /// (schon vorbei) bis zum <paramref name="remindLimit"/>-ten Tag nach heute, über den
        /// Jahreswechsel hinweg; eine Adresse mit abgeschalteter Erinnerung fehlt. Sortiert nach
        /// <c>Days</c> (vergangene zuerst). Ein 29. Februar gilt in Jahren ohne Schalttag am 28. Februar.
        /// </summary>
        /// <returns>
        /// Je Eintrag ein Tupel:
        /// <list type="bullet">
        /// <item><c>Item1 Date</c> (DateOnly): der Tag des Geburtstags in diesem Zeitraum (mit dem Jahr, in das er fällt).</item>
        /// <item><c>Item2 Name</c> (string): der Anzeigename (IContactEntity.DisplayName).</item>
        /// <item><c>Item3 Age</c> (int): das Alter an diesem Tag in Jahren; 0, wenn das Geburtsjahr fehlt (vor 1900).</item>
        /// <item><c>Item4 Days</c> (int): Tage ab heute, negativ = vorbei, 0 = heute.</item>
        /// <item><c>Item5 UniqueId</c> (string): IContactEntity.UniqueId, mit der das Hauptfenster den Eintrag wiederfindet.</item>
        /// </list>
        /// </returns>
        /// <param name="today">Stichtag; ohne Angabe heute.</param>
        public static List<(DateOnly Date, string Name, int Age, int Days, string UniqueId)> CalculateUpcomingBirthdays(
            IEnumerable<IContactEntity> contacts, int remindAfter, int remindLimit, DateOnly? today = null)
        {
            DateOnly referenceDay = today ?? DateOnly.FromDateTime(DateTime.Today);
            var result = new List<(DateOnly Date, string Name, int Age, int Days, string UniqueId)>();
            foreach (IContactEntity contact in contacts)
            {
                if (contact.Geburtstag is not DateOnly birthday) continue;
                if (contact is Adresse { Erinnerung: false }) continue;

                (DateOnly Date, int Days)? best = null;
                for (int year = referenceDay.Year - 1; year <= referenceDay.Year + 1; year++)
                {
                    DateOnly date = AnniversaryIn(birthday, year);
                    int days = (date.ToDateTime() - referenceDay.ToDateTime()).Days;
                    if (days < -remindAfter || days > remindLimit) continue;
                    if (best == null || Math.Abs(days) < Math.Abs(best.Value.Days)) best = (date, days);
                }
                if (best is not { } found) continue;

                int age = birthday.Year < 1900 ? 0 : found.Date.Year - birthday.Year;
                result.Add((found.Date, contact.DisplayName, age, found.Days, contact.UniqueId));
            }
            return result.OrderBy(b => b.Days).ThenBy(b => b.Name, NameComparer).ToList();
        }

        private static DateOnly AnniversaryIn(DateOnly birthday, int year) =>
            new(year, birthday.Month, Math.Min(birthday.Day, DateTime.DaysInMonth(year, birthday.Month)));

        /// <summary>
        /// Die Unterschiede zweier Stände eines Kontakts in den genannten Feldern, eine Zeile je Feld:
        /// "Feld: „alt“ → „neu“" (leere Werte als "(leer)"). Felder, die Contact nicht hat, fehlen.
        /// </summary>
        public static string GenerateDetailedDiff(Contact current, Contact original, string[] fields)
        {
            var lines = new List<string>();
            foreach (string field in fields)
            {
                PropertyInfo? property = typeof(Contact).GetProperty(field);
                if (property == null || !property.CanRead) continue;
                string before = FormatDiffValue(property.GetValue(original));
                string after = FormatDiffValue(property.GetValue(current));
                if (before == after) continue;
                lines.Add($"{field}: {Quote(before)} → {Quote(after)}");
            }
            return string.Join("\n", lines);

            static string Quote(string value) => value.Length == 0 ? "(leer)" : $"„{value}“";
        }

        private static string FormatDiffValue(object? value) => value switch
        {
            null => string.Empty,
            DateOnly date => date.ToString("dd.MM.yyyy", German),
            IEnumerable<string> list => string.Join(", ", list),
            _ => value.ToString() ?? string.Empty,
        };
    }
}
