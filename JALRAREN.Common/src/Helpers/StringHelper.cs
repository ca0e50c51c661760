using System;
using System.Text;

namespace JALRAREN.Common.Helpers
{
    public static class StringHelper
    {
        private static readonly Random _random = new Random();

        /// <summary>
        /// A text of <paramref name="length"/> characters, each picked at random from <paramref name="characters"/>.
        /// </summary>
        public static string GenerateRandom(int length, string characters)
        {
            var sb = new StringBuilder(length);
            lock (_random)
            {
                for (int i = 0; i < length; i++)
                    sb.Append(characters[_random.Next(characters.Length)]);
            }
            return sb.ToString();
        }
    }
}
