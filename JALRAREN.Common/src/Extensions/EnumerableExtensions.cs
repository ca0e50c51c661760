using System;
using System.Collections.Generic;

namespace JALRAREN.Common.Extensions
{
    public static class EnumerableExtensions
    {
        public static void ForEach<T>(this IEnumerable<T> source, Action<T> action)
        {
            foreach (T item in source)
                action(item);
        }

        /// <summary>
        /// The first item, or a new T when there is none.
        /// </summary>
        public static T FirstOrNew<T>(this IEnumerable<T> source) where T : new()
        {
            foreach (T item in source)
                return item;
            return new T();
        }
    }
}
