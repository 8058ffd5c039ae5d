/*
 * Tests the MARC library with round trips of a sample record through the "^"/"$" text form, ISO
 * 2709 text and MARC21 XML, plus field repair, record look-ups and string helpers. Most tests
 * start from Sample(), which writes text through MarcConverter.ConvertAsMARC and reads it back
 * with ConvertAsRecord, so a fault in either direction shows up in the later asserts.
 */
using System.Collections.Generic;
using System.Linq;
using MARC;
using Xunit;
using Record = MARC.Record;

public class MarcTests
{
    static ControlField Control(string tag, string value)
    {
        // The length argument is taken from the value itself, so the field's declared length
        // always matches its text.
        return new FieldFactory().BuildControlField(tag, "", false, false, value.Length, value);
    }

    static VariableField Variable(string tag, string value)
    {
        // Both indicators are "#", and the value is set after construction with its subfields
        // already written in "$" form.
        var field = new FieldFactory().BuildVariableField(tag, "#", "#", "", false, null);
        field.Value = value;
        return field;
    }

    static Record Sample()
    {
        var converter = new MarcConverter();
        var leader = new RecordFactory.ListLeader();
        // Every leader in these tests is prepared with the same two arguments before conversion,
        // so the LOC asserts below check the leader this call fills.
        MarcConverter.SetLeaderValue(leader, true, 1);
        string marc = converter.ConvertAsMARC(leader,
            new List<ControlField> { Control("001", "INLIS000000000000001") },
            new List<VariableField> { Variable("010", "$z9$a 2005012345"), Variable("084", "$a 297 HAM$b2"), Variable("090", "$a 999 X"), Variable("245", "$aLaskar pelangi$cAndrea"), Variable("990", "$aB001") },
            MarcConverter.MARCFORMAT.VELNEDOR, 1);
        return converter.ConvertAsRecord(marc, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR);
    }

    [Fact]
    public void VelnedorTextIsWrittenAndReadBack()
    {
        var record = Sample();
        // Fields come back in the order they were written, so index 3 below is the 245 field.
        Assert.Equal(new[] { "010", "084", "090", "245", "990" }, record.VariableField.Select(f => f.Tag));
        Assert.Equal("$aLaskar pelangi$cAndrea", record.VariableField[3].Value);
        Assert.Equal(new[] { "a", "c" }, record.VariableField[3].DataFields.Select(d => d.Tag));
        Assert.Equal("INLIS000000000000001", record.ControlField[0].Value);
    }

    [Fact]
    public void LocRecordHasIso2709DelimitersLengthAndBaseAddress()
    {
        var converter = new MarcConverter();
        var leader = new RecordFactory.ListLeader();
        MarcConverter.SetLeaderValue(leader, true, 1);
        var sample = Sample();
        // Only the second indicator changes, so the read-back below should give "#4": the "#" set
        // by Variable plus this "4".
        sample.VariableField.Single(f => f.Tag == "084").Indicator2 = "4";
        string marc = converter.ConvertAsMARC(leader, sample, MarcConverter.MARCFORMAT.LOC, 1);
        Assert.EndsWith("\u001e\u001d", marc);
        // In ISO 2709 the first five characters give the record length, and the base address at
        // positions 12-16 points just past the directory's closing field terminator, which the
        // next asserts check.
        Assert.Equal(marc.Length, int.Parse(marc.Substring(0, 5)));
        Assert.Equal("nam", marc.Substring(5, 3));
        Assert.Equal('\u001e', marc[int.Parse(marc.Substring(12, 5)) - 1]);
        Assert.DoesNotContain("$", marc);

        var back = converter.ConvertAsRecord(marc, "\u001e", "\u001f", MarcConverter.MARCFORMAT.LOC);
        Assert.Equal("$aLaskar pelangi$cAndrea", back.VariableField.Single(f => f.Tag == "245").Value);
        Assert.Equal("#4", back.VariableField.Single(f => f.Tag == "084").Indicator1 + back.VariableField.Single(f => f.Tag == "084").Indicator2);
        // "$z9$a 2005012345" reads back as subfields z "9" and a "2005012345", so the space after
        // the code is dropped; a kept space would give "a  2005012345".
        Assert.Equal(new[] { "z 9", "a 2005012345" }, back.VariableField.Single(f => f.Tag == "010").DataFields.Select(d => d.Tag + " " + d.Value));
    }

    [Fact]
    public void LocRepairFollowsTheWorksheetsRecordType()
    {
        var fixedField = "780101s1999    io            000 0 ind d";
        var language = new List<ControlField> { Control("006", " "), Control("008", fixedField) };
        // BuildRecord changes the field objects in the passed list, so the asserts read the
        // results from the same lists.
        new RecordFactory().BuildRecord(new RecordFactory.ListLeader(), language, new List<VariableField>(), MarcConverter.MARCFORMAT.LOC, 1);
        Assert.Equal(40, language[1].Value.Length);
        // The 008 value is brought to 40 characters, and 006 becomes "a" followed by the 17
        // characters of 008 that start at position 18.
        Assert.Equal("a" + language[1].Value.Substring(18, 17), language[0].Value);

        var computer = new List<ControlField> { Control("006", " "), Control("008", fixedField) };
        // The same fields with a last argument of 2 instead of 1 make 006 start with "m".
        new RecordFactory().BuildRecord(new RecordFactory.ListLeader(), computer, new List<VariableField>(), MarcConverter.MARCFORMAT.LOC, 2);
        Assert.StartsWith("m", computer[0].Value);
    }

