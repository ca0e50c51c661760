using System;
using System.Reflection;

namespace JALRAREN.Common.Extensions
{
    public static class EnumExtensions
    {
        /// <summary>
        /// The text of the member's <see cref="NameAttribute"/>, or the member name when it has none.
        /// </summary>
        public static string GetName(this Enum value)
        {
            FieldInfo field = value.GetType().GetField(value.ToString());
            NameAttribute attribute = field == null ? null : (NameAttribute)Attribute.GetCustomAttribute(field, typeof(NameAttribute));
            return attribute != null ? attribute.Name : value.ToString();
        }
    }
}
