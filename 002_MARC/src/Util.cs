using System.Text.RegularExpressions;

namespace MARC
{
    /// <summary>
    /// String helpers used by RecordFactory while repairing and parsing fields.
    /// </summary>
    public static class Util
    {
        /// <summary>
        /// Puts replacement in place of length characters starting at index.
        /// </summary>
        public static string ReplaceAt(string value, int index, int length, string replacement)
        {
            return value.Remove(index, length).Insert(index, replacement);
        }

        /// <summary>
        /// Turns every run of white space into one space and trims; a value of only "-", "-," or
        /// "-, " becomes empty.
        /// </summary>
        public static string CollapseSpaces(string value)
        {
            string result = Regex.Replace(value, "\\s+", " ").Trim();
            if (result == "-" || result == "-," || result == "-, ")
            {
                result = "";
            }
            return result;
        }
    }
}
