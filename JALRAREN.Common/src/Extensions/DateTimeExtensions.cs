using System;

namespace JALRAREN.Common.Extensions
{
    public static class DateTimeExtensions
    {
        /// <summary>
        /// Calendar days from <paramref name="other"/> to <paramref name="value"/>; positive when value is later.
        /// </summary>
        public static int DifferenceInDays(this DateTime value, DateTime other)
        {
            return (value.Date - other.Date).Days;
        }
    }
}
