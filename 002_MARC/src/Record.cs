/*
 * Groups a record's leader, directory, control fields and variable fields. Length adds the
 * leader's fixed 24, the length of the directory text and each field's Length.
 */
using System.Collections.Generic;
using System.Linq;

namespace MARC
{
    public class Record
    {
        public Leader Leader { get; set; }
        public Directory TheDirectory { get; set; }
        public IList<ControlField> ControlField { get; set; }
        public IList<VariableField> VariableField { get; set; }
        public string MARCCode { get; set; }
        public int Length
        {
            get
            {
                // Directory.Value is rebuilt on each read, 12 characters per item when tags have
                // three characters and the numbers fit their widths. For example, 2 items, control
                // fields totalling 10 and variable fields totalling 50 give 24 + 24 + 10 + 50 =
                // 108. Any null part throws.
                return Leader.Length
                        + TheDirectory.Value.Length
                        + ControlField.Sum(controlField => controlField.Length)
                        + VariableField.Sum(variableField => variableField.Length);
            }
        }
    }
}
