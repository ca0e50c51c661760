/*
 * True for an int below zero; zero gives false.
 */
namespace JALRAREN.Common.Extensions
{
    public static class NumberExtensions
    {
        public static bool IsNegative(this int value)
        {
            return value < 0;
        }
    }
}
