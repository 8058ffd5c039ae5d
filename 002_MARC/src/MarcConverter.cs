/*
 * Converts bibliographic records between the in-memory Record form, delimited MARC text and
 * several XML formats. Records are built by one RecordFactory owned by the converter. XML output
 * is first produced as MARC21 slim XML by GetMARCXML21; when another format is wanted, it is then
 * run through an XSL stylesheet from the web application's xsl folder. Import works the other way:
 * Dublin Core or MODS XML is transformed to MARC21 XML, which MARC21XMLToRecords reads node by
 * node back into records. SetLeaderValue supplies leader defaults from a worksheet number.
 */
using System;
using System.Data;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Xsl;
using System.Text.RegularExpressions;

namespace MARC
{
    public class MarcConverter
    {
        /// <summary>
        /// Created once in the constructor and shared by every conversion made through this
        /// converter instance.
        /// </summary>
        private RecordFactory TheRecordFactory { get; set; }
        /// <summary>
        /// Initialize the class MARC
        /// </summary>
        public MarcConverter()
        {
            TheRecordFactory = new RecordFactory();
        }
        #region RecordFactory to VELNEDOR MARC
        /// <summary>
        /// To Export a record from database
        /// into VELNEDOR MARC; used with ExportMARC
        /// </summary>
        /// <param name="ListLeader"></param>
        /// <param name="controlField"></param>
        /// <param name="variableFields"></param>
        /// <param name="Format"></param>
        /// <returns></returns>
        public String ConvertAsMARC(RecordFactory.ListLeader ListLeader, IList<ControlField> controlField, IList<VariableField> variableFields, MARCFORMAT Format, int WorksheetID)
        {
            // VELNEDOR output is returned as the factory builds it, with no terminators added.
            if (Format == MARCFORMAT.VELNEDOR)
            {

                return TheRecordFactory.BuildRecord(ListLeader, controlField, variableFields, Format, WorksheetID).MARCCode;
            }
            else
            {
                // Non-VELNEDOR output gets a field terminator (30) and a record terminator (29)
                // appended so the record closes as an ISO 2709 record does.
                return TheRecordFactory.BuildRecord(ListLeader, controlField, variableFields, Format, WorksheetID).MARCCode + Char.ConvertFromUtf32(30) + Char.ConvertFromUtf32(29);
            }
        }
        /// <summary>
        /// To Export a record into database; used with ImportMARC
        /// </summary>
        /// <param name="marc"></param>
        /// <param name="FieldDelimiter"></param>
        /// <param name="SubFieldDelimiter"></param>
        /// <param name="SourceFormat"></param>
        /// <returns></returns>
        public Record ConvertAsRecord(String marc, String FieldDelimiter, String SubFieldDelimiter, MARCFORMAT SourceFormat)
        {
            // Any failure while parsing the text is swallowed, and callers receive null instead of
            // an exception.
            try
            {
                Record rec = TheRecordFactory.BuildRecord(marc, FieldDelimiter, SubFieldDelimiter, SourceFormat);
                return rec;
            }
            catch
            {
                return null;
            }
        }
        /// <summary>
        /// Extract Multiple MARC to Record
        /// </summary>
        /// <param name="ListMARC"></param>
        /// <param name="FieldDelimiter"></param>
        /// <param name="SubFieldDelimiter"></param>
        /// <param name="SourceFormat"></param>
        /// <returns></returns>
        public List<Record> ConvertAsRecord(String[] ListMARC, String FieldDelimiter, String SubFieldDelimiter, MARCFORMAT SourceFormat)
        {
            // Converts the whole batch in one factory call, so a failure on any single record
            // makes the method return null for all of them.
            try
            {
                List<Record> rec = TheRecordFactory.BuildRecord(ListMARC, FieldDelimiter, SubFieldDelimiter, SourceFormat);
                return rec;
            }
            catch
            {
                return null;
            }
        }

        #endregion

        #region Loc MARC to XML
        public static String RemoveInvalidXmlChars(string input)
        {
            return new string(input.Where(value =>
                (value >= 0x0020 && value <= 0xD7FF) ||
                (value >= 0xE000 && value <= 0xFFFD) ||
                value == 0x0009 ||
                value == 0x000A ||
                value == 0x000D).ToArray());
        }

