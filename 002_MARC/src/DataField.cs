/*
 * Holds one data element as a tag, a name, flags and a text Value. Leader builds its sixteen
 * positions from these, and VariableField groups them in its DataFields.
 */
namespace MARC
{
    public class DataField : IField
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
                // A set Length counts only when Fixed is true; otherwise it is ignored and
                // Value.Length is returned.
                return Fixed ? _length : Value.Length;
            }
            set { _length = value; }
        }

        #endregion

        #region Values

        public string Value { get; set; }

        #endregion

    }
}
