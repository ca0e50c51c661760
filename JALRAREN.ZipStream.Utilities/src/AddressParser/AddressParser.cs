using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace JALRAREN.ZipStream.Utilities.AddressParser
{
    /// <summary>
    /// Splits a one-line US address such as "3301 Bee Caves Rd, Austin, TX 78746" into street
    /// line, city, state and ZIP. Commas separate the street from the city when present; without
    /// them the street ends at its last street-type word (Rd, St, Ave...), unit or PO box.
    /// </summary>
    public class AddressParser
    {
        private static readonly Dictionary<string, string> States = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            {"ALABAMA","AL"},{"ALASKA","AK"},{"ARIZONA","AZ"},{"ARKANSAS","AR"},{"CALIFORNIA","CA"},{"COLORADO","CO"},
            {"CONNECTICUT","CT"},{"DELAWARE","DE"},{"DISTRICT OF COLUMBIA","DC"},{"FLORIDA","FL"},{"GEORGIA","GA"},
            {"HAWAII","HI"},{"IDAHO","ID"},{"ILLINOIS","IL"},{"INDIANA","IN"},{"IOWA","IA"},{"KANSAS","KS"},
            {"KENTUCKY","KY"},{"LOUISIANA","LA"},{"MAINE","ME"},{"MARYLAND","MD"},{"MASSACHUSETTS","MA"},
            {"MICHIGAN","MI"},{"MINNESOTA","MN"},{"MISSISSIPPI","MS"},{"MISSOURI","MO"},{"MONTANA","MT"},
            {"NEBRASKA","NE"},{"NEVADA","NV"},{"NEW HAMPSHIRE","NH"},{"NEW JERSEY","NJ"},{"NEW MEXICO","NM"},
            {"NEW YORK","NY"},{"NORTH CAROLINA","NC"},{"NORTH DAKOTA","ND"},{"OHIO","OH"},{"OKLAHOMA","OK"},
            {"OREGON","OR"},{"PENNSYLVANIA","PA"},{"RHODE ISLAND","RI"},{"SOUTH CAROLINA","SC"},{"SOUTH DAKOTA","SD"},
            {"TENNESSEE","TN"},{"TEXAS","TX"},{"UTAH","UT"},{"VERMONT","VT"},{"VIRGINIA","VA"},{"WASHINGTON","WA"},
            {"WEST VIRGINIA","WV"},{"WISCONSIN","WI"},{"WYOMING","WY"},{"PUERTO RICO","PR"},{"GUAM","GU"},
            {"VIRGIN ISLANDS","VI"},{"AMERICAN SAMOA","AS"},{"NORTHERN MARIANA ISLANDS","MP"}
        };

        private static readonly HashSet<string> StreetTypes = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "ALLEY","ALY","AVENUE","AVE","AV","BEND","BND","BOULEVARD","BLVD","CENTER","CTR","CIRCLE","CIR","COURT","CT",
            "COVE","CV","CROSSING","XING","DRIVE","DR","EXPRESSWAY","EXPY","FREEWAY","FWY","HIGHWAY","HWY","LANE","LN",
            "LOOP","PARKWAY","PKWY","PASS","PATH","PIKE","PLACE","PL","PLAZA","PLZ","POINT","PT","ROAD","RD","ROW","RUN",
            "SQUARE","SQ","STREET","ST","TERRACE","TER","TRAIL","TRL","TURNPIKE","TPKE","WALK","WAY"
        };

        private static readonly HashSet<string> Directions = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "N","S","E","W","NE","NW","SE","SW","NORTH","SOUTH","EAST","WEST"
        };

        private static readonly HashSet<string> UnitTypes = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "APT","APARTMENT","STE","SUITE","UNIT","BLDG","BUILDING","FL","FLOOR","RM","ROOM","#"
        };

        /// <summary>
        /// The address parts, or null when the text holds neither a ZIP code nor a city and state.
        /// </summary>
        public AddressParseResult ParseAddress(string address)
        {
            if (string.IsNullOrWhiteSpace(address))
                return null;

            string rest = Regex.Replace(address.Trim(), @"\s+", " ");
            var result = new AddressParseResult { StreetLine = "", City = "", State = "", Zip = "" };

            Match zip = Regex.Match(rest, @"(?:^|[\s,])(\d{5}(?:-\d{4})?)$");
            if (zip.Success)
            {
                result.Zip = zip.Groups[1].Value;
                rest = rest.Substring(0, zip.Groups[1].Index);
            }
            rest = rest.Trim(' ', ',');

            result.State = TakeState(ref rest);
            rest = rest.Trim(' ', ',');

            if (result.Zip.Length == 0 && (result.State.Length == 0 || rest.Length == 0))
                return null;

            List<string> parts = rest.Split(',').Select(p => p.Trim()).Where(p => p.Length > 0).ToList();
            if (parts.Count > 1)
            {
                result.City = parts[parts.Count - 1];
                result.StreetLine = string.Join(", ", parts.Take(parts.Count - 1));
            }
            else if (parts.Count == 1)
            {
                SplitStreetAndCity(parts[0], result);
            }

            if (result.Zip.Length == 0 && result.City.Length == 0)
                return null;

            return result;
        }

        /// <summary>
        /// Removes a state name or two-letter code from the end of the text and returns its code.
        /// </summary>
        private static string TakeState(ref string text)
        {
            foreach (var state in States.OrderByDescending(s => s.Key.Length))
            {
                if (EndsWithWord(text, state.Key))
                {
                    text = text.Substring(0, text.Length - state.Key.Length);
                    return state.Value;
                }
            }
            foreach (string code in States.Values)
            {
                // A bare code needs a separator before it, so "123 Main St OR" is read as Oregon but
                // a one-word text is not taken as a state.
                if (text.Length > 2 && EndsWithWord(text, code))
                {
                    text = text.Substring(0, text.Length - 2);
                    return code;
                }
            }
            return "";
        }

        private static bool EndsWithWord(string text, string word)
        {
            if (!text.EndsWith(word, StringComparison.OrdinalIgnoreCase))
                return false;
            int before = text.Length - word.Length - 1;
            return before < 0 || text[before] == ' ' || text[before] == ',';
        }

        /// <summary>
        /// Splits comma-less text. Text that starts with a number is a street line, ending at its
        /// last street-type word (with a following direction or unit) or PO box number; the words
        /// after it are the city. Other text is a city.
        /// </summary>
        private static void SplitStreetAndCity(string text, AddressParseResult result)
        {
            string[] words = text.Split(' ');
            bool isStreet = char.IsDigit(words[0][0]) || Regex.IsMatch(text, @"^P\.?\s?O\.?\s+BOX\b", RegexOptions.IgnoreCase);
            if (!isStreet)
            {
                result.City = text;
                return;
            }

            int end = -1;
            for (int i = 1; i < words.Length; i++)
            {
                string word = words[i].TrimEnd('.');
                if (StreetTypes.Contains(word))
                    end = i + 1;
                else if (word.Equals("BOX", StringComparison.OrdinalIgnoreCase) && i + 1 < words.Length)
                    end = i + 2;
            }

            if (end < 0)
            {
                result.StreetLine = text;
                return;
            }
            if (end < words.Length && Directions.Contains(words[end].TrimEnd('.')))
                end++;
            if (end < words.Length && words[end].StartsWith("#") && words[end].Length > 1)
                end++;
            else if (end + 1 < words.Length && UnitTypes.Contains(words[end].TrimEnd('.')))
                end += 2;

            result.StreetLine = string.Join(" ", words.Take(end));
            result.City = string.Join(" ", words.Skip(end));
        }
    }
}
