/*
 * Holds a variable field: its tag, two indicators, its list of subfield DataFields and a text
 * Value. Length is the stored length when Fixed is set and otherwise the length of Value; it is
 * not computed from DataFields or the indicators.
 */
using System.Collections.Generic;

namespace MARC
{
    public class VariableField : IField
    {
        private int _length;
        #region IField Members

        public string Tag { get; set; }

        public string Name { get; set; }

        public bool Repeatable { get; set; }

        public bool Fixed { get; set; }

        public int Length
        {
            get
            {
                return Fixed ? _length : Value.Length;
            }
            set { _length = value; }
        }

        #endregion

        #region Values

        public string Value { get; set; }

        public string OriginalValue { get; set; }

        public string Indicator1 { get; set; }
        public string Indicator2 { get; set; }
        /// <summary>
        /// Kept apart from Value: changing these entries changes neither Value nor Length.
        /// </summary>
        public IList<DataField> DataFields { get; set; }
        #endregion

    }
}
