using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace JALRAREN.Common.Extensions
{
    public static class StringExtensions
    {
        public static bool IsNullOrEmpty(this string value)
        {
            return string.IsNullOrEmpty(value);
        }

        public static bool IsNullOrWhiteSpace(this string value)
        {
            return string.IsNullOrWhiteSpace(value);
        }

        /// <summary>
        /// True when the whole text is a whole number, e.g. "78746" or "0501".
        /// </summary>
        public static bool IsInteger(this string value)
        {
            long number;
            return long.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out number);
        }

        /// <summary>
        /// Puts <paramref name="prefix"/> in front of the text: "2134".Prepend("0") gives "02134".
        /// </summary>
        public static string Prepend(this string value, string prefix)
        {
            return prefix + value;
        }

        /// <summary>
        /// True for "latitude,longitude" with both parts in range, e.g. "30.27,-97.74".
        /// </summary>
        public static bool IsValidLatLng(this string value)
        {
            if (value == null) return false;
            string[] parts = value.Split(',');
            return parts.Length == 2 && parts[0].IsValidLatitude() && parts[1].IsValidLongitude();
        }

        public static bool IsValidLatitude(this string value)
        {
            double number;
            return TryParseDouble(value, out number) && number >= -90 && number <= 90;
        }

        public static bool IsValidLongitude(this string value)
        {
            double number;
            return TryParseDouble(value, out number) && number >= -180 && number <= 180;
        }

        /// <summary>
        /// True for a five-digit US ZIP code.
        /// </summary>
        public static bool IsValidZip(this string value)
        {
            return value != null && Regex.IsMatch(value.Trim(), @"^\d{5}$");
        }

        /// <summary>
        /// True for a five-digit ZIP code or a ZIP+4 ("78746-1234" or "787461234").
        /// </summary>
        public static bool IsZipOrZipPlus4(this string value)
        {
            return value != null && Regex.IsMatch(value.Trim(), @"^\d{5}(-?\d{4})?$");
        }

        /// <summary>
        /// The number the text holds, or 0 when it holds none.
        /// </summary>
        public static int ToInt32(this string value)
        {
            int number;
            int.TryParse(value, NumberStyles.Integer, CultureInfo.CurrentCulture, out number);
            return number;
        }

        /// <summary>
        /// True when the text reads as a date in the current culture (the form ToShortDateString writes).
        /// </summary>
        public static bool IsDate(this string value)
        {
            DateTime date;
            return DateTime.TryParse(value, out date);
        }

        /// <summary>
        /// The date the text holds, or DateTime.MinValue when it holds none.
        /// </summary>
        public static DateTime ToDateTime(this string value)
        {
            DateTime date;
            return DateTime.TryParse(value, out date) ? date : DateTime.MinValue;
        }

        private static bool TryParseDouble(string value, out double number)
        {
            return double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number);
        }
    }
}
