namespace JALRAREN.ZipStream.Utilities.Helpers
{
    public static class StringExtensions
    {
        /// <summary>
        /// Format the input string to Digits or Alphabets matching the <paramref name="format"/> format pattern
        /// as specified in <see cref="CustomStringFormatter"/> class
        /// </summary>
        /// <param name="input"></param>
        /// <param name="format"></param>
        /// <param name="cleanedInput">Out parameter containing the clean Digits or Alphabets only</param>
        /// <returns>Input string as per the defined <paramref name="format"/> pattern</returns>
        public static string FormatString(this string input, string format, out string cleanedInput)
        {
            return CustomStringFormatter.Format(input, format, out cleanedInput);
        }
    }
}
