/*
 * Attribute that takes one string argument and discards it.
 */
using System;

namespace Ticketing
{
    class AssemblyInfoAttribute:Attribute
    {
        public AssemblyInfoAttribute(string str)
        {
        }
    }
}
