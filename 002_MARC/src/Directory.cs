/*
 * Describes where each field sits in a record. Value writes every item as its tag, its length
 * padded to four digits and its start offset padded to five, one item after another. TotalLength
 * adds up the item lengths.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace MARC
{
    public class Directory
    {
        public IList<DirectoryItem> Items { get; set; }

        public string Value
        {
            get
            {
                var sb = new StringBuilder();
                foreach (var directoryItem in Items)
                {
                    sb.Append(directoryItem.Tag);
                    // For example, tag "245" with length 34 and start 120 gives "245003400120".
                    // These formats pad but never cut, so a length over 9999 writes more than four
                    // digits.
                    sb.Append(directoryItem.Length.ToString("0000"));
                    sb.Append(directoryItem.StartAt.ToString("00000"));
                }
                return sb.ToString();
            }
        }

        public int TotalLength
        {
            get { return Items.Sum(directoryItem => directoryItem.Length); }
        }
    }

    /// <summary>
    /// One directory entry. Tag is appended as it is, so its width depends on what the caller
    /// stores.
    /// </summary>
    public class DirectoryItem
    {
        public string Tag { get; set; }
        public int Length { get; set; }
        public int StartAt { get; set; }
    }
}
