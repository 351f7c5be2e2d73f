// Stand-in for System.DateOnly (.NET 6), which net48 and Mono lack and no served package provides.
// Only the members the program calls: ParseExact, TryParseExact, FromDateTime, ToDateTime, Year/Month/Day,
// AddYears, comparison, equality and ToString with a format. Stored as a DateTime at midnight.
using System.ComponentModel;
using System.Globalization;

namespace System
{
    [TypeConverter(typeof(DateOnlyConverter))]
    public readonly struct DateOnly : IComparable, IComparable<DateOnly>, IEquatable<DateOnly>, IFormattable
    {
        private readonly DateTime _date;

        public DateOnly(int year, int month, int day) => _date = new DateTime(year, month, day);

        private DateOnly(DateTime dateTime) => _date = dateTime.Date;

        public int Year => _date.Year;
        public int Month => _date.Month;
        public int Day => _date.Day;

        public static DateOnly FromDateTime(DateTime dateTime) => new(dateTime);
        /// <summary>
        /// Real System.DateOnly has no overload that takes a TimeSpan; it takes a TimeOnly.
        /// </summary>
        public DateTime ToDateTime(TimeSpan time) => _date + time;
        public DateTime ToDateTime() => _date;

        public DateOnly AddYears(int value) => new(_date.AddYears(value));

        /// <summary>
        /// DateTime.Parse accepts a time of day, and the constructor drops it. Real DateOnly.Parse
        /// throws FormatException for input with time parts.
        /// </summary>
        public static DateOnly Parse(string s, IFormatProvider? provider = null) =>
            new(DateTime.Parse(s, provider, DateTimeStyles.None));

        public static DateOnly ParseExact(string s, string format, IFormatProvider? provider = null,
            DateTimeStyles style = DateTimeStyles.None) => new(DateTime.ParseExact(s, format, provider, style));

        public static bool TryParseExact(string? s, string? format, out DateOnly result) =>
            TryParseExact(s, format, CultureInfo.CurrentCulture, DateTimeStyles.None, out result);

        public static bool TryParseExact(string? s, string? format, IFormatProvider? provider, DateTimeStyles style, out DateOnly result)
        {
            result = default;
            if (s == null || format == null || !DateTime.TryParseExact(s, format, provider, style, out DateTime parsed))
                return false;
            result = new DateOnly(parsed);
            return true;
        }

        public static bool TryParseExact(string? s, string[]? formats, IFormatProvider? provider, DateTimeStyles style, out DateOnly result)
        {
            result = default;
            if (s == null || formats == null || !DateTime.TryParseExact(s, formats, provider, style, out DateTime parsed))
                return false;
            result = new DateOnly(parsed);
            return true;
        }

        public int CompareTo(DateOnly value) => _date.CompareTo(value._date);
        public int CompareTo(object? value) => value switch
        {
            null => 1,
            DateOnly other => CompareTo(other),
            _ => throw new ArgumentException("Object must be of type DateOnly.", nameof(value)),
        };

        public bool Equals(DateOnly value) => _date == value._date;
        public override bool Equals(object? value) => value is DateOnly other && Equals(other);
        public override int GetHashCode() => _date.GetHashCode();

        public static bool operator ==(DateOnly left, DateOnly right) => left._date == right._date;
        public static bool operator !=(DateOnly left, DateOnly right) => left._date != right._date;
        public static bool operator >(DateOnly left, DateOnly right) => left._date > right._date;
        public static bool operator >=(DateOnly left, DateOnly right) => left._date >= right._date;
        public static bool operator <(DateOnly left, DateOnly right) => left._date < right._date;
        public static bool operator <=(DateOnly left, DateOnly right) => left._date <= right._date;

        // Without a format .NET prints the culture's short date pattern ("d").
        public override string ToString() => _date.ToString("d", CultureInfo.CurrentCulture);
        /// <summary>
        /// The format goes straight to DateTime. Here "o" prints a full date and time, while real
        /// DateOnly prints only yyyy-MM-dd.
        /// </summary>
        public string ToString(string? format) => _date.ToString(string.IsNullOrEmpty(format) ? "d" : format, CultureInfo.CurrentCulture);
        public string ToString(IFormatProvider? provider) => _date.ToString("d", provider);
        public string ToString(string? format, IFormatProvider? provider) => _date.ToString(string.IsNullOrEmpty(format) ? "d" : format, provider);
    }
}

namespace System.ComponentModel
{
    /// <summary>Lets Windows Forms data binding turn a DateOnly into text and back (the birthday box is bound to one).</summary>
    public sealed class DateOnlyConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext? context, Type sourceType) =>
            sourceType == typeof(string) || sourceType == typeof(DateTime) || base.CanConvertFrom(context, sourceType);

        public override bool CanConvertTo(ITypeDescriptorContext? context, Type? destinationType) =>
            destinationType == typeof(string) || destinationType == typeof(DateTime) || base.CanConvertTo(context, destinationType);

        /// <summary>
        /// Blank text gives null here. The real DateOnlyConverter returns DateOnly.MinValue for
        /// empty text.
        /// </summary>
        public override object? ConvertFrom(ITypeDescriptorContext? context, CultureInfo? culture, object value) => value switch
        {
            string text when string.IsNullOrWhiteSpace(text) => null,
            string text => DateOnly.Parse(text.Trim(), culture ?? CultureInfo.CurrentCulture),
            DateTime dateTime => DateOnly.FromDateTime(dateTime),
            _ => base.ConvertFrom(context, culture, value),
        };

        public override object? ConvertTo(ITypeDescriptorContext? context, CultureInfo? culture, object? value, Type destinationType)
        {
            if (value is DateOnly date)
            {
                if (destinationType == typeof(string)) return date.ToString(culture ?? CultureInfo.CurrentCulture);
                if (destinationType == typeof(DateTime)) return date.ToDateTime();
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
