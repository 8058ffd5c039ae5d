/*
 * Builds the 24-character record leader from enum choices. The constructor turns each choice into
 * its one-character code through Code, which reads the member's Description attribute. It then
 * stores sixteen DataFields in leader order, and Value joins their texts. Members named None carry
 * no description, so their code comes out as "None" and is turned into a blank. FromCode runs the
 * same mapping backwards, from a character to an enum member.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;

namespace MARC
{
    public class Leader : IField
    {
        public string Tag
        {
            // The leader has no tag, so this always returns null.
            get { return null; }
        }

        public string Name
        {
            get { return "LEADER"; }
        }

        public bool Repeatable
        {
            get { return false; }
        }

        public bool Fixed
        {
            get { return true; }
        }

        public int Length
        {
            // Fixed at 24 and not counted from Value. The sixteen parts add up to 24 only while
            // each part's Value keeps its declared width.
            get { return 24; }
        }

        public string Value
        {
            get
            {
                // Joins the parts in list order, which is the order set in the constructor: the
                // record-length placeholder first, then status, type of record, bibliographic
                // level and so on.
                var vals = new StringBuilder();
                foreach (var dataField in DataFields)
                {
                    vals.Append(dataField.Value);
                }
                return vals.ToString();
            }
            // Assignments are ignored; the text can change only through the DataFields list.
            set { }
        }

        public IList<DataField> DataFields { get; set; }

        public Leader(RecordStatus recordstatus, TypeOfRecord typeofrecord, BibliographicLevel bibliographiclevel,
                      TypeOfControl typeofcontrol, CharacterCodingScheme charactercodingscheme, IndicatorCount indicatorcount, SubfieldCodeCount subfieldcodecount,
                      EncodingLevel encodinglevel, DescriptiveCatalogingForm descriptivecatalogingform, MultipartResourceRecordLevel multipartresourcerecordlevel,
                      LengthOfTheLengthOfFieldPortion lengthofthelengthoffieldportion, LengthOfTheStartingCharacterPositionPortion lengthofthestartingcharacterpositionportion,
                      LengthOfTheImplementationDefinedPortion lengthoftheimplementationdefinedportion, Undefined undefined)
        {
            // Fills the five record-length characters with placeholder text, so Value still totals
            // 24 characters.
            var recordLengthField = new DataField
            {
                Name = "Record Length",
                Fixed = true,
                Length = 5,
                Repeatable = false,
                Value = "[LEN]"
            };
            var recordStatusField = new DataField
            {
                Name = "Record Status",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(recordstatus)
            };
            var typeOfRecordField = new DataField
            {
                Name = "Type of record",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(typeofrecord)
            };
            var bibliographicLevelField = new DataField
            {
                Name = "Bibliographic level",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(bibliographiclevel)
            };
            // For TypeOfControl.None, Code returns "None", and Replace turns it into a single
            // space. Coded members are single characters, so Replace never changes them.
            var typeOfControlField = new DataField
            {
                Name = "Type of control",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(typeofcontrol).Replace("None", " ")
            };
            var characterCodingSchemeField = new DataField
            {
                Name = "Character coding scheme",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(charactercodingscheme).Replace("None", " ")
            };
            var indicatorCountField = new DataField
            {
                Name = "Indicator count",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(indicatorcount)
            };
            var subfieldCodeCountField = new DataField
            {
                Name = "Subfield code count",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(subfieldcodecount)
            };
            // Second five-character placeholder. With it, the widths add up to 5 + 7 + 5 + 7 = 24.
            var baseAddressOfDataField = new DataField
            {
                Name = "Base Address Of Data",
                Fixed = true,
                Length = 5,
                Repeatable = false,
                Value = "[BAD]"
            };
            var encodingLevelField = new DataField
            {
                Name = "Encoding level",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(encodinglevel).Replace("None", " ")
            };
            var descriptiveCatalogingFormField = new DataField
            {
                Name = "Descriptive cataloging form",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(descriptivecatalogingform).Replace("None", " ")
            };
            var multipartResourceRecordLevelField = new DataField
            {
                Name = "Multipart resource record level",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(multipartresourcerecordlevel).Replace("None", " ")
            };
            // The single-member enums make these three positions constant, writing "4", "5" and
            // "0".
            var lengthOfTheLengthOfFieldPortionField = new DataField
            {
                Name = "Length of the length-of-field portion",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(lengthofthelengthoffieldportion)
            };
            var lengthOfTheStartingCharacterPositionPortionField = new DataField
            {
                Name = "Length of the starting-character-position portion",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(lengthofthestartingcharacterpositionportion)
            };
            var lengthOfTheImplementationDefinedPortionField = new DataField
            {
                Name = "Length of the implementation-defined portion",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(lengthoftheimplementationdefinedportion)
            };
            var undefinedField = new DataField
            {
                Name = "Undefined",
                Fixed = true,
                Length = 1,
                Repeatable = false,
                Value = Code(undefined)
            };
            // The order of this list is the order in which the characters appear in Value, so
            // reordering it changes the leader text.
            DataFields = new List<DataField> { recordLengthField, recordStatusField, typeOfRecordField, bibliographicLevelField, typeOfControlField, characterCodingSchemeField, indicatorCountField, subfieldCodeCountField, baseAddressOfDataField, encodingLevelField, descriptiveCatalogingFormField, multipartResourceRecordLevelField, lengthOfTheLengthOfFieldPortionField, lengthOfTheStartingCharacterPositionPortionField, lengthOfTheImplementationDefinedPortionField, undefinedField };
        }

        /// <summary>
        /// Finds the enum member by name through reflection and returns its first Description. A
        /// member without one, such as None, returns its own name. A value with no named member,
        /// for example (RecordStatus)99, gives a null field and returns "99".
        /// </summary>
        internal static string Code(Enum value)
        {
            var field = value.GetType().GetField(value.ToString());
            if (field == null)
            {
                return value.ToString();
            }
            var attributes = (DescriptionAttribute[])field.GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : value.ToString();
        }

        /// <summary>
        /// The member that writes the given header character, None for a blank; fallback when no
        /// member writes it.
        /// </summary>
        internal static T FromCode<T>(string code, T fallback) where T : struct
        {
            // Enum.GetValues throws for a T that is not an enum. Members are checked in declared
            // order, and the first one whose code matches wins.
            foreach (T value in Enum.GetValues(typeof(T)))
            {
                // The double cast boxes T so it can be passed as Enum. The "None"-to-blank mapping
                // matches the constructor, so FromCode(" ", CharacterCodingScheme.Unicode) returns
                // None, while a character no member writes, such as "x", returns the fallback.
                if (Code((Enum)(object)value).Replace("None", " ") == code) return value;
            }
            return fallback;
        }

        /// <summary>
        /// Each member maps to one character, which Code reads from the Description attribute.
        /// </summary>
        public enum BibliographicLevel
        {
            [Description("a")] MonographicComponentPart,
            [Description("b")] SerialComponentPart,
            [Description("c")] Collection,
            [Description("d")] Subunit,
            [Description("i")] IntegratingResource,
            [Description("m")] Monograph,
            [Description("s")] Serial
        }

        /// <summary>
        /// None has no description, so the constructor writes it as a blank in the leader.
        /// </summary>
        public enum CharacterCodingScheme
        {
            None,
            [Description("a")] Unicode
        }

        public enum DescriptiveCatalogingForm
        {
            None,
            [Description("a")] Aacr2,
            [Description("c")] IsbdIncluded,
            [Description("i")] IsbdOmitted,
            [Description("u")] Unknown
        }

        public enum EncodingLevel
        {
            None,
            [Description("1")] Level1,
            [Description("2")] Level2,
            [Description("3")] Level3,
            [Description("4")] Level4,
            [Description("5")] Level5,
            [Description("7")] Level7,
            [Description("8")] Level8,
            [Description("u")] Unknown,
            [Description("z")] Prepublication
        }

        /// <summary>
        /// Single-member enum: this is the only choice, so the indicator count character is always
        /// "2".
        /// </summary>
        public enum IndicatorCount
        {
            [Description("2")] TwoIndicators
        }

        public enum LengthOfTheImplementationDefinedPortion
        {
            [Description("0")] NoImplementationPortion
        }

        public enum LengthOfTheLengthOfFieldPortion
        {
            [Description("4")] FourLengthPortion
        }

        public enum LengthOfTheStartingCharacterPositionPortion
        {
            [Description("5")] FiveStartPortion
        }

        public enum MultipartResourceRecordLevel
        {
            None,
            [Description("a")] Set,
            [Description("b")] PartWithDependentTitle,
            [Description("c")] PartWithIndependentTitle
        }

        /// <summary>
        /// Every member here has a code, so the record status position is never blank.
        /// </summary>
        public enum RecordStatus
        {
            [Description("a")] IncreaseInEncodingLevel,
            [Description("c")] CorrectedOrRevised,
            [Description("d")] Deleted,
            [Description("n")] New,
            [Description("p")] PrepublicationIncrease
        }

        /// <summary>
        /// Single member, so the subfield code count is always written as "2".
        /// </summary>
        public enum SubfieldCodeCount
        {
            [Description("2")] TwoSubfieldCodes
        }

        public enum TypeOfControl
        {
            None,
            [Description("a")] Unicode
        }

        /// <summary>
        /// Only the listed letters map to members; FromCode returns the fallback for any other
        /// letter.
        /// </summary>
        public enum TypeOfRecord
        {
            [Description("a")] LanguageMaterial,
            [Description("c")] NotatedMusic,
            [Description("d")] ManuscriptNotatedMusic,
            [Description("e")] CartographicMaterial,
            [Description("f")] ManuscriptCartographicMaterial,
            [Description("g")] ProjectedMedium,
            [Description("i")] NonmusicalSound,
            [Description("j")] MusicalSound,
            [Description("k")] TwoDimensionalGraphic,
            [Description("m")] ComputerFile,
            [Description("o")] Kit,
            [Description("p")] MixedMaterials,
            [Description("r")] ThreeDimensionalArtifact,
            [Description("s")] ElectronicResource,
            [Description("t")] ManuscriptLanguageMaterial
        }

        /// <summary>
        /// Its only member, Zero, is written as "0" in the last leader position.
        /// </summary>
        public enum Undefined
        {
            [Description("0")] Zero
        }
    }
}
