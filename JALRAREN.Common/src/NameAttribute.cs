using System;

namespace JALRAREN.Common
{
    /// <summary>
    /// Gives an enum member the text a service expects for it; read with GetName().
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class NameAttribute : Attribute
    {
        public NameAttribute(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }
}