    [Fact]
    public void ManyRecordsAreReadAndOneBadRecordGivesNull()
    {
        var converter = new MarcConverter();
        var leader = new RecordFactory.ListLeader();
        string marc = converter.ConvertAsMARC(leader, Sample(), MarcConverter.MARCFORMAT.VELNEDOR, 1);
        Assert.Equal(2, converter.ConvertAsRecord(new[] { marc, marc }, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR).Count);
        // A single unreadable element makes the whole array call return null rather than the
        // records that did parse.
        Assert.Null(converter.ConvertAsRecord(new[] { marc, "no record" }, "^", "$", MarcConverter.MARCFORMAT.VELNEDOR));
    }

    [Fact]
    public void Marc21XmlRoundTripsAndMrcTextBecomesXml()
    {
        var converter = new MarcConverter();
        string xml = converter.GetMARCXML21(new List<Record> { Sample(), Sample() });
        var records = converter.MARC21XMLToRecords(xml);
        Assert.Equal(2, records.Count);
        Assert.Equal("$aLaskar pelangi$cAndrea", records[0].VariableField.Single(f => f.Tag == "245").Value);
        Assert.Equal(2, converter.XMLToRecords(xml, MarcConverter.FILEFORMAT.MARC21XML).Count);

        var leader = new RecordFactory.ListLeader();
        string mrc = converter.ConvertAsMARC(leader, Sample(), MarcConverter.MARCFORMAT.LOC, 1);
        var fromMrc = converter.XMLToRecords(mrc, MarcConverter.FILEFORMAT.MARC21MRC);
        // LOC text read as MARC21MRC keeps the 990 field, so the inventory number is still B001.
        Assert.Equal("B001", fromMrc.Single().GetNomorInduk());

        var music = converter.MARC21XMLToRecords("<collection><record><leader>00000cjm a2200000 i 4500</leader>" +
            "<datafield tag=\"245\" ind1=\"0\" ind2=\"0\"><subfield code=\"a\">Lagu</subfield></datafield></record></collection>");
        // The input leader's positions 12-16, "00000", come back as the five characters "[BAD]",
        // while the other positions stay as given.
        Assert.Equal("cjm a22[BAD] i 4500", music.Single().Leader.Value.Substring(5));
    }

    [Fact]
    public void RecordLookUps()
    {
        var record = Sample();
        string callNumber, tag, data;
        Assert.True(record.GetCallNumber(out callNumber, out tag));
        // The 084 $a " 297 HAM" gives "297 HAM": the space is dropped and $b is left out.
        Assert.Equal("297 HAM", callNumber);
        Assert.Equal("084", tag);
        Assert.Equal("B001", record.GetNomorInduk());
        Assert.True(record.GetTagData("245", "c", "$", out data));
        Assert.Equal("Andrea", data);
        // A present tag without the subfield still returns true, with empty data; only a missing
        // tag, as 650 below, returns false.
        Assert.True(record.GetTagData("245", "b", "$", out data));
        Assert.Equal("", data);
        Assert.False(record.GetTagData("650", "a", "$", out data));
        Assert.Equal(new object[] { "Laskar pelangi" }, record.GetTagDatas("245", "a", "$").ToArray());
        Assert.Equal("$aB001", record.GetTagDatasOnTable("990", "$").Rows[0][0]);
        // Called on a null record, the look-up returns false.
        Assert.False(((Record)null).GetCallNumber(out callNumber, out tag));
    }

    [Fact]
    public void ProcessorLookUps()
    {
        var converter = new MarcConverter();
        string marc = converter.ConvertAsMARC(new RecordFactory.ListLeader(), Sample(), MarcConverter.MARCFORMAT.VELNEDOR, 1);
        // Adds a second 990 field (B002) after the first and moves 084's call number from $a to
        // $b.
        marc = marc.Replace("^##$aB001", "^##$aB001^##$aB002").Replace("##$a 297 HAM", "##$b 297 HAM");
        var processor = new MarcProcessor(marc + "");
        string callNumber, tag;
        // With two 990 fields, the inventory number comes from the first.
        Assert.Equal("B001", processor.GetNomorInduk());
        // With 084's call number under $b, the look-up reports false, even though 090 still has an
        // $a value.
        Assert.False(processor.GetCallNumber(out callNumber, out tag));
    }

    [Fact]
    public void StringHelpers()
    {
        Assert.Equal("", ((string)null).SafeTrim());
        Assert.Equal("cde", "abcde".Right(3));
        Assert.Equal("ab", "ab".Right(5));
        // The column match ignores case and the result is in lower case: a plain column gains "
        // desc", and a "desc" one loses it.
        Assert.Equal("title desc", "Title".ToggleSort("title"));
        Assert.Equal("title", "title desc".ToggleSort("TITLE"));
        Assert.Equal("a&b", "a&amp;b".HtmlDecode());
        Assert.Equal("ab", MarcConverter.RemoveInvalidXmlChars("a\u0001b"));
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", "abc".EncryptSHA1());
        Assert.Equal("a b", Util.CollapseSpaces("  a \t b "));
        // " -, " collapses and trims to "-,", which is one of the values turned into empty.
        Assert.Equal("", Util.CollapseSpaces(" -, "));
        // Removes "bc", the two characters from index 1, and inserts "|  " there.
        Assert.Equal("a|  d", Util.ReplaceAt("abcd", 1, 2, "|  "));
    }
}
