/*
 * Runs the example's Program.Run in the ASP.NET host it creates, converting sample files between
 * MARC21, MODS and Dublin Core forms. Run prints each record's MARC text before the exported XML,
 * so the asserts can check both.
 */
using System;
using System.IO;
using System.Web.Hosting;
using Xunit;

/// <summary>
/// Runs the library's XSLT conversions inside the example's in-process ASP.NET host, rooted at the
/// example's output folder (which holds xsl/), as a web application runs them.
/// </summary>
public class XslTransformTests
{
    /// <summary>
    /// Goes five folders up from the test output folder to reach the folder that holds 002_MARC.
    /// </summary>
    static readonly string ExampleDir = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../002_MARC/example"));
    /// <summary>
    /// One host serves the whole class, and Program derives from MarshalByRefObject, so Run
    /// executes in the hosted application, where the example must already be built to
    /// bin/Debug/net48.
    /// </summary>
    static readonly Program Host = (Program)ApplicationHost.CreateApplicationHost(typeof(Program), "/", Path.Combine(ExampleDir, "bin/Debug/net48"));

    static string Sample(string name)
    {
        return File.ReadAllText(Path.Combine(ExampleDir, "samples", name));
    }

    [Fact]
    public void Marc21ToModsAndBackKeepsTheMainFields()
    {
        string mods = Host.Run(Sample("two-records.xml"), "MARC21XML", "MODS");
        // Skips the record lines that Run prints first, so only the MODS collection is fed back
        // in.
        string xml = mods.Substring(mods.IndexOf("<modsCollection"));
        Assert.Contains("<placeTerm type=\"text\">Yogyakarta</placeTerm>", xml);

        string back = Host.Run(xml, "MODSXML", "MARC21");
        Assert.Contains("\u001fbBentang\u001fc2005", back);
        Assert.Contains("\u001faRonggeng Dukuh Paruk", back);
        Assert.Contains("\u001faNovel", back);
        Assert.Contains("\u001fa979-3062-79-7", back);
    }

    [Fact]
    public void DublinCoreBecomesRecordsAndRecordsBecomeEachDublinCoreForm()
    {
        string records = Host.Run(Sample("dublin-core.xml"), "DUBLINCOREXML", "DUBLINCORE_OAI");
        Assert.Contains("\u001faBumi manusia", records);
        Assert.Contains("\u001faPramoedya Ananta Toer", records);
        Assert.Contains("\u001fbHasta Mitra\u001fc1980", records);
        Assert.Contains("<oai_dc:dc>", records);
        Assert.Contains("<rdf:Description>", Host.Run(Sample("two-records.xml"), "MARC21XML", "DUBLINCORE_RDF"));
        Assert.Contains("<dc:title>Laskar pelangi</dc:title>", Host.Run(Sample("record.mrc"), "MARC21MRC", "DUBLINCORE_SRW"));
    }
}
