using System;
using System.IO;
using System.Web;
using System.Web.Hosting;
using MARC;

/// <summary>
/// Plays the web host's part: starts an in-process ASP.NET application rooted at this program's
/// folder (which holds xsl/) and, inside a request there, reads a file through the MARC library.
/// Usage: MarcExample FILE MARC21MRC|MARC21XML|MODSXML|DUBLINCOREXML MARC21|MODS|DUBLINCORE_RDF|DUBLINCORE_OAI|DUBLINCORE_SRW
/// </summary>
public class Program : MarshalByRefObject
{
    public static int Main(string[] args)
    {
        if (args.Length != 3)
        {
            Console.Error.WriteLine("usage: MarcExample FILE FILEFORMAT XMLFORMAT");
            return 2;
        }
        var root = AppDomain.CurrentDomain.BaseDirectory;
        var host = (Program)ApplicationHost.CreateApplicationHost(typeof(Program), "/", root);
        Console.Write(host.Run(File.ReadAllText(args[0]), args[1], args[2]));
        return 0;
    }

    public string Run(string text, string fileFormat, string xmlFormat)
    {
        var output = new StringWriter();
        HttpContext.Current = new HttpContext(new SimpleWorkerRequest("", "", output));
        var converter = new MarcConverter();
        var records = converter.XMLToRecords(text, (MarcConverter.FILEFORMAT)Enum.Parse(typeof(MarcConverter.FILEFORMAT), fileFormat));
        foreach (var record in records)
        {
            string callNumber, tag;
            record.GetCallNumber(out callNumber, out tag);
            output.WriteLine(record.MARCCode);
            output.WriteLine("call number: " + callNumber);
            output.WriteLine("inventory number: " + record.GetNomorInduk());
        }
        output.WriteLine(converter.ExportXMLFormat(records, (MarcConverter.XMLFORMAT)Enum.Parse(typeof(MarcConverter.XMLFORMAT), xmlFormat)));
        return output.ToString();
    }
}
