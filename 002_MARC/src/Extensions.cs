/*
 * Extension helpers that read cataloguing values out of MARC records and tidy strings for the web
 * pages that show them. There are two parallel sets of readers. One works on a Record, matching
 * VariableField tags and parsing either their '$'-delimited Value text or their parsed DataFields.
 * The other works on a MarcProcessor, going through its Directories and the subfield map built by
 * CreateSubItem("$"). SafeTrim is the null-tolerant trim that most other members call before
 * comparing or slicing, and no member keeps state between calls.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.Security;

namespace MARC
{
    public static class Extensions
    {
        /// <summary>
        /// Appending String.Empty turns null into "", so a null string gives "" instead of
        /// throwing.
        /// </summary>
        public static string SafeTrim(this string s)
        { return ((s + String.Empty).Trim()); }        
        /// <summary>
        /// Returns at most the last maxLength characters; for example "ABCDE".Right(3) gives "CDE",
        /// and a maxLength at or above the length returns the whole string.
        /// </summary>
        public static string Right(this string s, int maxLength)
        {
            // Makes a null input behave as "", so Length and Substring can be used without a null
            // check.
            s = s + string.Empty;
            return s.Substring(s.Length > maxLength ? s.Length - maxLength : 0);
        }

        /// <summary>
        /// Returns the SHA1 digest of the string as hex text, computed by the Forms authentication
        /// hashing helper.
        /// </summary>
        public static string EncryptSHA1(this string plain)
        { return FormsAuthentication.HashPasswordForStoringInConfigFile(plain, "SHA1"); }

        /// <summary>
        /// Finds a record's call number, preferring the first 084 field over the first 090 field
        /// whatever their order in the record. Returns false only for a null record or when neither
        /// tag is present; tagId reports which tag was used.
        /// </summary>
        public static Boolean GetCallNumber(this Record marcInfo, out string callNumber, out string tagId)
        {
            if (marcInfo == null)
            {
                callNumber = "";
                tagId = "";
                return false;
            }

            // Grouping by tag lets the two tags be tested in a fixed order of preference.
            var callNumbers = marcInfo.VariableField
                            .Where(p => p.Tag == "084" || p.Tag == "090")
                            .ToLookup(p => p.Tag);
            if (callNumbers.Contains("084"))
            {
                callNumber = callNumbers["084"].First().Value;
                tagId = "084";
            }
            else if (callNumbers.Contains("090"))
            {
                callNumber = callNumbers["090"].First().Value;
                tagId = "090";
            }
            else
            {
                callNumber = String.Empty;
                tagId = String.Empty;
                return false;
            }


            // Picks the $a part of the field value, up to the next subfield. "$a123 X$b2" splits
            // to ["123 X$b2"] and takes "123 X" from element 0; "10 $a123" splits to ["10 ",
            // "123"] and takes element 1, skipping the indicator text before the first $a.
            callNumber = callNumber.SafeTrim();
            string[] tmpSplit = callNumber.Split(new string[] { "$a" }, StringSplitOptions.RemoveEmptyEntries);
            // If the value has no "$a" and splits into a single piece, neither branch runs and the
            // whole trimmed value is kept; for example, "123 X" stays "123 X".
            if (callNumber.StartsWith("$a") && tmpSplit.Any()) callNumber = tmpSplit[0].Split('$')[0];
            else if (tmpSplit.Count() > 1) callNumber = tmpSplit[1].Split('$')[0];

            // Removes '$' characters and whitespace left at either end by the split; a present
            // field whose $a part is empty still returns true with "".
            callNumber = callNumber.SafeTrim().Trim(new char[] { '$' }).Trim();
            return true;
        }

        /// <summary>
        /// Returns the $a subfield of the first 990 field, or "" when the record is null or has no
        /// such field or subfield.
        /// </summary>
        public static string GetNomorInduk(this Record marcInfo)
        {
            if (marcInfo == null)
                return "";

            string nomorInduk = String.Empty;
            marcInfo.GetTagData("990", "a", "$", out nomorInduk);
            return nomorInduk;
        }

        /// <summary>
        /// Reads the first field with the given tag. With an empty subRuas the whole trimmed value
        /// is returned; otherwise only the text of that subfield is returned. Returns false only
        /// for a null record or an absent tag. A present tag without the subfield gives true and
        /// "".
        /// </summary>
        public static Boolean GetTagData(this Record marcInfo, String tag, String subRuas, String DataFieldDeliminator, out String tagData)
        {
            if (marcInfo == null)
            {
                tagData = "";
                return false;
            }

            tag = tag.SafeTrim();
            subRuas = subRuas.SafeTrim();

            // start casting variable
            tagData = String.Empty;
            VariableField variableField =  marcInfo.VariableField.Where(p => p.Tag == tag).FirstOrDefault();
            // end casting variable

            if (variableField == null)
                return false;

            tagData = variableField.Value.SafeTrim();
            if (subRuas.Length == 0) return true;
            // Checks for the delimiter followed by the code, for example "$b", so that a bare
            // letter elsewhere in the value does not count as the subfield.
            if (!tagData.Contains(DataFieldDeliminator + subRuas))
            {
                tagData = "";
                return true;
            }
            String[] dataArr = tagData.Split(new String[] { DataFieldDeliminator }, StringSplitOptions.RemoveEmptyEntries).ToArray();
            if (!tagData.StartsWith(DataFieldDeliminator)) dataArr = dataArr.Skip(1).ToArray();
            tagData = dataArr.Where(p => p.StartsWith(subRuas)).FirstOrDefault().SafeTrim().Substring(subRuas.Length).SafeTrim();
            return true;
        }
        /// <summary>
        /// Returns the full Value of every field with the tag, in record order. A null record gives
        /// null here, while the subfield overload gives an empty list.
        /// </summary>
        public static ArrayList GetTagDatas(this Record marcInfo, String tag, String DataFieldDeliminator)
        {
            if (marcInfo == null)
                return null;

            tag = tag.SafeTrim();

            // start casting variable
            ArrayList result = new ArrayList();
            IList<VariableField> variableFields = marcInfo.VariableField.Where(p=>p.Tag==tag).ToList();
            // end casting variable

            if (variableFields == null)
                return result;

            foreach (VariableField vf in variableFields)
            {
                result.Add(vf.Value);
            }
            return result;
        }
        /// <summary>
        /// Collects the first subfield with the given code from each field with the tag. It reads
        /// the parsed DataFields, not the Value text, and skips fields that lack them or lack that
        /// code. A null record or an empty code gives an empty list.
        /// </summary>
        public static ArrayList GetTagDatas(this Record marcInfo, String tag, String SubRuas, String DataFieldDeliminator)
        {
            if (marcInfo == null)
                return new ArrayList();

            tag = tag.SafeTrim();
            SubRuas = SubRuas.SafeTrim();

            // start casting variable
            if (SubRuas.Length == 0) return new ArrayList();
            List<VariableField> variableFields = marcInfo.VariableField.Where(p => p.Tag == tag).ToList();
            // end casting variable

            if (variableFields == null)
                return new ArrayList();

            // start variable result
            ArrayList result = new ArrayList();

            foreach (VariableField vf in variableFields)
            {
                if (vf.DataFields == null)
                    continue;
                DataField variableDataField = vf.DataFields.Where(p=>p.Tag==SubRuas).FirstOrDefault();
                if (variableDataField == null)
                    continue;
                result.Add(variableDataField.Value);
            }
            // end variable result
            return result;
        }
        /// <summary>
        /// Same selection as the whole-value GetTagDatas, returned as rows of a one-column table
        /// named "Value"; a null record gives null.
        /// </summary>
        public static DataTable GetTagDatasOnTable(this Record marcInfo, String tag, String DataFieldDeliminator)
        {
            if (marcInfo == null)
                return null;

            tag = tag.SafeTrim();

            // start casting variable
            DataTable result = new DataTable();
            result.Columns.Add("Value");
            IList<VariableField> variableFields = marcInfo.VariableField.Where(p => p.Tag == tag).ToList();
            // end casting variable

            if (variableFields == null)
                return result;
            
            DataRow variable;
            foreach (VariableField vf in variableFields)
            {
                variable = result.NewRow();
                variable[0] = vf.Value;
                result.Rows.Add(variable);
            }
            return result;
        }
        /// <summary>
        /// Same selection as the subfield GetTagDatas, returned as rows in a "Value" column. A null
        /// record or an empty code returns a table with no columns at all.
        /// </summary>
        public static DataTable GetTagDatasOnTable(this Record marcInfo, String tag, String SubRuas, String DataFieldDeliminator)
        {
            if (marcInfo == null)
                return new DataTable();

            tag = tag.SafeTrim();
            SubRuas = SubRuas.SafeTrim();

            // start casting variable
            if (SubRuas.Length == 0) return new DataTable();
            List<VariableField> variableFields = marcInfo.VariableField.Where(p => p.Tag == tag).ToList();
            // end casting variable

            if (variableFields == null)
                return new DataTable();

            // start variable result
            DataTable result = new DataTable();
            result.Columns.Add("Value");
            DataRow variable;

            foreach (VariableField vf in variableFields)
            {
                if (vf.DataFields == null)
                    continue;
                DataField variableDataField = vf.DataFields.Where(p => p.Tag == SubRuas).FirstOrDefault();
                if (variableDataField == null)
                    continue;

                variable = result.NewRow();
                variable[0] = variableDataField.Value;
                result.Rows.Add(variable);
            }
            // end variable result
            return result;
        }



        /// <summary>
        /// MarcProcessor counterpart of the Record call-number reader. Ordering the tags as strings
        /// puts "084" before "090", so an 084 is always chosen when present. If the chosen field
        /// has no $a, the result is false and the other tag is not tried.
        /// </summary>
        public static Boolean GetCallNumber(this MarcProcessor marc, out string callNumber, out String tagId)
        {
            callNumber = String.Empty;
            tagId = String.Empty;

            MarcDirectoryItem tag = marc.Directories
                .Where(d => d.Tag == "084" || d.Tag == "090")
                .OrderBy(d => d.Tag)
                .FirstOrDefault();

            if (tag == null) return false;

            // Splits the directory entry on '$' into a map from subfield code to its values; the
            // first $a value is taken.
            MarcDirectorySubItem subItem = tag.CreateSubItem("$");

            if (!subItem.SubRuas.ContainsKey("a"))
                return false;

            callNumber = subItem.SubRuas["a"].FirstOrDefault().SafeTrim();
            tagId = tag.Tag;
            return true;
        }

        /// <summary>
        /// Returns the first $a of the first 990 directory entry, or "" when either is missing.
        /// </summary>
        public static String GetNomorInduk(this MarcProcessor marc)
        {

            MarcDirectoryItem tag = marc.Directories.Where(p => p.Tag == "990").FirstOrDefault();
            if (tag == null) return String.Empty;

            MarcDirectorySubItem subItem = tag.CreateSubItem("$");

            return subItem.SubRuas.ContainsKey("a") ? subItem.SubRuas["a"].FirstOrDefault().SafeTrim() : String.Empty;
        }


        /// <summary>
        /// Collects one value per 990 directory entry that has an $a, in directory order; entries
        /// without $a add nothing.
        /// </summary>
        public static IEnumerable<string> GetAllNomorInduk(this MarcProcessor marc)
        {
            IEnumerable<MarcDirectoryItem> tag = marc.Directories.Where(p => p.Tag == "990").AsEnumerable();
            List<string> list = new List<string>();
            foreach (MarcDirectoryItem item in tag)
            {
                MarcDirectorySubItem subItem = item.CreateSubItem("$");
                if (subItem.SubRuas.ContainsKey("a"))
                {
                    list.Add(subItem.SubRuas["a"].FirstOrDefault().SafeTrim());
                }
            }
            return list;
        }



        public static String HtmlDecode(this String s)
        {
            return System.Web.HttpUtility.HtmlDecode(s);
        }

        public static String GetCurrentUser(this Page page)
        {
            return page.User.Identity.Name;
        }

        /// <summary>
        /// Builds a sort expression for a column header click. With current "title", clicking
        /// "Title" gives "title desc"; with current "title desc" it gives "title"; with any other
        /// current sort it gives "title". Results are always lower case.
        /// </summary>
        public static String ToggleSort(this String currentSort, String newSort)
        {
            currentSort = currentSort.SafeTrim().ToLower();
            newSort = newSort.SafeTrim().ToLower();

            // The prefix test treats the current sort as the same column whether or not it already
            // carries " desc".
            if (currentSort.StartsWith(newSort))
            {
                if (currentSort.EndsWith(" desc"))
                    return newSort;
                else
                    return newSort + " desc";
            }
            else
                return newSort;
        }


        
    }
}