        /// <summary>
        /// MARC Record as MARC21XML member
        /// </summary>
        /// <param name="records"></param>
        /// <returns></returns>
        public String GetMARCXML21(List<Record> records)
        {
            // A null list is treated as empty, which yields a recordData element with no records.
            if (records == null)
            {
                records = new List<Record>();
            }
            StringBuilder strXML = new StringBuilder();
            strXML.AppendLine("<?xml version=\"1.0\" encoding=\"UTF-8\"?>");
            // The root element carries the MARC21 slim namespace; MARC21XMLToRecords strips that
            // namespace and reads the recordData root when it loads this output back.
            strXML.AppendLine("<recordData xmlns=\"http://www.loc.gov/MARC21/slim\">");
            foreach (Record record in records)
            {
                // Null entries are skipped; for example, a failed single-record conversion passed
                // in here produces an empty recordData.
                if (record != null)
                {
                    strXML.AppendLine("  <record>");
                    strXML.Append("    <leader>");
                    strXML.Append(record.Leader == null ? "" : record.Leader.Value);
                    strXML.AppendLine("</leader>");
                    if (record.ControlField != null)
                    {
                        foreach (ControlField controlField in record.ControlField)
                        {
                            // Converting the value through XText escapes markup characters such as
                            // '<' and '&' in the text, while the tag attribute is written as it
                            // is.
                            strXML.AppendLine("    <controlfield tag=\"" + controlField.Tag + "\">" + new XText(controlField.Value) + "</controlfield>");
                        }
                    }
                    if (record.VariableField != null)
                    {
                        foreach (VariableField variableField in record.VariableField)
                        {
                            strXML.AppendLine("    <datafield tag=\"" + variableField.Tag + "\" ind1=\"" + variableField.Indicator1 + "\" ind2=\"" + variableField.Indicator2 + "\">");
                            if (variableField.DataFields != null)
                            {
                                foreach (DataField datafield in variableField.DataFields)
                                {
                                    // Subfield values are trimmed before escaping, so leading and
                                    // trailing spaces do not survive export.
                                    strXML.AppendLine("      <subfield code=\"" + datafield.Tag + "\">" + new XText(datafield.Value.Trim()) + "</subfield>");
                                }
                            }
                            strXML.AppendLine("    </datafield>");
                        }
                    }
                    strXML.AppendLine("  </record>");
                }
            }
            strXML.AppendLine("</recordData>");
            return strXML.ToString();
        }
        /// <summary>
        /// Get XML from single record
        /// </summary>
        /// <param name="record"></param>
        /// <returns></returns>
        public String GetMARCXML21(Record record)
        { return GetMARCXML21(new List<Record> { record }); }

