/*
 * Holds one control field's tag, name, flags and text. Its Length is the stored length when Fixed
 * is set, and otherwise the current length of Value.
 */
namespace MARC
{
    public class ControlField : IField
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
                // A non-fixed field with a null Value throws here, because Value.Length is read.
                return Fixed ? _length : Value.Length;
            }
            set { _length = value; }
        }

        #endregion

        #region Values

        public string Value { get; set; }

        public string OriginalValue { get; set; }

        #endregion

    }
}
