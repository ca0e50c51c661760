using System;
using System.Linq;
using System.Text;


namespace JALRAREN.ZipStream.Utilities.Helpers
{
    /// <summary>
    /// customized String Formatter Input is the string input. Formatting is done based on the <paramref name="formatPattern"/> specified 
    /// Digit place holder: # - matches a single digit 
    /// Alphabet place holder: * - matches a single alphabet 
    /// Escape char: \ - use as the prefix for escaping the special charactor to match the literal 
    /// </summary>
    public class CustomStringFormatter : IFormatProvider, ICustomFormatter
    {
        #region ICustomFormatter Members

        public string Format(string format, object arg, IFormatProvider formatProvider)
        {
            string cleanedOutput = null;
            if (format == null)
                return arg.ToString();
            return Format(arg.ToString(), format, out cleanedOutput);
        }

        #endregion

        #region IFormatProvider Members

        public object GetFormat(Type formatType)
        {
            if (formatType == typeof(ICustomFormatter))
                return this;
            else
                return null;
        }

        #endregion

        private static readonly char DIGIT_CHAR = '#';
        private static readonly char ALPHABET_CHAR = '*';
        private static readonly char ESCAPE_CHAR = '\\';

		private static bool GetMatchingInput(string input, char nextFormatChar, ref int index, out char matchingInputChar)
        {
            bool returnValue = true;
            matchingInputChar = '\0';

            //Set flag to digit or alphabet character or errorflag 
            bool digitFlag = (nextFormatChar == DIGIT_CHAR);
            bool alphabetFlag = (nextFormatChar == ALPHABET_CHAR);
            //Find next digit or alphabet in the input 
            for (; index < input.Length; index++)
            {
                //break the loop if falg and character matches with input 
                if ((digitFlag && Char.IsDigit(input[index])) || (alphabetFlag && Char.IsLetter(input[index])))
                    break;
            }
            //If input is present return it 
            if (index < input.Length)
                matchingInputChar = input[index++];
            else
                returnValue = false;
            return returnValue;
        }

        public static string Format(string input, string formatPattern, out string cleanedInputString)
        {
            cleanedInputString = string.Empty; //default if not matched 
            string formattedOut = string.Empty; //default if not matched 
            System.Text.StringBuilder formattedOutSb = new System.Text.StringBuilder();
            System.Text.StringBuilder cleanedInputStringSb = new System.Text.StringBuilder();
            //Validity flag 
            bool validPattern = true;

            int fmtIndex = 0; int inputIndex = 0;
            for (; fmtIndex < formatPattern.Length & validPattern == true; fmtIndex++)
            {
                char nextFormatChar = formatPattern[fmtIndex];
                bool escaped = false;

                if (nextFormatChar == ESCAPE_CHAR)
                {
                    escaped = true;
                    fmtIndex++;
                    if (fmtIndex < formatPattern.Length)
                        nextFormatChar = formatPattern[fmtIndex];
                    else
                    {
                        validPattern = false;
                        break;
                    }
                }

                if (!escaped && (nextFormatChar == DIGIT_CHAR || nextFormatChar == ALPHABET_CHAR))
                {
                    char matchingInputChar;
                    //Try to match with input along with the format state 
                    validPattern = GetMatchingInput(input, nextFormatChar, ref inputIndex, out matchingInputChar);
                    if (validPattern)
                    {
                        formattedOutSb.Append(matchingInputChar);
                        cleanedInputStringSb.Append(matchingInputChar);
                    }
                }
                else
                {
                    //Means not a pattern charactor, just print it if the charactor matches 
                    if (inputIndex < input.Length && input[inputIndex] == nextFormatChar)
                        inputIndex++;
                    //If pattern charactor is NOT present in the input, just print the pattern charactor as it is 
                    formattedOutSb.Append(nextFormatChar);
                }
            }
            //If valid, assign the formatted string 
            if (validPattern)
            {
                formattedOut = formattedOutSb.ToString();
                cleanedInputString = cleanedInputStringSb.ToString();
            }
            return formattedOut;
        }

        /// <summary>
        /// returns boolean as the result of validation.
        /// also returns clean input string out parameter
        /// </summary>
        public static bool Validate(string input, string validationPattern, out string cleanedInput)
        {
            cleanedInput = string.Empty;
            System.Text.StringBuilder cleanedInputSb = new System.Text.StringBuilder();

            //Validity flag 
            bool validPattern = true;

            //Start positions for each string 
            int inputIndex = 0; int validationPatternIndex = 0;
            for (; validPattern; inputIndex++, validationPatternIndex++)
            {
                //Check for end conditions 
                bool reachedEndOfInput = inputIndex == input.Length;
                bool reachedEndOfPattern = validationPatternIndex == validationPattern.Length;
                if (reachedEndOfInput && reachedEndOfPattern)
                    break;
                if (reachedEndOfInput != reachedEndOfPattern)
                {
                    validPattern = false;
                    break;
                }

                char nextPatternChar = validationPattern[validationPatternIndex];
                char nextInputChar = input[inputIndex];

                bool escaped = false;

                //If the special pattern char is escaped, then escape char shoudl not be treated specially 
                if (nextPatternChar == ESCAPE_CHAR)
                {
                    validationPatternIndex++;
                    if (validationPatternIndex < validationPattern.Length)
                    {
                        escaped = true;
                        nextPatternChar = validationPattern[validationPatternIndex];
                    }
                    else
                    {
                        validPattern = false;
                        break;
                    }
                }



                //If this is a special char and the charactor is not escaped 
                if (!escaped && nextPatternChar == DIGIT_CHAR)
                {
                    if (!Char.IsDigit(nextInputChar))
                        validPattern = false;
                    else
                        cleanedInputSb.Append(nextInputChar);
                }
                else if (!escaped && nextPatternChar == ALPHABET_CHAR)
                {
                    if (!Char.IsLetter(nextInputChar))
                        validPattern = false;
                    else
                        cleanedInputSb.Append(nextInputChar);
                }

                    //Else match the values before proceeding 
                else
                {
                    if (nextPatternChar != nextInputChar)
                        validPattern = false;
                }
            }
            if (validPattern)
                cleanedInput = cleanedInputSb.ToString();
            return validPattern;
        }
    }
}
