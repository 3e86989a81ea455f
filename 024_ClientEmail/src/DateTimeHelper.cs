using System;
using System.Globalization;

namespace ClientEmail
{
    public static class DateTimeHelper
    {
        /// <summary>
        /// Convierte un string a DateTimeOffset reconociendo zonas horarias y offsets.
        /// </summary>
        public static DateTimeOffset ParseDateOffset(string dateString)
        {
            // Empty or whitespace-only text also throws ArgumentNullException, not only null.
            if (string.IsNullOrWhiteSpace(dateString))
                throw new ArgumentNullException(nameof(dateString));

            // Primero intenta parsear como string con offset
            var culture = CultureInfo.CurrentCulture;
            // Parsing uses the current culture. If the text contains "+" or "-" or ends in Z, the
            // parsed offset is kept. Otherwise the wall time is kept and the local offset for that
            // moment is attached.
            if (DateTimeOffset.TryParse(dateString, culture, DateTimeStyles.AllowWhiteSpaces, out var offset))
            {
                // Si ya tiene offset o Z, devolver
                if (dateString.Contains("+") || dateString.Contains("-") || dateString.EndsWith("Z", StringComparison.OrdinalIgnoreCase))
                    return offset;
                else
                    return new DateTimeOffset(offset.DateTime, TimeZoneInfo.Local.GetUtcOffset(offset.DateTime));
            }

            // Intentar parsear como DateTime sin zona
            if (DateTime.TryParse(dateString, culture, DateTimeStyles.None, out var dateTime))
            {
                if (dateTime.TimeOfDay != TimeSpan.Zero)
                    return new DateTimeOffset(dateTime, TimeZoneInfo.Local.GetUtcOffset(dateTime));
                else
                    return new DateTimeOffset(dateTime.Date, TimeZoneInfo.Local.GetUtcOffset(dateTime.Date));
            }

            // Text that neither parser accepts ends here.
            throw new FormatException("No se pudo interpretar la fecha: " + dateString);
        }

        /// <summary>
        /// Convierte un string a DateTime UTC
        /// </summary>
        public static DateTime ParseDateUtc(string dateString)
        {
            // Errors from ParseDateOffset pass through. Example: "10:00 +02:00" gives 08:00 UTC.
            return ParseDateOffset(dateString).UtcDateTime;
        }
    }
}
