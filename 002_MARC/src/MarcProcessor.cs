using System;
using System.Collections.Generic;
using System.Linq;

namespace MARC
{
    /// <summary>
    /// A record's MARC text in the "^"/"$" form, read through RecordFactory, with one directory
    /// item per field in record order.
    /// </summary>
    public class MarcProcessor
    {
        public IList<MarcDirectoryItem> Directories { get; private set; }

        public MarcProcessor(string marc)
        {
            Record record = new RecordFactory().BuildRecord(marc, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR);
            Directories = record.ControlField.Select(f => new MarcDirectoryItem { Tag = f.Tag, Value = f.Value })
                .Concat(record.VariableField.Select(f => new MarcDirectoryItem { Tag = f.Tag, Value = f.Value }))
                .ToList();
        }
    }

    public class MarcDirectoryItem
    {
        public string Tag { get; set; }
        public string Value { get; set; }

        /// <summary>
        /// Splits the field text at the delimiter; the first character of each piece is the
        /// subfield code and the rest its value.
        /// </summary>
        public MarcDirectorySubItem CreateSubItem(string delimiter)
        {
            var subItem = new MarcDirectorySubItem();
            foreach (string piece in Value.Split(new[] { delimiter }, StringSplitOptions.RemoveEmptyEntries))
            {
                string code = piece.Substring(0, 1);
                if (!subItem.SubRuas.ContainsKey(code))
                {
                    subItem.SubRuas.Add(code, new List<string>());
                }
                subItem.SubRuas[code].Add(piece.Substring(1));
            }
            return subItem;
        }
    }

    public class MarcDirectorySubItem
    {
        public Dictionary<string, List<string>> SubRuas { get; private set; }

        public MarcDirectorySubItem()
        {
            SubRuas = new Dictionary<string, List<string>>();
        }
    }
}
