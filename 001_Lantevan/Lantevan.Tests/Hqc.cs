using System;
using System.IO;
using System.Linq;

namespace Lantevan.Tests
{
    /// <summary>Small HQC files in the StanForD 2010 form, and a fresh folder for each test.</summary>
    internal static class Hqc
    {
        public static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "lantevan-tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>One Stem a key; category is the logMeasurementCategory of its one log.</summary>
        public static string Xml(string machineKey, string category, params int[] stemKeys)
        {
            string stems = string.Concat(stemKeys.Select(k =>
                "<Stem><StemKey>" + k + "</StemKey><SpeciesGroupKey>1</SpeciesGroupKey><SingleTreeProcessedStem><Log><LogKey>1</LogKey>" +
                "<LogMeasurement logMeasurementCategory=\"" + category + "\"><LogLength>400</LogLength></LogMeasurement></Log></SingleTreeProcessedStem></Stem>"));
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n" +
                "<HarvestingQualityControl xmlns=\"urn:skogforsk:stanford2010\" version=\"2.0\" messageType=\"HarvestingQualityControl\">" +
                "<HarvestingQualityControlHeader><CountryCode>246</CountryCode></HarvestingQualityControlHeader>" +
                "<Machine><MachineKey>" + machineKey + "</MachineKey><ControlValues>" +
                "<SpeciesGroupDefinition><SpeciesGroupKey>1</SpeciesGroupKey><ButtEndProfileExtrapolation><ButtEndProfileExtrapolationFunction>" +
                "<Parameter><ParameterName>a00</ParameterName><ParameterValue>0.5</ParameterValue></Parameter>" +
                "<Parameter><ParameterName>a01</ParameterName><ParameterValue>1.25</ParameterValue></Parameter>" +
                "</ButtEndProfileExtrapolationFunction></ButtEndProfileExtrapolation></SpeciesGroupDefinition>" +
                "<ProductDefinition><ProductKey>1</ProductKey></ProductDefinition>" +
                "<ObjectDefinition><ObjectKey>1</ObjectKey></ObjectDefinition>" +
                stems + "</ControlValues></Machine></HarvestingQualityControl>\n";
        }

        public static string Write(string dir, string name, string xml)
        {
            string path = Path.Combine(dir, name);
            File.WriteAllText(path, xml);
            return path;
        }
    }
}