        /// <summary>
        /// Utility, set the Leader value
        /// </summary>
        /// <param name="ListLeader"></param>
        /// <param name="IsNew"></param>
        /// <param name="WorksheetID"></param>
        public static void SetLeaderValue(RecordFactory.ListLeader ListLeader, Boolean IsNew, int WorksheetID)
        {
            if (IsNew)
            {
                ListLeader.recordstatus = Leader.RecordStatus.New;
            }
            else
            {
                ListLeader.recordstatus = Leader.RecordStatus.CorrectedOrRevised;
            }
            if (WorksheetID == 1)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            }
            else if (WorksheetID == 2)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.ComputerFile;
            }
            else if (WorksheetID == 3)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.ProjectedMedium;
            }
            else if (WorksheetID == 4)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            }
            else if (WorksheetID == 5)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.CartographicMaterial;
            }
            else if (WorksheetID == 6)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.TwoDimensionalGraphic;
            }
            else if (WorksheetID == 7)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.ProjectedMedium;
            }
            else if (WorksheetID == 8)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.MusicalSound;
            }
            else if (WorksheetID == 9)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.MixedMaterials;
            }
            else if (WorksheetID == 10)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.MusicalSound;
            }
            else if (WorksheetID == 11)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.ProjectedMedium;
            }
            else if (WorksheetID == 12)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.ManuscriptLanguageMaterial;
            }
            else if (WorksheetID == 13)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            }
            else if (WorksheetID == 41)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            }
            else if (WorksheetID == 21)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.TwoDimensionalGraphic;
            }
            else if (WorksheetID == 20)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.ComputerFile;
            }
            else if (WorksheetID == 102)
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            }
            else
            {
                ListLeader.typeofrecord = Leader.TypeOfRecord.LanguageMaterial;
            }
            // The bibliographic level is decided separately from the type, so a worksheet id can
            // appear in both chains.
            if (WorksheetID == 4 || WorksheetID == 13)
            {
                ListLeader.bibliographiclevel = Leader.BibliographicLevel.Serial;
            }
            else if (WorksheetID == 15 || WorksheetID == 102)
            {
                ListLeader.bibliographiclevel = Leader.BibliographicLevel.MonographicComponentPart;
            }
            else
            {
                ListLeader.bibliographiclevel = Leader.BibliographicLevel.Monograph;
            }
        }
        /// <summary>
        /// To Convert MARC XML file
        /// Including Namespace
        /// </summary>
        /// <param name="XML"></param>
        /// <returns></returns>
        public List<Record> MARC21XMLToRecords(String XML)
        {
            List<Record> records = new List<Record>();
            // XPath queries without a namespace manager match only elements in no namespace, so
            // the default namespace declaration and the xsi/xsd declarations are stripped before
            // loading.
            XML = Regex.Replace(XML, "xmlns[:xsi|:xsd]*=\".*?\"", "");// Remove All xmlns
            // The schemaLocation attribute uses the xsi prefix whose declaration was just removed,
            // and an undeclared prefix would make LoadXml fail.
            XML = Regex.Replace(XML, "xsi:schemaLocation*=\".*?\"", "");

            // Dropping the "marc:" prefix lets prefixed documents be read with the same unprefixed
            // paths as plain ones.
            XML = XML.Replace("<marc:", "<");
            XML = XML.Replace("</marc:", "</");
            XmlDocument xd = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities.
            xd.XmlResolver = null;
            xd.LoadXml(XML);
            // Holds the name of the root element, taken from the text by dropping the '<'.
            string xpath = "<collection";
            if (XML.Contains("<recordData"))
            {
                xpath = "<recordData";
            }
            xpath = xpath.TrimStart('<');
            XmlNodeList xnl;//record xmlNode
            // A collection or recordData root (the latter as written by GetMARCXML21) is read
            // through its records; otherwise the document is a bare record.
            if (XML.Contains("<collection") || XML.Contains("<recordData"))
            {
                xnl = xd.SelectNodes("/" + xpath + "/record");
            }
            else
            {
                xnl = xd.SelectNodes("/record");
            }
            foreach (XmlNode xn in xnl)
            {

                // The leader text is kept for the leader positions read below.
                var leader = xn.SelectSingleNode("leader");
                string leaderText = leader.InnerText;
                List<ControlField> listControlField = new List<ControlField>();
                //control field
                XmlNodeList controlfields = xn.SelectNodes("controlfield");
                foreach (XmlNode controlfieldN in controlfields)
                {
                    listControlField.Add(new ControlField()
                    {
                        Tag = controlfieldN.Attributes["tag"].Value,
                        Name = "",
                        Value = controlfieldN.InnerText
                    });
                }
                //variable field
                List<VariableField> listVariableField = new List<VariableField>();
                XmlNodeList variableFields = xn.SelectNodes("datafield");
                foreach (XmlNode variableFieldN in variableFields)
                {
                    XmlNodeList subFields = variableFieldN.SelectNodes("subfield");
                    List<DataField> listData = new List<DataField>();
                    string variableValue = "";
                    foreach (XmlNode subFieldN in subFields)
                    {
                        var code = subFieldN.Attributes["code"].Value;
                        var subvalue = subFieldN.InnerText;
                        // Rebuilds the field value as "$" plus code plus text for each subfield;
                        // for example, subfields a="Title" and b="Sub" give "$aTitle$bSub". This
                        // is the shape the '$'-based readers in the extension methods parse.
                        variableValue += string.Format("${0}{1}", code, subvalue);
                        listData.Add(new DataField()
                        {
                            Tag = code,
                            Value = subvalue
                        });
                    }
                    listVariableField.Add(new VariableField()
                    {
                        Tag = variableFieldN.Attributes["tag"].Value,
                        Name = "",
                        Indicator1 = variableFieldN.Attributes["ind1"].Value,
                        Indicator2 = variableFieldN.Attributes["ind2"].Value,
                        Value = variableValue,
                        DataFields = listData
                    });
                }
                // The record status, type, level, coding and cataloguing positions come from the
                // leader of the XML; a leader too short to hold them, or a character no member
                // writes, keeps worksheet 1's values: new, type a and level m.
                RecordFactory.ListLeader rl = new RecordFactory.ListLeader();
                SetLeaderValue(rl, true, 1);
                // A leader of at least 20 characters is needed because position 19 is read. For
                // example, "01234cam  2200289 a 4500" passes 'c', 'a' and 'm' to FromCode for
                // status, type and level, and ' ' to coding scheme.
                if (leaderText.Length >= 20)
                {
                    rl.recordstatus = Leader.FromCode(leaderText.Substring(5, 1), rl.recordstatus);
                    rl.typeofrecord = Leader.FromCode(leaderText.Substring(6, 1), rl.typeofrecord);
                    rl.bibliographiclevel = Leader.FromCode(leaderText.Substring(7, 1), rl.bibliographiclevel);
                    rl.typeofcontrol = Leader.FromCode(leaderText.Substring(8, 1), rl.typeofcontrol);
                    rl.charactercodingscheme = Leader.FromCode(leaderText.Substring(9, 1), rl.charactercodingscheme);
                    rl.encodinglevel = Leader.FromCode(leaderText.Substring(17, 1), rl.encodinglevel);
                    rl.descriptivecatalogingform = Leader.FromCode(leaderText.Substring(18, 1), rl.descriptivecatalogingform);
                    rl.multipartresourcerecordlevel = Leader.FromCode(leaderText.Substring(19, 1), rl.multipartresourcerecordlevel);
                }
                // Every record read from XML is built as a LOC-format record under worksheet 1.
                Record record = TheRecordFactory.BuildRecord(rl, listControlField, listVariableField, MARCFORMAT.LOC, 1);

                records.Add(record);
            }
            return records;
        }
        /// <summary>
        /// To transform different XML formats
        /// i.e. DCXML/MODSXML into MARC21
        /// </summary>
        /// <param name="TransactionXML">XML File</param>
        /// <param name="XSLPath">XSL path</param>
        /// <returns></returns>
        public String XMLTransform(String TransactionXML, String XSLPath)
        {
            //Transforming XML to MARC21XML
            XmlDocument x = new XmlDocument();
            x.XmlResolver = null;
            XslCompiledTransform TheXSLT = new XslCompiledTransform();
            System.IO.StringWriter writer = new System.IO.StringWriter();
            string xslPath = System.Web.HttpContext.Current.Server.MapPath(XSLPath);
            TheXSLT.Load(xslPath);
            // The encoding name in the XML declaration is blanked so LoadXml on an in-memory
            // string does not fail on a declared encoding that differs from the string; the
            // record text after the declaration is left as it is.
            TransactionXML = Regex.Replace(TransactionXML, "^(\\s*<\\?xml[^>]*?encoding=[\"'])utf-(32|16|8)", "$1");
            x.LoadXml(TransactionXML);
            // Only the root element's markup, without the XML declaration, is fed to the
            // transform.
            XmlReader reader = new System.Xml.XmlTextReader(new System.IO.StringReader(x.DocumentElement.OuterXml));
            TheXSLT.Transform(reader, null, writer);
            return writer.ToString();
        }
        /// <summary>
        /// Convert various XML
        /// </summary>
        /// <param name="XML"></param>
        /// <param name="FILEFORMAT"></param>
        /// <returns></returns>
        public List<Record> XMLToRecords(String XML, FILEFORMAT FILEFORMAT)
        {
            if (FILEFORMAT == MarcConverter.FILEFORMAT.MARC21XML)
            {
                return MARC21XMLToRecords(XML);
            }
            else
            {
                string stringResult = XMLToMARC21XML(XML, FILEFORMAT);
                return MARC21XMLToRecords(stringResult);
            }
        }
        /// <summary>
        /// Returns MARC21 XML for the given source. MARC21 XML is passed through unchanged. Dublin
        /// Core and MODS are transformed with their stylesheets. MARC21MRC text is parsed into a
        /// Record and then written out as MARC21 XML.
        /// </summary>
        public String XMLToMARC21XML(String TransactionXML, FILEFORMAT xmlFormatSource)
        {
            String stringResult = "";

            if (xmlFormatSource != FILEFORMAT.MARC21MRC)
            {
                String xslfile = "";
                switch (xmlFormatSource)
                {
                    case FILEFORMAT.MARC21XML:
                        return TransactionXML;
                    case FILEFORMAT.DUBLINCOREXML:
                        xslfile = "xsl/DC2MARC21slim.xsl";
                        break;
                    case FILEFORMAT.MODSXML:
                        xslfile = "xsl/MODS2MARC21slim.xsl";
                        break;
                }
                stringResult = XMLTransform(TransactionXML, xslfile);
            }
            else
            {
                // MRC text uses character 30 between fields and 31 before each subfield code. If
                // parsing fails, the null record leads to an XML document with no records.
                Record rb = ConvertAsRecord(TransactionXML, Char.ConvertFromUtf32(30), Char.ConvertFromUtf32(31), MARCFORMAT.LOC);
                stringResult = GetMARCXML21(rb);
            }
            return stringResult;
        }


        /// <summary>
        /// To convert MARC21XML to other XML type
        /// eg. "MODS","DC_RDF","DC_OAI","DC_SRW",
        /// </summary>
        /// <param name="TransactionXML"></param>
        /// <param name="xmlFormat"></param>
        /// <returns></returns>
        public String MARC21XMLConvert(String TransactionXML, XMLFORMAT xmlFormat)
        {
            String stringResult = "";
            if (xmlFormat != XMLFORMAT.MARC21)
            {
                String xslfile = "";
                switch (xmlFormat)
                {
                    case XMLFORMAT.MODS:
                        xslfile = "xsl/MARC21slim2MODS3-5.xsl";
                        break;
                    case XMLFORMAT.DUBLINCORE_RDF:
                        xslfile = "xsl/MARC21slim2RDFDC.xsl";
                        break;
                    case XMLFORMAT.DUBLINCORE_OAI:
                        xslfile = "xsl/MARC21slim2OAIDC.xsl";
                        break;
                    case XMLFORMAT.DUBLINCORE_SRW:
                        xslfile = "xsl/MARC21slim2SRWDC.xsl";
                        break;
                }
                stringResult = XMLTransform(TransactionXML, xslfile);
            }
            else
            {
                stringResult = TransactionXML;
            }
            return stringResult;
        }
        #endregion

        /// <summary>
        /// Export records to string
        /// </summary>
        /// <param name="records"></param>
        /// <param name="xmlFormat"></param>
        /// <returns></returns>
        public String ExportXMLFormat(List<Record> records, XMLFORMAT xmlFormat)
        {
            String TransactionXML = GetMARCXML21(records);
            return MARC21XMLConvert(TransactionXML, xmlFormat);
        }

        /// <summary>
        /// Export record to string
        /// </summary>
        /// <param name="record"></param>
        /// <param name="xmlFormat"></param>
        /// <returns></returns>
        public String ExportXMLFormat(Record record, XMLFORMAT xmlFormat)
        { return ExportXMLFormat(new List<Record> { record }, xmlFormat); }

        /// <summary>
        /// Enum use to convert source data 
        /// </summary>
        public enum FILEFORMAT
        {
            MARC21MRC,
            MARC21XML,
            MODSXML,
            DUBLINCOREXML
        }
        /// <summary>
        /// Enum use to convert source data
        /// will be expanded if needed
        /// </summary>
        public enum MARCFORMAT
        {
            VELNEDOR,
            LOC,
            INLIS3,
        }
        /// <summary>
        /// Enum use for convert Source XML data
        /// </summary>
        public enum XMLFORMAT
        {
            MARC21,
            MODS,
            DUBLINCORE_RDF,
            DUBLINCORE_OAI,
            DUBLINCORE_SRW
        }

        #region RecordFactory to VELNEDOR MARC
        /// <summary>
        /// To Convert Record to MARC
        /// Used for Single export File only
        /// </summary>
        /// <param name="ListLeader"></param>
        /// <param name="record"></param>
        /// <param name="Format"></param>
        /// <param name="WorksheetID"></param>
        /// <returns></returns>
        public String ConvertAsMARC(
            RecordFactory.ListLeader ListLeader,
            Record record,
            MARCFORMAT Format, int WorksheetID)
        {
            if (Format == MARCFORMAT.VELNEDOR)
            {
                return TheRecordFactory.BuildRecord(ListLeader,
                    record.ControlField,
                    record.VariableField,
                    Format, WorksheetID).MARCCode;
            }
            else
            {

                return TheRecordFactory.BuildRecord(ListLeader,
                    record.ControlField,
                    record.VariableField,
                    Format, WorksheetID).MARCCode
                    + Char.ConvertFromUtf32(30) + Char.ConvertFromUtf32(29);

            }
        }
        /// <summary>
        /// Builds a Record from separate leader and field lists. Any failure is caught, and the
        /// method returns null instead of throwing.
        /// </summary>
        public Record ConvertAsRecord(
            RecordFactory.ListLeader ListLeader,
            IList<ControlField> controlFields,
            IList<VariableField> variableFields,
            MARCFORMAT SourceFormat, int WorksheetID)
        {
            try
            {
                Record rec = TheRecordFactory.BuildRecord(
                    ListLeader,
                    controlFields,
                    variableFields,
                    SourceFormat, WorksheetID);
                return rec;
            }
            catch
            {
                return null;
            }
        }
        #endregion


    }
}
