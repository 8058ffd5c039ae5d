/*
 * Converts between MARC-style record text and Record objects, in both directions. The BuildRecord
 * overload that takes fields can first repair those fields for the LOC format. It then computes a
 * directory of tags, lengths and offsets, builds the leader, and joins everything into one string
 * using format-specific delimiters. The overloads that take text parse it back: the leader is cut
 * from the start, directory entries are read from the text before the first field delimiter, and
 * fields are taken by directory offsets for LOC or by splitting on the delimiter for every other
 * format. The writer and the LOC reader share one offset base: leader text, directory text and one
 * delimiter.
 */
namespace MARC
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using System.Net;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Holds no fields of its own, so one instance can serve any number of calls. Every method
    /// works only on what is passed in, although the writer changes the field objects it is given.
    /// </summary>
    public class RecordFactory
    {
        /// <summary>
        /// Settings bag for the fourteen Leader constructor arguments. A new instance carries the
        /// defaults below, so a caller sets only what differs. BuildLeader(ListLeader) passes the
        /// fields through in declaration order. BuildLeader(string) creates a fresh instance only
        /// to get a Leader whose parts it then overwrites from text.
        /// </summary>
        public class ListLeader
        {
            /// <summary>
            /// These defaults are also the starting values of the parse path, since
            /// BuildLeader(string) builds its leader from a fresh ListLeader before it reads any
            /// text.
            /// </summary>
            public Leader.RecordStatus recordstatus = Leader.RecordStatus.New;
            /// <summary>
            /// The LOC repairs in BuildRecord choose their rules from the type that GetTypeOfRecord
            /// derives from WorksheetID, not from this value.
            /// </summary>
            public Leader.TypeOfRecord typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            public Leader.BibliographicLevel bibliographiclevel = Leader.BibliographicLevel.Monograph;
            public Leader.TypeOfControl typeofcontrol = Leader.TypeOfControl.None;
            public Leader.CharacterCodingScheme charactercodingscheme = Leader.CharacterCodingScheme.Unicode;
            public Leader.IndicatorCount indicatorcount = Leader.IndicatorCount.TwoIndicators;
            public Leader.SubfieldCodeCount subfieldcodecount = Leader.SubfieldCodeCount.TwoSubfieldCodes;
            public Leader.EncodingLevel encodinglevel = Leader.EncodingLevel.None;
            public Leader.DescriptiveCatalogingForm descriptivecatalogingform = Leader.DescriptiveCatalogingForm.Aacr2;
            public Leader.MultipartResourceRecordLevel multipartresourcerecordlevel = Leader.MultipartResourceRecordLevel.None;
            public Leader.LengthOfTheLengthOfFieldPortion lengthofthelengthoffieldportion = Leader.LengthOfTheLengthOfFieldPortion.FourLengthPortion;
            public Leader.LengthOfTheStartingCharacterPositionPortion lengthofthestartingcharacterpositionportion = Leader.LengthOfTheStartingCharacterPositionPortion.FiveStartPortion;
            public Leader.LengthOfTheImplementationDefinedPortion lengthoftheimplementationdefinedportion = Leader.LengthOfTheImplementationDefinedPortion.NoImplementationPortion;
            public Leader.Undefined undefined = Leader.Undefined.Zero;
        }

        /// <summary>
        /// Computes one directory entry for each field that the writer will serialize, in the same
        /// order and with the same skips as the join loops in BuildRecord. Each entry's StartAt is
        /// the running sum of the lengths before it, counted from the first data character after
        /// the leader, the directory and one delimiter. Example: control fields "abc" and "12345"
        /// give entries (0, 4) and (4, 6); a following variable field with indicators "0" and "1"
        /// and value "$aX" gets StartAt 10 and Length 6.
        /// </summary>
        private static Directory BuildDirectory(IEnumerable<ControlField> controlFields, IEnumerable<VariableField> variableFields)
        {
            var theDirectory = new Directory();
            // Running offset of the next field. It grows by each added length and is not reset
            // between the control and variable loops, so variable fields continue right after the
            // last control field.
            var nextDirectoryText = 0;

            // Items starts empty, so two empty input lists give a directory with no entries.
            theDirectory.Items = new List<DirectoryItem>();

            foreach (var fld in controlFields)
            {
                // Blank or whitespace-only control fields get no entry. The writer skips exactly
                // the same fields, and the two checks must stay identical or every later offset
                // shifts. Value must not be null here.
                if (fld.Value.Trim().Length == 0) continue;

                // The extra one counts the delimiter that the writer places before the next field,
                // so a field's span reaches up to the next field's data; "abc" yields length 4.
                var fldLen = fld.Value.Length + 1;

                theDirectory.Items.Add(new DirectoryItem
                {
                    Tag = fld.Tag,
                    StartAt = nextDirectoryText,
                    Length = fldLen
                });

                nextDirectoryText += fldLen;
            }
            
            foreach (var fld in variableFields)
            {
                // Length is both indicator strings plus the value plus one. Indicators count at
                // their actual length, so an empty or two-character indicator changes the span.
                // Example: "1", "0" and "$aTitle" give 9 + 1 = 10. Unlike control fields, empty
                // variable fields are not skipped, and the writer also writes every one of them.
                var fldLen = (fld.Indicator1 + fld.Indicator2 + fld.Value).Length + 1;

                theDirectory.Items.Add(new DirectoryItem
                {
                    Tag = fld.Tag,
                    StartAt = nextDirectoryText,
                    Length = fldLen
                });

                nextDirectoryText += fldLen;
            }
                       
            // Only Items is set here. The writer later places whatever text Directory.Value
            // produces from these items directly after the leader.
            return theDirectory;
        }

        /// <summary>
        /// Maps a worksheet number to a leader record type using a fixed table. IDs 1 to 13, 20,
        /// 21, 41 and 102 are listed. Several share a result: 3, 7 and 11 all give ProjectedMedium,
        /// 8 and 10 give MusicalSound, and 4 and 13 give ElectronicResource. BuildRecord passes the
        /// result through Leader.Code to select which fixed-field repair rules apply.
        /// </summary>
        public static Leader.TypeOfRecord GetTypeOfRecord(int WorksheetID)
        {
            if (WorksheetID == 1)
            {
                return Leader.TypeOfRecord.LanguageMaterial;
            }
            else if (WorksheetID == 2)
            {
                return Leader.TypeOfRecord.ComputerFile;
            }
            else if (WorksheetID == 3)
            {
                return Leader.TypeOfRecord.ProjectedMedium;
            }
            else if (WorksheetID == 4)
            {
                return Leader.TypeOfRecord.ElectronicResource;
            }
            else if (WorksheetID == 5)
            {
                return Leader.TypeOfRecord.CartographicMaterial;
            }
            else if (WorksheetID == 6)
            {
                return Leader.TypeOfRecord.TwoDimensionalGraphic;
            }
            else if (WorksheetID == 7)
            {
                return Leader.TypeOfRecord.ProjectedMedium;
            }
            else if (WorksheetID == 8)
            {
                return Leader.TypeOfRecord.MusicalSound;
            }
            else if (WorksheetID == 9)
            {
                return Leader.TypeOfRecord.MixedMaterials;
            }
            else if (WorksheetID == 10)
            {
                return Leader.TypeOfRecord.MusicalSound;
            }
            else if (WorksheetID == 11)
            {
                return Leader.TypeOfRecord.ProjectedMedium;
            }
            else if (WorksheetID == 12)
            {
                return Leader.TypeOfRecord.ManuscriptLanguageMaterial;
            }
            else if (WorksheetID == 13)
            {
                return Leader.TypeOfRecord.ElectronicResource;
            }

            else if (WorksheetID == 41)
            {
                return Leader.TypeOfRecord.LanguageMaterial;
            }
            else if (WorksheetID == 21)
            {
                return Leader.TypeOfRecord.TwoDimensionalGraphic;
            }
            else if (WorksheetID == 20)
            {
                return Leader.TypeOfRecord.ComputerFile;
            }
            else if (WorksheetID == 102)
            {
                return Leader.TypeOfRecord.LanguageMaterial;
            }
            else
            {
                // Any unlisted ID, including zero or a negative number, gets the same type as IDs
                // 1, 41 and 102. It therefore goes through whichever repair branch that type's
                // code selects.
                return Leader.TypeOfRecord.LanguageMaterial;
            }
        }

        /// <summary>
        /// Passes the fourteen ListLeader settings to the Leader constructor unchanged; nothing is
        /// validated or derived here. The writer later replaces a "[BAD]" token in the leader text
        /// with a computed length.
        /// </summary>
        private static Leader BuildLeader(ListLeader ListLeader)
        {
            var theLeader = new Leader(
                ListLeader.recordstatus, 
                ListLeader.typeofrecord, 
                ListLeader.bibliographiclevel, 
                ListLeader.typeofcontrol,
                ListLeader.charactercodingscheme,
                ListLeader.indicatorcount,
                ListLeader.subfieldcodecount,
                ListLeader.encodinglevel,
                ListLeader.descriptivecatalogingform, 
                ListLeader.multipartresourcerecordlevel, 
                ListLeader.lengthofthelengthoffieldportion,
                ListLeader.lengthofthestartingcharacterpositionportion,
                ListLeader.lengthoftheimplementationdefinedportion,
                ListLeader.undefined
            );

            return theLeader;
        }

        /// <summary>
        /// Forces a string to exactly Length characters. Longer text is cut at the end, shorter
        /// text is padded on the right with spaces, and text of equal length is returned as is. For
        /// example, "abc" at 5 gives "abc  " and "abcdef" at 4 gives "abcd". Value must not be
        /// null, and a negative Length makes Substring throw. The LOC repair relies on this so that
        /// every fixed-offset read stays inside the string.
        /// </summary>
        public static string FixingLength(string Value, int Length)
        {
            int valueLength = Value.Length;
            
            if (valueLength > Length)
            {
                Value = Value.Substring(0, Length);
            }
            else if (valueLength < Length)
            {
                int addLength = Length - valueLength;
                string add = new string(' ', addLength);
                Value += add;
            }
            
            return Value;
        }

        /// <summary>
        /// Serializes fields into record text, in this order. First it picks delimiters from the
        /// format. For LOC only, it then resizes the 006, 007 and 008 control fields, repairs their
        /// code positions, repairs indicators of listed variable tags, and rebuilds 006 from 008.
        /// Finally it computes the directory from the repaired fields, builds the leader, joins
        /// leader, directory and fields, fills the two length tokens and converts delimiters.
        /// Fields are changed in place, so the caller's lists show the repaired values afterwards.
        /// </summary>
        public Record BuildRecord(ListLeader ListLeader, IList<ControlField> controlFields, IList<VariableField> variableFields, MarcConverter.MARCFORMAT SourceFormat, int WorksheetID)
        {
            // FieldDelimiter is written before each field in the join loops further down.
            string FieldDelimiter = "";
            string SubFieldDelimiter = "";
            // VELNEDOR uses the printable "^" and "$" as delimiters. Every other format uses the
            // control characters 30 (field) and 31 (subfield).
            if(SourceFormat == MarcConverter.MARCFORMAT.VELNEDOR)
            {
                FieldDelimiter = "^";
                SubFieldDelimiter = "$";
            }
            else
            {
                FieldDelimiter = char.ConvertFromUtf32(30);
                SubFieldDelimiter = char.ConvertFromUtf32(31);
            }
            // Everything inside this block affects only LOC output. The resize loop must finish
            // for all fields before the repair loop starts, because every repair reads characters
            // at fixed offsets that exist only after resizing.
            if (SourceFormat == MarcConverter.MARCFORMAT.LOC)
            {
                // The repair rules are chosen by this code, which comes from the worksheet ID
                // rather than from ListLeader.typeofrecord. The branches compare it with
                // one-letter strings. A code that no branch names gets only the checks shared by
                // all types.
                string TypeOfRecord = Leader.Code(GetTypeOfRecord(WorksheetID));
                
                // First pass: bring each fixed field to the length its repair code reads. Fields
                // with other tags pass through unchanged.
                foreach (var field in controlFields)
                {
                    switch (field.Tag)
                    {
                        // 006 becomes 18 characters: offset 0 plus the 17 positions that are
                        // copied from 008 offsets 18 to 34 at the end of the LOC block.
                        case "006": field.Value = FixingLength(field.Value, 18);
                            break;
                        // A 007 is resized only when it has non-space content, and its size
                        // depends on the category letter at offset 0. Each size is one more than
                        // the highest offset the matching repair block reads; category "m", for
                        // instance, reads up to offset 22 and gets 23 characters. A category
                        // letter not listed here is neither resized nor repaired.
                        case "007": if(!String.IsNullOrEmpty(field.Value.Trim()))
                                    {
                                        // The category is read before resizing, so a one-character
                                        // 007 such as "o" still works. It becomes "o ", and the
                                        // repair then turns the padded blank at offset 1 into "|",
                                        // because that position accepts only "u" or "|".
                                        string CategoryOfMaterial_007 = field.Value.Substring(0, 1);
                                        if (CategoryOfMaterial_007 == "a")
                                        {
                                            field.Value = FixingLength(field.Value, 8);
                                        }
                                        else if (CategoryOfMaterial_007 == "c")
                                        {
                                            field.Value = FixingLength(field.Value, 14);
                                        }
                                        else if (CategoryOfMaterial_007 == "d")
                                        {
                                            field.Value = FixingLength(field.Value, 6);
                                        }
                                        else if (CategoryOfMaterial_007 == "f")
                                        {
                                            field.Value = FixingLength(field.Value, 10);
                                        }
                                        else if (CategoryOfMaterial_007 == "g")
                                        {
                                            field.Value = FixingLength(field.Value, 9);
                                        }
                                        else if (CategoryOfMaterial_007 == "h")
                                        {
                                            field.Value = FixingLength(field.Value, 13);
                                        }
                                        else if (CategoryOfMaterial_007 == "k")
                                        {
                                            field.Value = FixingLength(field.Value, 6);
                                        }
                                        else if (CategoryOfMaterial_007 == "m")
                                        {
                                            field.Value = FixingLength(field.Value, 23);
                                        }
                                        else if (CategoryOfMaterial_007 == "o")
                                        {
                                            // Categories o, q, t and z have only one coded
                                            // position after the category letter, hence a length
                                            // of 2.
                                            field.Value = FixingLength(field.Value, 2);
                                        }
                                        else if (CategoryOfMaterial_007 == "q")
                                        {
                                            field.Value = FixingLength(field.Value, 2);
                                        }
                                        else if (CategoryOfMaterial_007 == "r")
                                        {
                                            field.Value = FixingLength(field.Value, 11);
                                        }
                                        else if (CategoryOfMaterial_007 == "s")
                                        {
                                            field.Value = FixingLength(field.Value, 14);
                                        }
                                        else if (CategoryOfMaterial_007 == "t")
                                        {
                                            field.Value = FixingLength(field.Value, 2);
                                        }
                                        else if (CategoryOfMaterial_007 == "v")
                                        {
                                            field.Value = FixingLength(field.Value, 9);
                                        }
                                        else if (CategoryOfMaterial_007 == "z")
                                        {
                                            field.Value = FixingLength(field.Value, 2);
                                        }
                                    }
                                    break;
                        // 008 becomes 40 characters, covering offsets 0 to 39; the last check
                        // reads offset 39.
                        case "008": field.Value = FixingLength(field.Value, 40);
                                    break;
                    }
                }
                //Repair the fixed fields
                foreach (var field in controlFields)
                {
                    // Second pass. Each code position is checked against its allowed characters
                    // with an anchored regex, and anything outside the set is overwritten, mostly
                    // with "|" and for some runs with blanks. Positions that allow no codes are
                    // overwritten unconditionally. Apart from the record-type code written at 006
                    // offset 0, the text passed to each Util.ReplaceAt call has as many characters
                    // as the count argument beside it.
                    switch (field.Tag)
                    {
                        case "006":
                            #region Code 006
                            // Turns every "#" in the 006 into a space before any check, so a "#"
                            // counts as a blank and passes the \s classes below.
                            field.Value = field.Value.Replace("#", " ");
                            string TypeOfMaterial_006 = field.Value.Substring(0, 1);
                            // A blank material type at offset 0 is filled from the
                            // worksheet-derived code. A non-blank one is kept even if it differs,
                            // and the branch below still follows TypeOfRecord, not this character.
                            if (TypeOfMaterial_006 == " ") { TypeOfMaterial_006 = TypeOfRecord; field.Value = Util.ReplaceAt(field.Value, 0, 1, TypeOfMaterial_006); };
                            if (TypeOfRecord == "a" || TypeOfRecord == "t")
                            {
                                //06-09
                                string Code06_09 = field.Value.Substring(1, 4);
                                // On a run of several characters the class must match every
                                // character, so "ab  " passes while "ab x" fails. A failed run
                                // becomes "|" followed by three blanks, not four bars.
                                if (!Regex.IsMatch(Code06_09, "^[\\sabcdefghijklmop|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 2, 3, new string(' ', 3));
                                }
                                //11
                                string FormOfMaterial_11 = field.Value.Substring(5, 1);
                                if (!Regex.IsMatch(FormOfMaterial_11, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                }
                                //12
                                string NatureOfContent_12 = field.Value.Substring(6, 1);
                                if (!Regex.IsMatch(NatureOfContent_12, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                }
                                //13-16
                                string Code13_16 = field.Value.Substring(7, 4);
                                // This set includes the digits 2, 5 and 6 as well as letters. On
                                // failure only offset 7 becomes "|", and offsets 8 to 10 become
                                // blanks.
                                if (!Regex.IsMatch(Code13_16, "^[\\sabcdefgijklmnopqrstuvwyz256|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 8, 3, new string(' ', 3));
                                }
                                //17
                                string GovtsPubsIndicator_17 = field.Value.Substring(11, 1);
                                // The a/t, m, e/f and s branches all check offset 11 against this
                                // set. The visual-material branch adds "n" to it.
                                if (!Regex.IsMatch(GovtsPubsIndicator_17, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                }
                                //18
                                string Conference_18 = field.Value.Substring(12, 1);
                                // This position accepts only "0", "1" or "|" and no blank, so a
                                // space left by padding or by a "#" becomes "|".
                                if (!Regex.IsMatch(Conference_18, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                }
                                //19
                                string Festschrift_19 = field.Value.Substring(13, 1);
                                if (!Regex.IsMatch(Festschrift_19, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 13, 1, "|");
                                }
                                //20
                                string GeneralIndex_20 = field.Value.Substring(14, 1);
                                if (!Regex.IsMatch(GeneralIndex_20, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 14, 1, "|");
                                }
                                //21
                                field.Value = Util.ReplaceAt(field.Value, 15, 1, " ");
                                //22
                                string LiteraryForm_22 = field.Value.Substring(16,1);
                                if (!Regex.IsMatch(LiteraryForm_22, "^[01defhijmpsu|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 16, 1, "|");
                                }
                                //23
                                string BiographyCode_23 = field.Value.Substring(17, 1);
                                // The a/t block ends at offset 17, the last character of the
                                // resized 006.
                                if (!Regex.IsMatch(BiographyCode_23, "^[\\sabcd|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 17, 1, "|");
                                }
                            }
                            else if (TypeOfRecord == "m") {
                                //06-09
                                field.Value = Util.ReplaceAt(field.Value, 1, 4, new string(' ', 4));
                                //11
                                string FormOfMaterial_11 = field.Value.Substring(5, 1);
                                // For code "m", offsets 1 to 4 were blanked just before, and only
                                // offsets 5, 6, 9 and 11 are validated. Offsets 7-8, 10 and 12-17
                                // are forced to blanks.
                                if (!Regex.IsMatch(FormOfMaterial_11, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                }
                                //12
                                string NatureOfContent_12 = field.Value.Substring(6, 1);
                                if (!Regex.IsMatch(NatureOfContent_12, "^[\\soq|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                }
                                //13-15
                                field.Value = Util.ReplaceAt(field.Value, 7, 2, new string(' ', 2));
                                //16
                                string TypeOfComputerFile_16 = field.Value.Substring(9, 1);
                                // Offset 9 has no blank in its set, so a padding space is replaced
                                // by "|".
                                if (!Regex.IsMatch(TypeOfComputerFile_16, "^[abcdefghijmuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 9, 1, "|");
                                }
                                //17
                                field.Value = Util.ReplaceAt(field.Value, 10, 1, new string(' ', 1));
                                //18
                                string GovtsPubsIndicator_18 = field.Value.Substring(11, 1);
                                if (!Regex.IsMatch(GovtsPubsIndicator_18, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                }
                                //19-24
                                field.Value = Util.ReplaceAt(field.Value, 12, 6, new string(' ', 6));
                            }
                            else if (TypeOfRecord == "e" || TypeOfRecord == "f")
                            {
                                //07-10
                                string Code07_10 = field.Value.Substring(1, 4);
                                // For codes e and f a failed four-character run becomes four bars,
                                // unlike the a/t branch, which writes one bar followed by blanks.
                                if (!Regex.IsMatch(Code07_10, "^[\\sabcdefgijkmz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 1, 4, new string('|', 4));
                                }
                                //11-12
                                string DateOfConstruction_11_12 = field.Value.Substring(5, 2);
                                // Offsets 5-6 are checked as a pair against a list of two-letter
                                // codes plus two blanks or two bars. Every alternative is two
                                // characters long, so a half-filled pair such as "a " fails and
                                // becomes "||".
                                if (!Regex.IsMatch(DateOfConstruction_11_12, "^(\\s\\s|aa|ab|ac|ad|ae|af|ag|am|an|ap|au|az|ba|bb|bc|bd|be|bf|bg|bh|bi|bj|bk|bl|bo|br|bs|bu|bz|ca|cb|cc|ce|cp|cu|cz|da|db|dc|dd|de|df|dg|dh|dl|zz|\\|\\|)+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 5, 2, new string('|', 2));
                                }
                                //14
                                field.Value = Util.ReplaceAt(field.Value, 7, 1, " ");
                                //15
                                string ReliefCode_15 = field.Value.Substring(8, 1);
                                // Offset 8 accepts no blank, so padding there turns into "|".
                                if (!Regex.IsMatch(ReliefCode_15, "^[abcdefguz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 8, 1, "|");
                                }
                                //16-18
                                field.Value = Util.ReplaceAt(field.Value, 9, 2, new string(' ', 2));
                                //19
                                string GovtsPubsIndicator_19 = field.Value.Substring(11, 1);
                                if (!Regex.IsMatch(GovtsPubsIndicator_19, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                }
                                //20
                                string NatureOfContent_20 = field.Value.Substring(12, 1);
                                if (!Regex.IsMatch(NatureOfContent_20, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                }
                                //21
                                field.Value = Util.ReplaceAt(field.Value, 13, 1, " ");
                                //22
                                string BaseOfDiagram_22 = field.Value.Substring(14, 1);
                                if (!Regex.IsMatch(BaseOfDiagram_22, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 14, 1, "|");
                                }
                                //23
                                field.Value = Util.ReplaceAt(field.Value, 15, 1, " ");
                                //24-25
                                string TypeOfProjection_24_25 = field.Value.Substring(16, 2);
                                // Each projection character is checked against the class. On
                                // failure both become blanks rather than bars.
                                if (!Regex.IsMatch(TypeOfProjection_24_25, "^[\\sejklnoprz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 16, 2, new string(' ', 2));
                                }
                            }
                            else if (TypeOfRecord == "p")
                            {
                                //06-10
                                field.Value = Util.ReplaceAt(field.Value, 1, 5, new string(' ', 5));
                                //17
                                string NatureOfContent_17 = field.Value.Substring(6, 1);
                                // For code p only offset 6 is validated. Offsets 1-5 and 7-17 are
                                // blanked outright.
                                if (!Regex.IsMatch(NatureOfContent_17, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                }
                                //18-24
                                field.Value = Util.ReplaceAt(field.Value, 7, 11, new string(' ', 11));
                            }
                            else if (TypeOfRecord == "c" || TypeOfRecord == "d" || TypeOfRecord == "i" || TypeOfRecord == "j")
                            {
                                //06-07
                                string MusicalCompositionTransposed_06_07 = field.Value.Substring(1, 2);
                                // A two-letter pair check with a longer code list. Any pair not
                                // listed becomes "||"; two blanks are not in the list, so a blank
                                // pair becomes "||" as well.
                                if (!Regex.IsMatch(MusicalCompositionTransposed_06_07, "^(an|bd|bg|bl|bt|ca|cb|cc|cg|ch|cl|cn|co|cp|cr|cs|ct|cy|cz|df|dv|fg|fl|fm|ft|gm|hy|jz|mc|md|mi|mo|mp|mr|ms|mu|mz|nc|nn|op|or|ov|pg|pm|po|pp|pr|ps|pt|pv|rc|rd|rg|ri|rp|rq|sd|sg|sn|sp|st|su|sy|tc|tl|ts|uu|vi|vr|wz|za|zz|\\|\\|)+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 1, 2, new string('|', 2));
                                }
                                //08
                                string ShadingCode_08 = field.Value.Substring(3, 1);
                                // The set for offset 3 has no blank, so a padding space becomes
                                // "|".
                                if (!Regex.IsMatch(ShadingCode_08, "^[abcdeghijklmnuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                }
                                //09
                                string LanguageUsedInContentsNotes_09 = field.Value.Substring(4, 1);
                                if (!Regex.IsMatch(LanguageUsedInContentsNotes_09, "^[\\sdefnu|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                }
                                //10
                                string FormOfMaterial_10 = field.Value.Substring(5, 1);
                                if (!Regex.IsMatch(FormOfMaterial_10, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                }
                                //11
                                string NatureOfContent_11 = field.Value.Substring(6, 1);
                                if (!Regex.IsMatch(NatureOfContent_11, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                }
                                //12-17
                                string Code12_17 = field.Value.Substring(7, 6);
                                // Offsets 7 to 12 are checked together. On failure offset 7 gets
                                // "|" and offsets 8 to 12 become blanks.
                                if (!Regex.IsMatch(Code12_17, "^[\\sabcdefghikrsz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 8, 5, new string(' ', 5));
                                }
                                //18-19
                                string VersionAndType_18_19 = field.Value.Substring(13, 2);
                                // Offsets 13-14 are checked per character. On failure offset 13
                                // gets "|" and offset 14 a blank.
                                if (!Regex.IsMatch(VersionAndType_18_19, "^[\\sabcdefghijklmnoprstz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 13, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 14, 1, new string(' ', 1));
                                }
                                //20
                                field.Value = Util.ReplaceAt(field.Value, 15, 1, " ");
                                //21
                                string LiterarTextForSoudRecording_21 = field.Value.Substring(16, 1);
                                if (!Regex.IsMatch(LiterarTextForSoudRecording_21, "^[\\sabcnu|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 16, 1, "|");
                                }
                                //22
                                field.Value = Util.ReplaceAt(field.Value, 17, 1, " ");
                            }
                            else if (TypeOfRecord == "s")
                            {
                                //06
                                string ContinuingResourceStatus_06 = field.Value.Substring(1, 1);
                                // For code s each single offset is checked, except that offsets 3
                                // and 13-15 are blanked. Offsets 8-10 are checked as one run and
                                // reset to three bars on failure.
                                if (!Regex.IsMatch(ContinuingResourceStatus_06, "^[\\sabcdefghijkmqstuvwz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                }
                                //07
                                string TypeOfContinuingResource_07 = field.Value.Substring(2, 1);
                                // Offset 2 accepts only "n", "r", "u", "x" or "|", so a blank is
                                // replaced.
                                if (!Regex.IsMatch(TypeOfContinuingResource_07, "^[nrux|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, "|");
                                }
                                //08
                                field.Value = Util.ReplaceAt(field.Value, 3, 1, " ");
                                //09
                                string FormOfOriginalItem_09 = field.Value.Substring(4, 1);
                                if (!Regex.IsMatch(FormOfOriginalItem_09, "^[\\sdlmnpw|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                }
                                //10
                                string FormOfMaterial_10 = field.Value.Substring(5, 1);
                                if (!Regex.IsMatch(FormOfMaterial_10, "^[\\sabcdefoqs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                }
                                //11
                                string NatureOfContent_11 = field.Value.Substring(6, 1);
                                if (!Regex.IsMatch(NatureOfContent_11, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                }
                                //12-14
                                string NatureOfEntity_12_14 = field.Value.Substring(7, 1);
                                // Offsets 7 and 8-10 share one character set. Offset 7 is checked
                                // alone, and 8-10 are checked as a run that is reset to "|||".
                                if (!Regex.IsMatch(NatureOfEntity_12_14, "^[\\sabcdefghiklmnopqrstuvwyz56|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                }
                                //13-15
                                string NatureOfContents_13_15 = field.Value.Substring(8, 3);
                                if (!Regex.IsMatch(NatureOfContents_13_15, "^[\\sabcdefghiklmnopqrstuvwyz56|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 8, 3, new string('|', 3));
                                }
                                //17
                                string GovtsPubsIndicator_17 = field.Value.Substring(11, 1);
                                if (!Regex.IsMatch(GovtsPubsIndicator_17, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                }
                                //18
                                string Conference_18 = field.Value.Substring(12, 1);
                                if (!Regex.IsMatch(Conference_18, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                }
                                //19-21
                                field.Value = Util.ReplaceAt(field.Value, 13, 3, new string(' ', 3));
                                //22
                                string OriginalAlphabet_22 = field.Value.Substring(16, 1);
                                if (!Regex.IsMatch(OriginalAlphabet_22, "^[\\sabcdefghijkluz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 16, 1, "|");
                                }
                                field.Value = Util.ReplaceAt(field.Value, 13, 3, new string(' ', 3));
                                //23
                                string FormOfEntry_23 = field.Value.Substring(17, 1);
                                // Offset 17 accepts "0", "1", "2" or "|".
                                if (!Regex.IsMatch(FormOfEntry_23, "^[012|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 17, 1, "|");
                                }
                            }
                            else if(TypeOfRecord == "g" || TypeOfRecord == "k" || TypeOfRecord == "o" || TypeOfRecord == "r")
                            {
                                //06-08
                                string Code06_08 = "";
                                // Builds an alternation tail "|001|002|...|999". Prefixed with
                                // "000", it lets the regex accept any three-digit number.
                                for (int i = 1; i <= 999; i++)
                                {
                                    Code06_08 += "|" + String.Format("{0:000}", i);
                                }
                                string TypeOfVisualMaterial_06_08 = field.Value.Substring(1, 3);
                                // With "nnn", "---" and "|||" added as alternatives, "045" passes,
                                // while "4 5" or "abc" fails and the run becomes "|||".
                                if (!Regex.IsMatch(TypeOfVisualMaterial_06_08, "^(000" + Code06_08 + "|nnn|---|\\|\\|\\|)+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 1, 3, new string('|', 3));
                                }
                                //09                                
                                field.Value = Util.ReplaceAt(field.Value, 4, 1, " ");
                                //10
                                string FormOfMaterial_10 = field.Value.Substring(5, 1);
                                if (!Regex.IsMatch(FormOfMaterial_10, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                }
                                //11-15
                                field.Value = Util.ReplaceAt(field.Value, 6, 5, new string(' ', 5));
                                //16
                                string GovtsPubsIndicator_16 = field.Value.Substring(11, 1);
                                // The set for this branch also contains "n", which the same offset
                                // in the other branches does not allow.
                                if (!Regex.IsMatch(GovtsPubsIndicator_16, "^[\\sacfilmnosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                }
                                //17
                                string NatureOfContent_17 = field.Value.Substring(12, 1);
                                if (!Regex.IsMatch(NatureOfContent_17, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                }
                                //18-20
                                field.Value = Util.ReplaceAt(field.Value, 13, 3, new string(' ', 3));
                                //21
                                string TimePeriodOfContent_21 = field.Value.Substring(16, 1);
                                // Offsets 16 and 17 have no blank in their sets, so padding spaces
                                // turn into "|".
                                if (!Regex.IsMatch(TimePeriodOfContent_21, "^[abcdfgiklmnopqrstvwz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 16, 1, "|");
                                }
                                //22
                                string DatesOfContent_22 = field.Value.Substring(17, 1);
                                if (!Regex.IsMatch(DatesOfContent_22, "^[aclnuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 17, 1, "|");
                                }
                            }
                            #endregion
                            break;
                        case "007":
                            #region Code 007
                            // A 007 is repaired only when it is non-blank. Unlike 006 and 008, no
                            // "#" to space conversion happens here. A "#" at any checked position
                            // therefore fails and becomes "|", unless that position is forced to
                            // blank.
                            if (!String.IsNullOrEmpty(field.Value.Trim()))
                            {
                                // The category letter at offset 0 selects the block. The length
                                // set for that category in the first pass keeps every Substring
                                // below in range.
                                string CategoryOfMaterial_0 = field.Value.Substring(0, 1);
                                if (CategoryOfMaterial_0 == "a")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // In every block that reads past offset 1, offset 2 is forced
                                    // to a blank right after the offset 1 check.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[dgjkqrsuyz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    // Only "a", "c" and "|" are allowed at offset 3, so a padding
                                    // blank becomes "|".
                                    if (!Regex.IsMatch(Color_03, "^[ac|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string Dimensions_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(Dimensions_04, "^[abcdefgijlnpqrstuvwyz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[fnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06
                                    string PrimarySupportMaterial_06 = field.Value.Substring(6, 1);
                                    if (!Regex.IsMatch(PrimarySupportMaterial_06, "^[abcduz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                    }
                                    //07
                                    string PositiveNegativeAspect_07 = field.Value.Substring(7, 1);
                                    if (!Regex.IsMatch(PositiveNegativeAspect_07, "^[abmn|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    }
                                }
                                else if (CategoryOfMaterial_0 == "c")
                                {
                                    // Builds the 001 to 999 alternation before any check in this
                                    // block. It is used only for offsets 6-8, which accept 000 to
                                    // 999, "mmm", "nnn", "---" or "|||".
                                    string Code03_05 = "";
                                    for (int i = 1; i <= 999; i++)
                                    {
                                        Code03_05 += "|" + String.Format("{0:000}", i);
                                    }
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category c was sized to 14 characters, and its checks run
                                    // through offset 13.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[abcdefhjkmoruz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[abcgmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string Dimensions_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(Dimensions_04, "^[aegijnouvz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    // Offset 5 allows a blank, unlike the other checked positions
                                    // in this block.
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[\\sau|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06-08
                                   string PrimarySupportMaterial_06_08 = field.Value.Substring(6, 3);
                                    if (!Regex.IsMatch(PrimarySupportMaterial_06_08, "^(000" + Code03_05 + "|mmm|nnn|---|\\|\\|\\|)+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 3, new string('|', 3));
                                    }
                                    //10
                                    string PrimaryEmulsionCode_10 = field.Value.Substring(9, 1);
                                    if (!Regex.IsMatch(PrimaryEmulsionCode_10, "^[amu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 9, 1, "|");
                                    }
                                    //11
                                    string PrimarySupportMaterial_11 = field.Value.Substring(10, 1);
                                    if (!Regex.IsMatch(PrimarySupportMaterial_11, "^[anpu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 10, 1, "|");
                                    }
                                    //12
                                    string SecondarySupportMaterial_12 = field.Value.Substring(11, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_12, "^[abcdmnu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                    }
                                    //13
                                    string SecondaryEmulsionCode_13 = field.Value.Substring(12, 1);
                                    if (!Regex.IsMatch(SecondaryEmulsionCode_13, "^[abdmu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                    }
                                    //14
                                    string AlphanumericOverlay_14 = field.Value.Substring(13, 1);
                                    if (!Regex.IsMatch(AlphanumericOverlay_14, "^[anpru|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 13, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "d")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category d stops at offset 5, which matches its
                                    // six-character size.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[abceuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[ac|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string Dimensions_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(Dimensions_04, "^[abcdefgilnpuvwz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[fnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "f")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category f reads through offset 9. Offset 2 is blanked, and
                                    // the runs at 3-4 and 6-8 are reset as a whole on failure.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[abcduz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02                                
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03-04
                                    string TypeOfReductionAndDetailReductionRatio_03_04 = field.Value.Substring(3, 2);
                                    // Offsets 3-4 are checked per character and reset to "||" on
                                    // failure.
                                    if (!Regex.IsMatch(TypeOfReductionAndDetailReductionRatio_03_04, "^[\\sabcdemnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 2, "||");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[abmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06-08
                                    string PositiveNegativeAspect_06_08 = field.Value.Substring(6, 3);
                                    // Offsets 6-8 are checked per character and reset to "|||" on
                                    // failure.
                                    if (!Regex.IsMatch(PositiveNegativeAspect_06_08, "^[\\sabcdefghijklnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 3, "|||");
                                    }
                                    //10
                                    string EmulsionStockCode_10 = field.Value.Substring(9, 1);
                                    if (!Regex.IsMatch(EmulsionStockCode_10, "^[abnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 9, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "g")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category g reads through offset 8. Offsets 5, 6 and 8 allow
                                    // blanks; offsets 1, 3, 4 and 7 do not.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[cdfostuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[abchmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string PrimarySupportMaterial_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(PrimarySupportMaterial_04, "^[dejkmouz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[\\sabu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06
                                    string ProductionTechniqueDetails_06 = field.Value.Substring(6, 1);
                                    if (!Regex.IsMatch(ProductionTechniqueDetails_06, "^[\\sabcdefghiuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                    }
                                    //07
                                    string Format_07 = field.Value.Substring(7, 1);
                                    if (!Regex.IsMatch(Format_07, "^[abcdefgjkstvwxyuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    }
                                    //08
                                    string PresenceOfSoundTrack_08 = field.Value.Substring(8, 1);
                                    if (!Regex.IsMatch(PresenceOfSoundTrack_08, "^[\\scdehjkmuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 8, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "h")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category h reads through offset 12. Its run at offsets 6-8
                                    // is numeric.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[abcdefghjuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[abmu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string BaseOfEmulsion_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(BaseOfEmulsion_04, "^[adfghlmopuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[abcdeuv|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06-08
                                    string SizeDiameter_06_08 = field.Value.Substring(6, 3);
                                    // Offsets 6-8 accept digits, "-" and "|" in any mix. For
                                    // example, "35-" passes, while "3 5" fails and becomes "|||".
                                    if (!Regex.IsMatch(SizeDiameter_06_08, "^[0-9\\-|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 3, new string('|', 3));
                                    }
                                    //10
                                    string GeneralPolarity_10 = field.Value.Substring(9, 1);
                                    if (!Regex.IsMatch(GeneralPolarity_10, "^[bcmuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 9, 1, "|");
                                    }
                                    //11
                                    string BWSignalCoverage_11 = field.Value.Substring(10, 1);
                                    if (!Regex.IsMatch(BWSignalCoverage_11, "^[abcmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 10, 1, "|");
                                    }
                                    //12
                                    string ColorSignalCoverage_12 = field.Value.Substring(11, 1);
                                    if (!Regex.IsMatch(ColorSignalCoverage_12, "^[abcmu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                    }
                                    //13
                                    string SoundOnMediumOrSeparate_13 = field.Value.Substring(12, 1);
                                    if (!Regex.IsMatch(SoundOnMediumOrSeparate_13, "^[acdimnprtuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "k")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category k checks offsets 1, 3, 4 and 5 and blanks offset 2.
                                    // Its size of 6 covers offset 5.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[acdefghijklnopqrsuvz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[abchmuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string Details_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(Details_04, "^[abcdefghilmnopqrstuvwz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondaryDetails_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondaryDetails_05, "^[abcdefghilmnopqrstuvwz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "m")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category m is the longest: single checks run through offset
                                    // 16, then one six-character run at 17-22.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[cforuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[bchmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string BaseOfFilm_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(BaseOfFilm_04, "^[abcdefuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string PrimaryEmulsion_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(PrimaryEmulsion_05, "^[\\sabu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06
                                    string PrimarySupportMaterial_06 = field.Value.Substring(6, 1);
                                    if (!Regex.IsMatch(PrimarySupportMaterial_06, "^[\\sabcdefghiuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                    }
                                    //07
                                    string SecondarySupportMaterial_07 = field.Value.Substring(7, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_07, "^[abcdefguz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    }
                                    //08
                                    string SecondaryEmulsion_08 = field.Value.Substring(8, 1);
                                    if (!Regex.IsMatch(SecondaryEmulsion_08, "^[kmnqsuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 8, 1, "|");
                                    }
                                    //09
                                    string MixedCaliberIndicator_09 = field.Value.Substring(9, 1);
                                    if (!Regex.IsMatch(MixedCaliberIndicator_09, "^[abcdefgnz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 9, 1, "|");
                                    }
                                    //10
                                    string BaseFilmMaterialCode_10 = field.Value.Substring(10, 1);
                                    if (!Regex.IsMatch(BaseFilmMaterialCode_10, "^[abnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 10, 1, "|");
                                    }
                                    //11
                                    string WidthCode_11 = field.Value.Substring(11, 1);
                                    if (!Regex.IsMatch(WidthCode_11, "^[deoruz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                    }
                                    //12
                                    string WhichTrackDetailsFound_12 = field.Value.Substring(12, 1);
                                    if (!Regex.IsMatch(WhichTrackDetailsFound_12, "^[acdimnprtuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                    }
                                    //13
                                    string TypeOfAccompanyingMaterial_13 = field.Value.Substring(13, 1);
                                    if (!Regex.IsMatch(TypeOfAccompanyingMaterial_13, "^[abcdefghijklmnpqrstuvz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 13, 1, "|");
                                    }
                                    //14
                                    string PhotographicUseCode_14 = field.Value.Substring(14, 1);
                                    if (!Regex.IsMatch(PhotographicUseCode_14, "^[abcdnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 14, 1, "|");
                                    }
                                    //15
                                    string Retentionlevel_15 = field.Value.Substring(15, 1);
                                    if (!Regex.IsMatch(Retentionlevel_15, "^[abcdefghklm|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 15, 1, "|");
                                    }
                                    //16
                                    string FadingCharacter_16 = field.Value.Substring(16, 1);
                                    if (!Regex.IsMatch(FadingCharacter_16, "^[cinu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 16, 1, "|");
                                    }
                                    //17-22
                                    string AspectRatio_17_22 = field.Value.Substring(17, 6);
                                    // Offsets 17-22 follow the same rule of digits, hyphen and
                                    // bar. This is the highest offset read for any 007, which is
                                    // why category m is sized to 23.
                                    if (!Regex.IsMatch(AspectRatio_17_22, "^[0-9\\-|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 17, 6, new string('|',6));
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "o")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Categories o and q accept only "u" or "|" at offset 1.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[u|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "q")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[u|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "r")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category r applies the same one-code rule at offset 1 but
                                    // continues through offset 10.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[u|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Dimensions_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Dimensions_03, "^[abcnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string SecondarySupportMaterial_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_04, "^[abcnu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string PrimarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    // Offset 5 accepts any single digit as well as "n", "u" and
                                    // "|".
                                    if (!Regex.IsMatch(PrimarySupportMaterial_05, "^[0123456789nu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06
                                    string PhysicalCondition_06 = field.Value.Substring(6, 1);
                                    if (!Regex.IsMatch(PhysicalCondition_06, "^[abcdefghinuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                    }
                                    //07
                                    string EdgeCode_07 = field.Value.Substring(7, 1);
                                    if (!Regex.IsMatch(EdgeCode_07, "^[abcmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    }
                                    //08
                                    string GenerationCode_08 = field.Value.Substring(8, 1);
                                    if (!Regex.IsMatch(GenerationCode_08, "^[abuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 8, 1, "|");
                                    }
                                    //09-10
                                    string Laminations_09_10 = field.Value.Substring(9, 2);
                                    // Offsets 9-10 are matched as a pair from a fixed list, and
                                    // "||" is written on failure. A pair of blanks is not in the
                                    // list, so it is replaced too.
                                    if (!Regex.IsMatch(Laminations_09_10, "^(aa|da|db|dc|dd|de|df|dv|dz|ga|gb|gc|gd|ge|gf|gg|gu|gz|ja|jb|jc|jv|jz|ma|mb|mm|nn|pa|pb|pc|pd|pe|pz|ra|rb|rc|rd|sa|ta|uu|zz|\\|\\|)+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 9, 2, "||");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "s")
                                {
                                    //01
                                    string SoundCaptureAndStorageTechnique_01 = field.Value.Substring(1, 1);
                                    // Category s reads through offset 13. No checked position in
                                    // this block accepts a blank.
                                    if (!Regex.IsMatch(SoundCaptureAndStorageTechnique_01, "^[degiqstuwz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string SpeedConfiguration_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(SpeedConfiguration_03, "^[abcdefhiklmnopruz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string GroveWidth_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(GroveWidth_04, "^[mqsuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string DimensionsOfCylinder_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(DimensionsOfCylinder_05, "^[mnsuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06
                                    string TapeConfiguration_06 = field.Value.Substring(6, 1);
                                    if (!Regex.IsMatch(TapeConfiguration_06, "^[abcdefgjnosuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                    }
                                    //07
                                    string KindOfDisc_07 = field.Value.Substring(7, 1);
                                    if (!Regex.IsMatch(KindOfDisc_07, "^[lmnopuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    }
                                    //08
                                    string KindOfMaterial_08 = field.Value.Substring(8, 1);
                                    if (!Regex.IsMatch(KindOfMaterial_08, "^[abcdefnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 8, 1, "|");
                                    }
                                    //09
                                    string Kindofcuttnig_09 = field.Value.Substring(9, 1);
                                    if (!Regex.IsMatch(Kindofcuttnig_09, "^[abdimnrstuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 9, 1, "|");
                                    }
                                    //10
                                    string SpeaceBetweenGrooves_10 = field.Value.Substring(10, 1);
                                    if (!Regex.IsMatch(SpeaceBetweenGrooves_10, "^[abcgilmprswuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 10, 1, "|");
                                    }
                                    //11
                                    string TapeWidthInch_11 = field.Value.Substring(11, 1);
                                    if (!Regex.IsMatch(TapeWidthInch_11, "^[hlnu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 11, 1, "|");
                                    }
                                    //12
                                    string TapeThickness_12 = field.Value.Substring(12, 1);
                                    if (!Regex.IsMatch(TapeThickness_12, "^[abcdefghnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 12, 1, "|");
                                    }
                                    //13
                                    string TrackConfiguration_13 = field.Value.Substring(13, 1);
                                    if (!Regex.IsMatch(TrackConfiguration_13, "^[abcdeuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 13, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "t")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category t checks only offset 1, which matches its
                                    // two-character size.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[abcduz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "v")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category v reads through offset 8. Offsets 5 and 6 allow
                                    // blanks.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[cdfruz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                    //02
                                    field.Value = Util.ReplaceAt(field.Value, 2, 1, " ");
                                    //03
                                    string Color_03 = field.Value.Substring(3, 1);
                                    if (!Regex.IsMatch(Color_03, "^[abcmnuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 3, 1, "|");
                                    }
                                    //04
                                    string Dimensions_04 = field.Value.Substring(4, 1);
                                    if (!Regex.IsMatch(Dimensions_04, "^[abcdefghijkmopqsuvz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 4, 1, "|");
                                    }
                                    //05
                                    string SecondarySupportMaterial_05 = field.Value.Substring(5, 1);
                                    if (!Regex.IsMatch(SecondarySupportMaterial_05, "^[\\sabu|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 5, 1, "|");
                                    }
                                    //06
                                    string PrimarySupportMaterial_06 = field.Value.Substring(6, 1);
                                    if (!Regex.IsMatch(PrimarySupportMaterial_06, "^[\\sabcdefghiuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                                    }
                                    //07
                                    string VideocartridgeTypeStockBrand_07 = field.Value.Substring(7, 1);
                                    if (!Regex.IsMatch(VideocartridgeTypeStockBrand_07, "^[amopqruz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 7, 1, "|");
                                    }
                                    //08
                                    string VideoRecordingFormat_08 = field.Value.Substring(8, 1);
                                    if (!Regex.IsMatch(VideoRecordingFormat_08, "^[kmnqsuz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 8, 1, "|");
                                    }
                                }
                                else if(CategoryOfMaterial_0 == "z")
                                {
                                    //01
                                    string SpecificMaterialDesignation_01 = field.Value.Substring(1, 1);
                                    // Category z has a single coded position, at offset 1.
                                    if (!Regex.IsMatch(SpecificMaterialDesignation_01, "^[muz|]+$"))
                                    {
                                        field.Value = Util.ReplaceAt(field.Value, 1, 1, "|");
                                    }
                                }
                            }
                            #endregion
                            break;
                        case "008":
                            #region Code 008
                            // As with 006, every "#" becomes a space across all 40 characters
                            // before checking.
                            field.Value = field.Value.Replace("#", " ");
                            string DateEnteredOnFile_00_05 = field.Value.Substring(0, 6);
                            // Offsets 0-5 must all be digits. If not, they are replaced with the
                            // current local date as two-digit year, month and day, so a blank or
                            // partly typed date is discarded whole rather than patched.
                            if (!Regex.IsMatch(DateEnteredOnFile_00_05, "^[0-9]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 0, 6, String.Format("{0:yyMMdd}", DateTime.Now));
                            }
                            string DateType_06 = field.Value.Substring(6, 1);
                            // Offset 6 has no blank in its set, so a padded space becomes "|".
                            if (!Regex.IsMatch(DateType_06, "^[bcdeikmnpqrstu|]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 6, 1, "|");
                            }
                            string Date1_07_10 = field.Value.Substring(7, 4);
                            // Each four-character date run accepts digits, "u", blanks and "|" in
                            // any mix. For example, "19uu" passes, while "19x5" fails and becomes
                            // "||||".
                            if (!Regex.IsMatch(Date1_07_10, "^[\\s0-9u|]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 7, 4, new string('|', 4));
                            }
                            string Date2_11_14 = field.Value.Substring(11, 4);
                            if (!Regex.IsMatch(Date2_11_14, "^[\\s0-9u|]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 11, 4, new string('|', 4));
                            }
                            string PlaceOfPublication_15_17 = field.Value.Substring(15, 3);
                            // Offsets 15-17 accept only lowercase ASCII letters and whitespace.
                            // The bar is not allowed here, and a failure blanks the run instead.
                            if (!Regex.IsMatch(PlaceOfPublication_15_17, "^[a-z\\s]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 15, 3, new string(' ', 3));
                            }
                            // From here the checks on offsets 18-34 depend on the record-type
                            // code. Each block follows the matching 006 block with offsets raised
                            // by 17, so 006 offset 1 corresponds to 008 offset 18. The ifs are
                            // separate, but the code is a single string, so at most one block
                            // runs; with no match, offsets 18-34 keep their text.
                            if (TypeOfRecord == "a" || TypeOfRecord == "t")
                            {
                                //18-21
                                string IllustrationsCode_18_21 = field.Value.Substring(18, 4);
                                // A failed run writes "|" at offset 18 and blanks at 19-21.
                                if (!Regex.IsMatch(IllustrationsCode_18_21, "^[\\sabcdefghijklmop|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 18, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 19, 3, new string(' ', 3));
                                }
                                //23
                                string TargetAudienceCode_22 = field.Value.Substring(22, 1);
                                // Offsets 22 and 23 are single checks. The run at 24-27 is
                                // repaired like the run at 18-21: one bar followed by blanks.
                                if (!Regex.IsMatch(TargetAudienceCode_22, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 22, 1, "|");
                                }
                                //24
                                string FormOfItemCode_23 = field.Value.Substring(23, 1);
                                if (!Regex.IsMatch(FormOfItemCode_23, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 23, 1, "|");
                                }
                                //25-28
                                string NatureOfContentCode_24_27 = field.Value.Substring(24, 4);
                                if (!Regex.IsMatch(NatureOfContentCode_24_27, "^[\\sabcdefgijklmnopqrstuvwyz256|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 24, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 25, 3, new string(' ', 3));
                                }
                                //29
                                string GovtPublicationCode_28 = field.Value.Substring(28, 1);
                                // Offsets 28 to 31 use the same sets as 006 offsets 11 to 14.
                                if (!Regex.IsMatch(GovtPublicationCode_28, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 28, 1, "|");
                                }
                                //30
                                string ConferencePublicationCode_29 = field.Value.Substring(29, 1);
                                if (!Regex.IsMatch(ConferencePublicationCode_29, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 29, 1, "|");
                                }
                                //31
                                string FestschrifCode_30 = field.Value.Substring(30, 1);
                                if (!Regex.IsMatch(FestschrifCode_30, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 30, 1, "|");
                                }
                                //32
                                string IndexCode_31 = field.Value.Substring(31, 1);
                                if (!Regex.IsMatch(IndexCode_31, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 31, 1, "|");
                                }
                                //33
                                field.Value = Util.ReplaceAt(field.Value, 32, 1, " ");
                                //34
                                string LiteraryFormCode_33 = field.Value.Substring(33, 1);
                                if (!Regex.IsMatch(LiteraryFormCode_33, "^[01defhijmpsu|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 33, 1, "|");
                                }
                                //35
                                string BiographyCode_34 = field.Value.Substring(34, 1);
                                if (!Regex.IsMatch(BiographyCode_34, "^[\\sabcd|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 34, 1, "|");
                                }
                            }
                            // For code m, offsets 18-21, 24-25, 27 and 29-34 are blanked without
                            // checks. Only offsets 22, 23, 26 and 28 are validated.
                            if (TypeOfRecord == "m")
                            {
                                //18-21
                                field.Value = Util.ReplaceAt(field.Value, 18, 4, new string(' ', 4));
                                //23
                                string TargetAudienceCode_22 = field.Value.Substring(22, 1);
                                if (!Regex.IsMatch(TargetAudienceCode_22, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 22, 1, "|");
                                }
                                //24
                                string FormOfItemCode_23 = field.Value.Substring(23, 1);
                                if (!Regex.IsMatch(FormOfItemCode_23, "^[\\soq|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 23, 1, "|");
                                }
                                //25-26
                                field.Value = Util.ReplaceAt(field.Value, 24, 2, new string(' ', 2));
                                //27
                                string TypeOfComputerFileCode_26 = field.Value.Substring(26, 1);
                                // Offset 26 has no blank in its set.
                                if (!Regex.IsMatch(TypeOfComputerFileCode_26, "^[abcdefghijmuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 26, 1, "|");
                                }
                                //28
                                field.Value = Util.ReplaceAt(field.Value, 27, 1, new string(' ', 1));
                                //29
                                string GovtPublicationCode_28 = field.Value.Substring(28, 1);
                                if (!Regex.IsMatch(GovtPublicationCode_28, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 28, 1, "|");
                                }
                                //30-35
                                field.Value = Util.ReplaceAt(field.Value, 29, 6, new string(' ', 6));
                            }
                            // For e and f, offsets 18-21 are reset to four bars on failure and
                            // offsets 33-34 to two blanks. Offsets 24, 26-27, 30 and 32 are
                            // blanked.
                            if (TypeOfRecord == "e" || TypeOfRecord == "f")
                            {
                                //18-21
                                string ReliefCodes_18_21 = field.Value.Substring(18, 4);
                                if (!Regex.IsMatch(ReliefCodes_18_21, "^[\\sabcdefgijkmz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 18, 4, new string('|', 4));
                                }
                                //22-23
                                string DateOfConstructionCode_22_23 = field.Value.Substring(22, 2);
                                // Offsets 22-23 are checked against the same pair list as 006
                                // offsets 5-6.
                                if (!Regex.IsMatch(DateOfConstructionCode_22_23, "^(\\s\\s|aa|ab|ac|ad|ae|af|ag|am|an|ap|au|az|ba|bb|bc|bd|be|bf|bg|bh|bi|bj|bk|bl|bo|br|bs|bu|bz|ca|cb|cc|ce|cp|cu|cz|da|db|dc|dd|de|df|dg|dh|dl|zz|\\|\\|)+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 22, 2, new string('|', 2));
                                }
                                //25
                                field.Value = Util.ReplaceAt(field.Value, 24, 1, " ");
                                //26
                                string ReliefCodes_25 = field.Value.Substring(25, 1);
                                if (!Regex.IsMatch(ReliefCodes_25, "^[abcdefguz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 25, 1, "|");
                                }
                                //27-28
                                field.Value = Util.ReplaceAt(field.Value, 26, 2, new string(' ', 2));
                                //29
                                string GovtPublicationCode_28 = field.Value.Substring(28, 1);
                                if (!Regex.IsMatch(GovtPublicationCode_28, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 28, 1, "|");
                                }
                                //30
                                string FormOfItemCode_29 = field.Value.Substring(29, 1);
                                if (!Regex.IsMatch(FormOfItemCode_29, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 29, 1, "|");
                                }
                                //31
                                field.Value = Util.ReplaceAt(field.Value, 30, 1, " ");
                                //32
                                string BaseOfDiagram_31 = field.Value.Substring(31, 1);
                                if (!Regex.IsMatch(BaseOfDiagram_31, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 31, 1, "|");
                                }
                                //33
                                field.Value = Util.ReplaceAt(field.Value, 32, 1, " ");
                                //34-35
                                string ProjectionCodes_33_34 = field.Value.Substring(33, 2);
                                if (!Regex.IsMatch(ProjectionCodes_33_34, "^[\\sejklnoprz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 33, 2, new string(' ', 2));
                                }
                            }
                            // For p only offset 23 is validated. Offsets 18-22 and 24-34 are
                            // blanked.
                            if (TypeOfRecord == "p")
                            {
                                //18-22
                                field.Value = Util.ReplaceAt(field.Value, 18, 5, new string(' ', 5));
                                //24
                                string FormOfComponentCode_23 = field.Value.Substring(23, 1);
                                if (!Regex.IsMatch(FormOfComponentCode_23, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 23, 1, "|");
                                }
                                //25-35
                                field.Value = Util.ReplaceAt(field.Value, 24, 11, new string(' ', 11));
                            }
                            if (TypeOfRecord == "c" || TypeOfRecord == "d" || TypeOfRecord == "i" || TypeOfRecord == "j")
                            {
                                //18-19
                                string MusicalCompositionMedia_18_19 = field.Value.Substring(18, 2);
                                // Offsets 18-19 are checked as a pair against the code list also
                                // used at 006 offsets 1-2. A blank pair is not listed and becomes
                                // "||".
                                if (!Regex.IsMatch(MusicalCompositionMedia_18_19, "^(an|bd|bg|bl|bt|ca|cb|cc|cg|ch|cl|cn|co|cp|cr|cs|ct|cy|cz|df|dv|fg|fl|fm|ft|gm|hy|jz|mc|md|mi|mo|mp|mr|ms|mu|mz|nc|nn|op|or|ov|pg|pm|po|pp|pr|ps|pt|pv|rc|rd|rg|ri|rp|rq|sd|sg|sn|sp|st|su|sy|tc|tl|ts|uu|vi|vr|wz|za|zz|\\|\\|)+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 18, 2, new string('|', 2));
                                }
                                //21
                                string ShadingCode_20 = field.Value.Substring(20, 1);
                                if (!Regex.IsMatch(ShadingCode_20, "^[abcdeghijklmnuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 20, 1, "|");
                                }
                                //22
                                string LenguageUsedOnContentNotes_21 = field.Value.Substring(21, 1);
                                if (!Regex.IsMatch(LenguageUsedOnContentNotes_21, "^[\\sdefnu|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 21, 1, "|");
                                }
                                //23
                                string FormOfMaterialCode_22 = field.Value.Substring(22, 1);
                                if (!Regex.IsMatch(FormOfMaterialCode_22, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 22, 1, "|");
                                }
                                //24
                                string NatureOfContentsCode_23 = field.Value.Substring(23, 1);
                                if (!Regex.IsMatch(NatureOfContentsCode_23, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 23, 1, "|");
                                }
                                //25-30
                                string MusicParaNonMusicCode_24_29 = field.Value.Substring(24, 6);
                                if (!Regex.IsMatch(MusicParaNonMusicCode_24_29, "^[\\sabcdefghikrsz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 24, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 25, 5, new string(' ', 5));
                                }
                                //31-32
                                string VersionOrInstrumentTypeCode_30_31 = field.Value.Substring(30, 2);
                                if (!Regex.IsMatch(VersionOrInstrumentTypeCode_30_31, "^[\\sabcdefghijklmnoprstz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 30, 1, "|");
                                    field.Value = Util.ReplaceAt(field.Value, 31, 1, new string(' ', 1));
                                }
                                //33
                                field.Value = Util.ReplaceAt(field.Value, 32, 1, " ");
                                //34
                                string LiteraryTextCode_33 = field.Value.Substring(33, 1);
                                if (!Regex.IsMatch(LiteraryTextCode_33, "^[\\sabcnu|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 33, 1, "|");
                                }
                                //35
                                field.Value = Util.ReplaceAt(field.Value, 34, 1, " ");
                            }
                            // For code s, offsets 20 and 30-32 are blanked. Offsets 25-27 are
                            // checked as one run and reset to "|||".
                            if (TypeOfRecord == "s")
                            {
                                //18
                                string FrequencyCode_18 = field.Value.Substring(18, 1);
                                if (!Regex.IsMatch(FrequencyCode_18, "^[\\sabcdefghijkmqstuvwz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 18, 1, "|");
                                }
                                //19
                                string RegularityCode_19 = field.Value.Substring(19, 1);
                                if (!Regex.IsMatch(RegularityCode_19, "^[nrux|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 19, 1, "|");
                                }
                                //20
                                field.Value = Util.ReplaceAt(field.Value, 20, 1, " ");
                                //21
                                string FormOfOriginalItemCode_21 = field.Value.Substring(21, 1);
                                if (!Regex.IsMatch(FormOfOriginalItemCode_21, "^[\\sdlmnpw|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 21, 1, "|");
                                }
                                //22
                                string FormOfMaterialCode_22 = field.Value.Substring(22, 1);
                                if (!Regex.IsMatch(FormOfMaterialCode_22, "^[\\sabcdefoqs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 22, 1, "|");
                                }
                                //23
                                string NatureOfContentsCode_23 = field.Value.Substring(23, 1);
                                if (!Regex.IsMatch(NatureOfContentsCode_23, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 23, 1, "|");
                                }
                                //24
                                string NatureOfEntityCode_24_26 = field.Value.Substring(24, 1);
                                if (!Regex.IsMatch(NatureOfEntityCode_24_26, "^[\\sabcdefghiklmnopqrstuvwyz56|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 24, 1, "|");
                                }
                                //25-27
                                string NatureOfContentsCode_25_27 = field.Value.Substring(25, 3);
                                if (!Regex.IsMatch(NatureOfContentsCode_25_27, "^[\\sabcdefghiklmnopqrstuvwyz56|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 25, 3, new string('|', 3));
                                }
                                //29
                                string GovtPublicationCode_28 = field.Value.Substring(28, 1);
                                if (!Regex.IsMatch(GovtPublicationCode_28, "^[\\sacfilmosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 28, 1, "|");
                                }
                                //30
                                string ConferencePublicationCode_29 = field.Value.Substring(29, 1);
                                if (!Regex.IsMatch(ConferencePublicationCode_29, "^[01|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 29, 1, "|");
                                }
                                //31-33
                                field.Value = Util.ReplaceAt(field.Value, 30, 3, new string(' ', 3));
                                //34
                                string OriginalAlphabet_33 = field.Value.Substring(33, 1);
                                if (!Regex.IsMatch(OriginalAlphabet_33, "^[\\sabcdefghijkluz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 33, 1, "|");
                                }
                                //35
                                string FormOfEntryCode_34 = field.Value.Substring(34, 1);
                                if (!Regex.IsMatch(FormOfEntryCode_34, "^[012|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 34, 1, "|");
                                }
                            }
                            // A similar numeric alternation is built for offsets 18-20. A value
                            // that matches none of its alternatives is reset to "|||".
                            if (TypeOfRecord == "g" || TypeOfRecord == "k" || TypeOfRecord == "o" || TypeOfRecord == "r")
                            {
                                //18-20
                                string TypeOfVisualMaterialCode_18_20 = "";
                                for (int i = 1; i <= 999; i++)
                                {
                                    TypeOfVisualMaterialCode_18_20 += "|" + String.Format("{0:000}", i);
                                }
                                string TypeOfVisualMaterialCode_18_20_Value = field.Value.Substring(18, 3);
                                if (!Regex.IsMatch(TypeOfVisualMaterialCode_18_20_Value, "^(000" + TypeOfVisualMaterialCode_18_20 + "|nnn|---|\\|\\|\\|])+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 18, 3, new string('|', 3));
                                }
                                //21
                                field.Value = Util.ReplaceAt(field.Value, 21, 1, " ");
                                //22
                                string FormOfMaterialCode_22 = field.Value.Substring(22, 1);
                                if (!Regex.IsMatch(FormOfMaterialCode_22, "^[\\sabcdefgj|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 22, 1, "|");
                                }
                                //23-27
                                field.Value = Util.ReplaceAt(field.Value, 23, 5, new string(' ', 5));
                                //29
                                string GovtpubCode_28 = field.Value.Substring(28, 1);
                                // Offset 28 allows "n" here, as the 006 visual-material block does
                                // at offset 11.
                                if (!Regex.IsMatch(GovtpubCode_28, "^[\\sacfilmnosuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 28, 1, "|");
                                }
                                //30
                                string NatureOfContent_29 = field.Value.Substring(29, 1);
                                if (!Regex.IsMatch(NatureOfContent_29, "^[\\sabcdfoqrs|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 29, 1, "|");
                                }
                                //31-33
                                field.Value = Util.ReplaceAt(field.Value, 30, 3, new string(' ', 3));
                                //34
                                string TimePeriodOfContent_33 = field.Value.Substring(33, 1);
                                if (!Regex.IsMatch(TimePeriodOfContent_33, "^[abcdfgiklmnopqrstvwz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 33, 1, "|");
                                }
                                //35
                                string DatesOfContent_34 = field.Value.Substring(34, 1);
                                if (!Regex.IsMatch(DatesOfContent_34, "^[aclnuz|]+$"))
                                {
                                    field.Value = Util.ReplaceAt(field.Value, 34, 1, "|");
                                }
                            }
                            // The checks from here run for every record type. Offsets 35-37 follow
                            // the same lowercase-or-blank rule as offsets 15-17.
                            string LanguageCode_35_37 = field.Value.Substring(35, 3);
                            if (!Regex.IsMatch(LanguageCode_35_37, "^[a-z\\s]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 35, 3, new string(' ', 3));
                            }
                            // Offsets 38 and 39 each accept a blank, "|" and a small letter set.
                            // Failures become "|".
                            string ModifiedRecordAndCataloguingSourceCode_39 = field.Value.Substring(38, 1);
                            if (!Regex.IsMatch(ModifiedRecordAndCataloguingSourceCode_39, "^[\\sdorsx|]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 38, 1, "|");
                            }
                            string CategoryOfMaterialCode_40 = field.Value.Substring(39, 1);
                            if (!Regex.IsMatch(CategoryOfMaterialCode_40, "^[\\scdu|]+$"))
                            {
                                field.Value = Util.ReplaceAt(field.Value, 39, 1, "|");
                            }
                            #endregion
                            break;
                    }
                }

                    // Repair the variable field indicators
                    foreach (var variableField in variableFields)
                    {
                        // Indicator repair for selected tags: an indicator outside its allowed set
                        // is replaced by a fixed default, usually "0". BuildVariableFieldLOC
                        // stores blank indicators as "#", which no digit class contains. So for
                        // every tag listed here, a blank checked indicator becomes the default; a
                        // 245 read with "#" and "#" leaves as "0" and "0". A multi-character
                        // indicator made only of allowed digits passes. Tags not listed keep their
                        // indicators, and a null indicator makes Regex.IsMatch throw.
                        switch (variableField.Tag)
                        {
                            //024
                            case "024": if (!Regex.IsMatch(variableField.Indicator1, "^[0123478]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //028
                            case "028": if (!Regex.IsMatch(variableField.Indicator1, "^[012345]+$")) { variableField.Indicator1 = "0"; }
                                        // For 028 both indicators are checked, each against its
                                        // own set.
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[0123]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //034
                            case "034": if (!Regex.IsMatch(variableField.Indicator1, "^[013]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //050
                            case "050": if (!Regex.IsMatch(variableField.Indicator2, "^[04]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //055
                            case "055": if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                // Tags such as 055, 130, 222 and 240 accept any single digit at
                                // the checked position, so only non-digits, "#" included, are
                                // replaced.
                                break;
                            //060
                            case "060": if (!Regex.IsMatch(variableField.Indicator2, "^[04]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //070
                            case "070": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //072
                            case "072": if (!Regex.IsMatch(variableField.Indicator2, "^[07]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //082
                            case "082": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //083
                            case "083": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //100
                            case "100": if (!Regex.IsMatch(variableField.Indicator1, "^[013]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //110
                            case "110": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //111
                            case "111": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //130
                            case "130": if (!Regex.IsMatch(variableField.Indicator1, "^[0123456789]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //210
                            case "210": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //222
                            case "222": if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //240
                            case "240": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //242
                            case "242": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //243
                            case "243": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //245
                            case "245": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //246
                            case "246": if (!Regex.IsMatch(variableField.Indicator1, "^[0123]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //247
                            case "247": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[01]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //264
                            case "264": if (!Regex.IsMatch(variableField.Indicator2, "^[01234]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //342
                            case "342": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[012345678]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //355
                            case "355": if (!Regex.IsMatch(variableField.Indicator1, "^[0123458]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //362
                            case "362": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //400
                            case "400": if (!Regex.IsMatch(variableField.Indicator1, "^[013]+$")) { variableField.Indicator1 = "0"; }
                                        // For 400, 410 and 411 the second indicator is forced to
                                        // "#", which the join loop then writes as a space in LOC
                                        // output.
                                        if (variableField.Indicator2 != "#"){ variableField.Indicator2 = "#"; }
                                break;
                            //410
                            case "410": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                        if (variableField.Indicator2 != "#") { variableField.Indicator2 = "#"; }
                                break;
                            //411
                            case "411": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                        if (variableField.Indicator2 != "#") { variableField.Indicator2 = "#"; }
                                break;
                            //440
                            case "440": if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //490
                            case "490": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //505
                            case "505": if (!Regex.IsMatch(variableField.Indicator1, "^[0128]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //510
                            case "510": if (!Regex.IsMatch(variableField.Indicator1, "^[01234]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //511
                            case "511": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //526
                            case "526": if (!Regex.IsMatch(variableField.Indicator1, "^[08]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //535
                            case "535": if (!Regex.IsMatch(variableField.Indicator1, "^[12]+$")) { variableField.Indicator1 = "1"; }
                                // 535 defaults to "1" instead of "0", because "0" is not in its
                                // allowed set.
                                break;
                            //600
                            case "600": if (!Regex.IsMatch(variableField.Indicator1, "^[013]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //610
                            case "610": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //611
                            case "611": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //630
                            case "630": if (!Regex.IsMatch(variableField.Indicator1, "^[0123456789]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //648
                            case "648": if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //650
                            case "650": if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //651
                            case "651": if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //655
                            case "655": if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //656
                            case "656": if (!Regex.IsMatch(variableField.Indicator2, "^[7]+$")) { variableField.Indicator2 = "7"; }
                                // 656 and 657 accept only "7" as second indicator, so any other
                                // value, blank included, becomes "7".
                                break;
                            //657
                            case "657": if (!Regex.IsMatch(variableField.Indicator2, "^[7]+$")) { variableField.Indicator2 = "7"; }
                                break;
                            //700
                            case "700": if (!Regex.IsMatch(variableField.Indicator1, "^[013]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //710
                            case "710": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //711
                            case "711": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //730
                            case "730": if (!Regex.IsMatch(variableField.Indicator1, "^[0123456789]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //740
                            case "740": if (!Regex.IsMatch(variableField.Indicator1, "^[0123456789]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //760
                            case "760": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //762
                            case "762": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //765
                            case "765": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //767
                            case "767": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //770
                            case "770": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //772
                            case "772": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //773
                            case "773": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //774
                            case "774": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //775
                            case "775": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //776
                            case "776": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //777
                            case "777": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //780
                            case "780": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[01234567]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //785
                            case "785": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                        if (!Regex.IsMatch(variableField.Indicator2, "^[012345678]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //786
                            case "786": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //787
                            case "787": if (!Regex.IsMatch(variableField.Indicator1, "^[01]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //800
                            case "800": if (!Regex.IsMatch(variableField.Indicator1, "^[013]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //810
                            case "810": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //811
                            case "811": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                            //830
                            case "830": if (!Regex.IsMatch(variableField.Indicator2, "^[0123456789]+$")) { variableField.Indicator2 = "0"; }
                                break;
                            //886
                            case "886": if (!Regex.IsMatch(variableField.Indicator1, "^[012]+$")) { variableField.Indicator1 = "0"; }
                                break;
                        }
                    }
                //Repair the 006 fields
                ControlField code008 = controlFields.Where(x => x.Tag == "008").FirstOrDefault();
                // Rebuilds the first 006 from the first 008. It keeps 006 offset 0 and takes the
                // 17 characters at 008 offsets 18-34, giving 18 characters again. This runs after
                // both repairs, so the new 006 carries the repaired 008 codes and replaces
                // whatever the 006 repair produced at offsets 1-17. With no 008 nothing changes,
                // and any further 006 or 008 fields are left alone.
                if (code008 != null)
                {
                    ControlField code006 = controlFields.Where(x => x.Tag == "006").FirstOrDefault();
                    if (code006 != null)
                    {
                        code006.Value = code006.Value.Substring(0, 1) + code008.Value.Substring(18, 17);
                    }


                }

            }

            // The directory is computed only now, from the repaired values, so its lengths and
            // offsets match what is written below. The later replacement of "#" indicators with
            // spaces swaps one character for one, so those lengths stay valid.
            Record aRecord = new Record
            {
                TheDirectory = BuildDirectory(controlFields, variableFields),
                Leader = BuildLeader(ListLeader),
                ControlField = controlFields,
                VariableField = variableFields
            };


            // Leader and directory texts are joined only to measure them. The total plus one is
            // the position of the first field's first data character, after the single delimiter
            // written before it. If they total 60 characters, the value is 61.
            string leaderAndDirectory = aRecord.Leader.Value + aRecord.TheDirectory.Value;
            int length = leaderAndDirectory.Length + 1;


            var sb = new StringBuilder();
            // Only the leader text gets this replacement, formatted to five digits, so 61 becomes
            // "00061". A leader without a "[BAD]" token is written unchanged.
            sb.Append(aRecord.Leader.Value.Replace("[BAD]", length.ToString("00000")));
            sb.Append(aRecord.TheDirectory.Value);

            foreach (var field in aRecord.ControlField)
            {
                // Blank control fields are left out here exactly as BuildDirectory leaves them
                // out. Each field that is written is preceded by the field delimiter.
                if (field.Value.Trim().Length == 0) continue;

                sb.Append(FieldDelimiter);
                sb.Append(field.Value);
            }

            foreach (var field in aRecord.VariableField)
            {
                string subFieldIndicator = "";
                // For LOC output, "#" indicators become spaces at write time. The assignment
                // updates the field objects, so callers see the spaces afterwards as well.
                if(SourceFormat == MarcConverter.MARCFORMAT.LOC)
                {
                    if (field.Indicator1 == "#")
                    {
                        field.Indicator1 = " ";
                        switch (field.Tag)
                        {
                            // A "#" first indicator on 082 is written as "0" instead of a space.
                            case "082": field.Indicator1 = "0";
                                break;
                        }
                    }
                    if (field.Indicator2 == "#")
                    {
                        field.Indicator2 = " ";
                    }                    
                }
                // The field is written as indicator text plus value with no separator between
                // them, which is the same string BuildDirectory measured.
                subFieldIndicator = field.Indicator1 + field.Indicator2;
                sb.Append(FieldDelimiter);
                sb.Append(subFieldIndicator + field.Value);
            }

            // At this point any "[LEN]" token is still in place, and the subfield markers inside
            // values are whatever the readers stored, such as "$" after LOC reading. The next two
            // steps settle both.
            aRecord.MARCCode = sb.ToString();

            // "[LEN]" receives the total record length as five digits. VELNEDOR uses the text
            // length as it stands. Other formats add 2, so a 1000-character text gives "01002".
            if (SourceFormat == MarcConverter.MARCFORMAT.VELNEDOR) { aRecord.MARCCode = aRecord.MARCCode.Replace("[LEN]", aRecord.MARCCode.Length.ToString("00000")); }
            else { aRecord.MARCCode = aRecord.MARCCode.Replace("[LEN]", (aRecord.MARCCode.Length + 2).ToString("00000")); }

            // Each swap replaces one character with one, so the "[LEN]" value computed just before
            // stays correct.
            if (SourceFormat == MarcConverter.MARCFORMAT.VELNEDOR)
            {
                if (aRecord.MARCCode.Contains(char.ConvertFromUtf32(30))) { aRecord.MARCCode = aRecord.MARCCode.Replace(char.ConvertFromUtf32(30), "^"); }
                if (aRecord.MARCCode.Contains(char.ConvertFromUtf32(31))) { aRecord.MARCCode = aRecord.MARCCode.Replace(char.ConvertFromUtf32(31), "$"); }
            }
            else
            {
                // Every "^" and "$" in the whole text becomes character 30 or 31. This turns the
                // "$" subfield markers stored by the readers into real subfield delimiters:
                // "10$aTitle" becomes "10", character 31, "aTitle".
                if (aRecord.MARCCode.Contains("^")) { aRecord.MARCCode = aRecord.MARCCode.Replace("^", char.ConvertFromUtf32(30)); }
                if (aRecord.MARCCode.Contains("$")) { aRecord.MARCCode = aRecord.MARCCode.Replace("$", char.ConvertFromUtf32(31)); }
            }

            return aRecord;
        }

        /// <summary>
        /// Reads the leader back from the start of record text. A default leader is built first
        /// only to obtain its DataFields. Each part then takes the next Length characters in list
        /// order, read back to back from offset 0 with no gaps, so the text must be at least as
        /// long as all parts together or Substring throws.
        /// </summary>
        private static Leader BuildLeader(String marcCode)
        {
            var tempLeader = new ListLeader();

            var theLeader = new Leader(
                tempLeader.recordstatus,
                tempLeader.typeofrecord,
                tempLeader.bibliographiclevel,
                tempLeader.typeofcontrol,
                tempLeader.charactercodingscheme,
                tempLeader.indicatorcount,
                tempLeader.subfieldcodecount,
                tempLeader.encodinglevel,
                tempLeader.descriptivecatalogingform,
                tempLeader.multipartresourcerecordlevel,
                tempLeader.lengthofthelengthoffieldportion,
                tempLeader.lengthofthestartingcharacterpositionportion,
                tempLeader.lengthoftheimplementationdefinedportion,
                tempLeader.undefined
            );

            var idx = 0;
            foreach (var dataField in theLeader.DataFields)
            {
                // idx grows by each part's Length, so every part starts where the previous one
                // ended.
                dataField.Value = marcCode.Substring(idx, dataField.Length);

                // The part is recognized by this exact name string. Only a single space in it
                // becomes "a"; a "#" in this part is kept as it is, while in every other part a
                // "#" becomes a space.
                if (dataField.Name == "Descriptive cataloging form")
                {
                    if (dataField.Value == " ")
                    {
                        dataField.Value = "a";
                    }
                }
                else
                {
                    if (dataField.Value == "#")
                    {
                        dataField.Value = " ";
                    }
                }

                idx = idx + dataField.Length;
            }
            return theLeader;
        }

        /// <summary>
        /// Parses directory entries from the text before the first field delimiter, after the
        /// 24-character leader. Each entry is read as 12 characters: a 3-digit tag, a 4-digit
        /// length and a 5-digit start offset, in that order. Parsing stops at the first entry that
        /// is too short or not numeric; a 36-character directory gives three entries before the
        /// fourth read runs out.
        /// </summary>
        private static Directory BuildDirectory(String marcCode, string FieldDelimiter)
        {
            var theDirectory = new Directory();

            theDirectory.Items = new List<DirectoryItem>();

            // Text without any field delimiter is rejected with a plain Exception. FieldDelimiter
            // must be exactly one character, because char.Parse below throws otherwise.
            if (!marcCode.Contains(FieldDelimiter)) { throw new Exception("Invalid MARC Format"); }

            // Only the piece before the first delimiter is used; it holds the leader and the
            // directory.
            var processText = marcCode.Split(char.Parse(FieldDelimiter)).GetValue(0).ToString();

            // Skipping 24 characters assumes a fixed 24-character leader. A prefix shorter than 24
            // makes Substring throw before the loop starts.
            var tmpText = processText.Substring(24, processText.Length - 24);

            var idx = 0;
            // The loop has no exit condition of its own; it ends only through the catch.
            while (true)
            {
                try
                {
                    var temp = new DirectoryItem();
                    // The tag is parsed as an integer and formatted back to three digits, so only
                    // numeric tags are accepted. An alphabetic tag throws, which ends the loop.
                    temp.Tag = Convert.ToInt32(tmpText.Substring(idx, 3)).ToString("000");
                                        
                    var idx2 = idx + 3;
                    temp.Length = Convert.ToInt32(tmpText.Substring(idx2, 4));

                    var idx3 = idx2 + 4;                    
                    temp.StartAt = Convert.ToInt32(tmpText.Substring(idx3, 5));

                    // idx moves 12 characters on, to the start of the next entry.
                    idx = idx3 + 5;

                    theDirectory.Items.Add(temp);
                }
                catch
                {
                    // Any exception, whether from running past the end or from a non-numeric
                    // value, ends parsing. The entries already read are kept.
                    break;
                }
                
            }

            return theDirectory;
        }

        /// <summary>
        /// Cuts control fields (tags below 10) out of LOC text using directory offsets. When the
        /// text follows the layout BuildRecord writes, each slice ends with the next field's
        /// delimiter; that character and any character 31 are removed. Fields are then sorted by
        /// tag text, which matches numeric order for three-digit tags.
        /// </summary>
        private static IList<ControlField> BuildControlFieldLOC(Directory directory, string MARCCode)
        {
            var controlFields = new List<ControlField>();

            // Offset base: directory text length minus one plus 26, which is 24 for the leader,
            // plus the directory, plus one delimiter. With a 36-character directory the base is
            // 61, the same value the variable-field reader computes.
            int startAt = (directory.Value.Length - 1) + 26;
            for (int i = 0; i < directory.Items.Count; i++)
            {
                // Convert.ToInt32 on the tag means "001" compares as 1. Tags from 10 up are left
                // to the variable-field reader.
                if (Convert.ToInt32(directory.Items[i].Tag) >= 10) continue;

                // An entry whose offset or length runs past the text throws here; no clipping is
                // done, even for the last entry.
                string fieldText = MARCCode.Substring(startAt + directory.Items[i].StartAt, directory.Items[i].Length);

                controlFields.Add(new ControlField
                {
                    Tag = directory.Items[i].Tag,
                    Fixed = false,
                    Repeatable = false,
                    Name = "",
                    Value = fieldText.Replace(char.ConvertFromUtf32(30), "").Replace(char.ConvertFromUtf32(31), "")
                });
            }

            // Returns a new sorted list, so fields appear in tag order regardless of their order
            // in the directory.
            return controlFields.OrderBy(x => x.Tag).ToList();
        }

        /// <summary>
        /// Cuts variable fields out of LOC text by directory offsets, splits off the two
        /// indicators, and turns the rest into a value in which every subfield starts with "$".
        /// Blank indicators are stored as "#", which the LOC writer turns back into spaces. A field
        /// is not added at all when it is too short after cleanup.
        /// </summary>
        private IList<VariableField> BuildVariableFieldLOC(Directory directory, string MARCCode, string SubFieldDelimiter)
        {
            var variableFields = new List<VariableField>();
            int startAt = directory.Value.Length + 1 + 24;

            for (int i = 0; i < directory.Items.Count; i++)
            {
                // Tags from 10 up are read as variable fields here.
                if (Convert.ToInt32(directory.Items[i].Tag) < 10) continue;

                string fieldText;

                // Only the final directory entry is clipped to the end of the text; every other
                // entry must lie within it.
                if (i != directory.Items.Count - 1)
                {
                    fieldText = MARCCode.Substring(startAt + directory.Items[i].StartAt, directory.Items[i].Length);
                }
                else
                {                    
                    // If the last entry claims 20 characters but only 15 remain after its start,
                    // the remaining 15 are taken instead of throwing.
                    if (directory.Items[i].Length > MARCCode.Length - (startAt + directory.Items[i].StartAt))
                    {
                        fieldText = MARCCode.Substring(startAt + directory.Items[i].StartAt);
                    }
                    else
                    {
                        fieldText = MARCCode.Substring(startAt + directory.Items[i].StartAt, directory.Items[i].Length);
                    }
                    
                }

                // The two indicator positions are kept as they are; collapsing them with the rest
                // would trim a blank first indicator away and shift the second out of place.
                int indicatorLength = Math.Min(2, fieldText.Length);
                fieldText = fieldText.Substring(0, indicatorLength) + Util.CollapseSpaces(fieldText.Substring(indicatorLength).TrimEnd());

                // A field of three characters or fewer, such as two indicators and one delimiter,
                // carries no subfield content and is skipped. A record written back from these
                // fields therefore has one field fewer.
                if (fieldText.Length <= 3) continue;

                string Indicator1 = "";
                string Indicator2 = "";
                string DataFieldValue = "";

                // The first subfield delimiter marks where the indicators end and the data starts.
                int subFieldIdx = fieldText.IndexOf(SubFieldDelimiter);

                // Indicators are taken only when the delimiter sits at offset 2 or later. A
                // delimiter further along still gives the first two characters as indicators, and
                // the characters between them and the delimiter are dropped. With no delimiter
                // (-1), or one at offset 0 or 1, both indicators become blanks and the data starts
                // at subFieldIdx + 1. For -1 that is the start of the text, so the indicator
                // characters stay inside the value.
                if (subFieldIdx > 1)
                {
                    Indicator1 = fieldText.Substring(0, 1);
                    Indicator2 = fieldText.Substring(1, 1);
                }
                else
                {
                    Indicator1 = " ";
                    Indicator2 = " ";
                }
                
                // The delimiter itself is not part of DataFieldValue; the "$" prepended next
                // stands in for it.
                DataFieldValue = fieldText.Substring(subFieldIdx+1).Trim();
                // Util.CollapseSpaces runs first. Then every remaining SubFieldDelimiter becomes
                // "$" and doubled "$" collapse to one, so "aTitle", delimiter, "bPart" becomes
                // "$aTitle$bPart".
                DataFieldValue = "$" + Util.CollapseSpaces(DataFieldValue).Replace(SubFieldDelimiter, "$").Replace("$$", "$");

                // Whitespace-only indicators are normalized to one space, which the next step
                // stores as "#".
                if (String.IsNullOrEmpty(Indicator1.Trim()) || String.IsNullOrWhiteSpace(Indicator1.Trim())) { Indicator1 = " "; }
                if (String.IsNullOrEmpty(Indicator2.Trim()) || String.IsNullOrWhiteSpace(Indicator2.Trim())) { Indicator2 = " "; }

                // DataFields are split from the "$" form. Value keeps the "$" markers and removes
                // any character 30 or 31, such as a field delimiter left at the end of the slice.
                variableFields.Add(new VariableField
                {
                    Tag = directory.Items[i].Tag,
                    Indicator1 = Indicator1.Replace(" ", "#"),
                    Indicator2 = Indicator2.Replace(" ", "#"),
                    Fixed = false,
                    Repeatable = false,
                    Name = "",
                    DataFields = BuildDataFieldLOC(DataFieldValue, SubFieldDelimiter),
                    Value = DataFieldValue.Replace(char.ConvertFromUtf32(30), "").Replace(char.ConvertFromUtf32(31), "")
                });
            }
            // Sorted by tag text, like the control fields, so repeated tags keep their relative
            // order.
            return variableFields.OrderBy(x => x.Tag).ToList();
        }

        /// <summary>
        /// Splits a "$"-delimited value into subfields. The first character of each piece is the
        /// code. Pieces without a value after the code, once trimmed, are dropped.
        /// </summary>
        private static IList<DataField> BuildDataFieldLOC(string text, string SubFieldDelimiter)
        {
            // When SubFieldDelimiter is character 31, "$aTitle$b  " splits into "", "aTitle" and
            // "b  ". Only "aTitle" survives, as code "a" with value "Title". The split uses
            // SubFieldDelimiter while the replacement inserts character 31, so both must be the
            // same character for the pieces to separate.
            string temp = text.Replace("$", char.ConvertFromUtf32(31));

            var dataFields = temp.Split(char.Parse(SubFieldDelimiter)).Where(str2 => str2.Trim().Length > 1).Select(str2 => new DataField
            {
                Tag = str2.Substring(0, 1),
                Value = str2.Substring(1).Replace(char.ConvertFromUtf32(30),"").Replace(char.ConvertFromUtf32(31), "").Trim()
            }).ToList();

            return dataFields;
        }

        /// <summary>
        /// Reads control fields for non-LOC formats from the delimiter-split pieces rather than
        /// from offsets. Piece 0 is the leader plus directory, so directory entry i is paired with
        /// piece i + 1. This pairing holds only when every directory entry has its own piece, in
        /// the same order. Values are taken as they are, untrimmed.
        /// </summary>
        private static IList<ControlField> BuildControlField(Directory directory, IList<string> processText)
        {
            var controlFields = new List<ControlField>();

            for (int i = 0; i < directory.Items.Count; i++)
            {
                if (Convert.ToInt32(directory.Items[i].Tag) >= 10) continue;

                // If there are fewer pieces than directory entries, this index throws.
                string fieldText = processText[i + 1];

                controlFields.Add(new ControlField
                {
                    Tag = directory.Items[i].Tag,
                    Fixed = false,
                    Repeatable = false,
                    Name = "",
                    Value = fieldText
                });
            }

            return controlFields.OrderBy(x => x.Tag).ToList();
        }

        /// <summary>
        /// Non-LOC variable-field reader. It pairs entry i with piece i + 1, collapses spaces, and
        /// reads the indicators from the position of the first subfield delimiter. Indicators
        /// default to "#". Delimiters inside the value are kept as they are, unlike the LOC reader,
        /// which rewrites them to "$".
        /// </summary>
        private IList<VariableField> BuildVariableField(Directory directory, IList<string> processText, string SubFieldDelimiter)
        {
            var variableFields = new List<VariableField>();


            for (int i = 0; i < directory.Items.Count; i++)
            {
                if (Convert.ToInt32(directory.Items[i].Tag) < 10) continue;

                var fieldText = processText[i + 1];

                // Spaces are collapsed over the whole piece, indicator positions included, before
                // the delimiter is searched.
                fieldText = Util.CollapseSpaces(fieldText.TrimEnd());

                if (fieldText.Length <= 3) continue;

                int subFieldIdx = fieldText.IndexOf(SubFieldDelimiter);

                string Indicator1 = "#";
                string Indicator2 = "#";

                // A delimiter at offset 1 gives one indicator character, and the second stays "#";
                // at offset 2 both are read. At offset 0 or beyond 2 both stay "#", and the value
                // starts at the delimiter, so any text before it is dropped. For example,
                // "14$aTitle" with "$" gives "1", "4" and "$aTitle".
                if (subFieldIdx == 1)
                {
                    Indicator1 = fieldText.Substring(0, 1);
                }
                else if (subFieldIdx == 2)
                {
                    Indicator1 = fieldText.Substring(0, 1);
                    Indicator2 = fieldText.Substring(1, 1);
                }
                else if(subFieldIdx == -1)
                {
                    // Text with no delimiter is treated as a single subfield a: with "$" as the
                    // delimiter, "Some text" becomes "$a Some text".
                    fieldText = SubFieldDelimiter + "a " + fieldText;
                    subFieldIdx = 0;
                }

                var DataFieldValue = fieldText.Substring(subFieldIdx);

                // DataFields are split from the raw value, while Value is HTML-decoded and
                // space-collapsed, so entity text such as "&amp;" reads as "&" only in Value.
                variableFields.Add(new VariableField
                {
                    Tag = directory.Items[i].Tag,
                    Indicator1 = Indicator1,
                    Indicator2 = Indicator2,
                    Fixed = false,
                    Repeatable = false,
                    Name = "",
                    DataFields = BuildDataField(DataFieldValue, SubFieldDelimiter),
                    Value = Util.CollapseSpaces(System.Net.WebUtility.HtmlDecode(DataFieldValue)),
                });
            }
            return variableFields.OrderBy(x => x.Tag).ToList();
        }        

        /// <summary>
        /// Splits on the single-character delimiter and drops empty pieces. The first character of
        /// each piece is the code, and the rest, untrimmed, is the value. "$a Some text" yields
        /// code "a" with value " Some text"; a lone "$b" yields code "b" with an empty value.
        /// </summary>
        private static IList<DataField> BuildDataField(string text, string SubFieldDelimiter)
        {            
            var dataFields = text.Split(char.Parse(SubFieldDelimiter)).Where(str2 => str2.Length > 0).Select(str2 => new DataField
            {
                Tag = str2.Substring(0, 1),
                Value = str2.Substring(1, str2.Length - 1)
            }).ToList();

            return dataFields;
        }

        /// <summary>
        /// Parses one record. Leader and directory are read first for every format. LOC fields are
        /// then cut by directory offsets and the input text is kept in MARCCode; every other format
        /// splits the text on FieldDelimiter and pairs the pieces with directory entries, and this
        /// method does not set MARCCode for them. Parsing errors propagate as exceptions.
        /// </summary>
        public Record BuildRecord(string marcCode, string FieldDelimiter, string SubFieldDelimiter, MarcConverter.MARCFORMAT SourceFormat)
        {
            var aRecord = new Record
            {
                Leader = BuildLeader(marcCode),
                TheDirectory = BuildDirectory(marcCode, FieldDelimiter)
            };
            
            // The VELNEDOR branch and the final else run the same steps; the delimiters passed in
            // decide how the text is split.
            if (SourceFormat == MarcConverter.MARCFORMAT.VELNEDOR)
            {
                var processText = marcCode.Split(char.Parse(FieldDelimiter));
                aRecord.ControlField = BuildControlField(aRecord.TheDirectory, processText);
                aRecord.VariableField = BuildVariableField(aRecord.TheDirectory, processText, SubFieldDelimiter);
            }
            else if(SourceFormat == MarcConverter.MARCFORMAT.LOC)
            {
                aRecord.ControlField = BuildControlFieldLOC(aRecord.TheDirectory, marcCode);
                aRecord.VariableField = BuildVariableFieldLOC(aRecord.TheDirectory, marcCode, SubFieldDelimiter);
                // Only the LOC path keeps the input text as MARCCode.
                aRecord.MARCCode = marcCode;

            }
            else
            {
                var processText = marcCode.Split(char.Parse(FieldDelimiter));
                aRecord.ControlField = BuildControlField(aRecord.TheDirectory, processText);
                aRecord.VariableField = BuildVariableField(aRecord.TheDirectory, processText, SubFieldDelimiter);
            }

            return aRecord;

        }

        /// <summary>
        /// Applies the same per-record parse to each string and returns the records in input order.
        /// An exception from any one record, such as a missing field delimiter, stops the whole
        /// call, and the records parsed before it are not returned.
        /// </summary>
        public System.Collections.Generic.List<Record> BuildRecord(string[] ListMarcCode, string FieldDelimiter, string SubFieldDelimiter, MarcConverter.MARCFORMAT SourceFormat)
        {
            List<Record> ListRecord = new List<Record>();

            foreach (var marcCode in ListMarcCode)
            {
                // Each record gets its own leader and directory; nothing is carried over between
                // iterations.
                var aRecord = new Record
                {
                    Leader = BuildLeader(marcCode),
                    TheDirectory = BuildDirectory(marcCode, FieldDelimiter)
                };

                string[] processText;

                if (SourceFormat == MarcConverter.MARCFORMAT.VELNEDOR)
                {
                    processText = marcCode.Split(char.Parse(FieldDelimiter));
                    aRecord.ControlField = BuildControlField(aRecord.TheDirectory, processText);
                    aRecord.VariableField = BuildVariableField(aRecord.TheDirectory, processText, SubFieldDelimiter);
                }
                else if (SourceFormat == MarcConverter.MARCFORMAT.LOC)
                {
                    aRecord.ControlField = BuildControlFieldLOC(aRecord.TheDirectory, marcCode);
                    aRecord.VariableField = BuildVariableFieldLOC(aRecord.TheDirectory, marcCode, SubFieldDelimiter);
                    aRecord.MARCCode = marcCode;

                }
                else
                {
                    processText = marcCode.Split(char.Parse(FieldDelimiter));
                    aRecord.ControlField = BuildControlField(aRecord.TheDirectory, processText);
                    aRecord.VariableField = BuildVariableField(aRecord.TheDirectory, processText, SubFieldDelimiter);
                }

                ListRecord.Add(aRecord);
            }
            return ListRecord;
        }
    }
}
