/*
 * Builds each of the three field kinds with all its flags set in one call. Data fields and
 * variable fields are always made non-fixed, so their Length is read from Value. Only control
 * fields can carry a stored length.
 */
using System.Collections.Generic;

namespace MARC
{
    public class FieldFactory
    {
        /// <summary>
        /// The length argument takes effect only when isFixed is true; a non-fixed control field
        /// reports Value.Length instead.
        /// </summary>
        public ControlField BuildControlField(string tag, string name, bool repeatable, bool isFixed, int length, string value)
        {
            return new ControlField
            {
                Tag = tag,
                Name = name,
                Repeatable = repeatable,
                Fixed = isFixed,
                Length = length,
                Value = value,
            };

        } 

        public DataField BuildDataField(string tag, string name, bool repeatable, string value)
        {
            return new DataField
           {
               Tag = tag,
               Name = name,
               Repeatable = repeatable,
               Fixed = false,
               Value = value,
           };

        }

        /// <summary>
        /// Value is left unset here. Because Fixed is false, Length reads Value.Length and throws
        /// until Value is assigned.
        /// </summary>
        public VariableField BuildVariableField(string tag, string indicator1, string indicator2, string name, bool repeatable, IList<DataField> dataFields)
        {
            return new VariableField
            {
                Tag = tag,
                Name = name,
                Indicator1 = indicator1,
                Indicator2 = indicator2,
                Repeatable = repeatable,
                Fixed = false,
                DataFields = dataFields
            };
        }

    }
}
