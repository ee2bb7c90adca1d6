// Stand-in for SolidWorks' file formats: a document is stored as plain text that describes it
// (type, configurations, features with their parameters, inserted components with file and
// transform, custom properties). A file that is not in this form opens as an empty document of
// the type its extension names.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    internal sealed class DocumentFile
    {
        private const string Header = "SolidWorks stand-in document";

        public swDocumentTypes_e Type;
        public readonly List<string> Configurations = new List<string>();
        public readonly List<FeatureData> Features = new List<FeatureData>();
        public readonly List<ComponentData> Components = new List<ComponentData>();
        // (configuration, name) -> (type, value); configuration "" holds the document's own.
        public readonly List<PropertyData> Properties = new List<PropertyData>();
        // Drawing sheets: name -> paper size.
        public readonly List<KeyValuePair<string, int>> Sheets = new List<KeyValuePair<string, int>>();
        // Preview pictures: format ("png" or "bmp") -> bytes.
        public readonly Dictionary<string, byte[]> Previews = new Dictionary<string, byte[]>();
        // Third-party storage streams: name -> bytes.
        public readonly Dictionary<string, byte[]> Storages = new Dictionary<string, byte[]>();
        // The version of the SolidWorks that saved the file.
        public int Version;

        public static swDocumentTypes_e TypeOfExtension(string path)
        {
            switch ((Path.GetExtension(path) ?? string.Empty).ToUpperInvariant())
            {
                case ".SLDPRT":
                case ".PRTDOT":
                    return swDocumentTypes_e.swDocPART;
                case ".SLDASM":
                case ".ASMDOT":
                    return swDocumentTypes_e.swDocASSEMBLY;
                case ".SLDDRW":
                case ".DRWDOT":
                    return swDocumentTypes_e.swDocDRAWING;
                default:
                    return swDocumentTypes_e.swDocNONE;
            }
        }

        public static DocumentFile Read(string path)
        {
            var file = new DocumentFile { Type = TypeOfExtension(path) };
            var lines = File.ReadAllLines(path);
            if (lines.Length == 0 || lines[0] != Header)
                return file;
            foreach (var line in lines.Skip(1))
            {
                int colon = line.IndexOf(": ", StringComparison.Ordinal);
                if (colon < 0)
                    continue;
                string key = line.Substring(0, colon);
                string[] parts = line.Substring(colon + 2).Split('|');
                switch (key)
                {
                    case "Type":
                        file.Type = (swDocumentTypes_e)Enum.Parse(typeof(swDocumentTypes_e), parts[0]);
                        break;
                    case "Configuration":
                        file.Configurations.Add(parts[0]);
                        break;
                    case "Feature":
                        file.Features.Add(new FeatureData(parts[0], parts[1], parts.Length > 2 ? parts[2] : string.Empty));
                        break;
                    case "Component":
                        file.Components.Add(new ComponentData(parts[0], parts[1].Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray()));
                        break;
                    case "Property":
                        file.Properties.Add(new PropertyData(parts[0], parts[1], int.Parse(parts[2], CultureInfo.InvariantCulture), parts[3]));
                        break;
                    case "Sheet":
                        file.Sheets.Add(new KeyValuePair<string, int>(parts[0], int.Parse(parts[1], CultureInfo.InvariantCulture)));
                        break;
                    case "Preview":
                        file.Previews[parts[0]] = Convert.FromBase64String(parts[1]);
                        break;
                    case "Storage":
                        file.Storages[parts[0]] = Convert.FromBase64String(parts[1]);
                        break;
                    case "Version":
                        file.Version = int.Parse(parts[0], CultureInfo.InvariantCulture);
                        break;
                }
            }
            return file;
        }

        public void Write(string path)
        {
            var lines = new List<string> { Header, "Type: " + Type, "Version: " + Version.ToString(CultureInfo.InvariantCulture) };
            lines.AddRange(Configurations.Select(c => "Configuration: " + c));
            lines.AddRange(Features.Select(f => "Feature: " + f.Name + "|" + f.TypeName + "|" + f.Parameters));
            lines.AddRange(Components.Select(c => "Component: " + c.FileName + "|" + string.Join(",", c.Transform.Select(v => v.ToString("R", CultureInfo.InvariantCulture)))));
            lines.AddRange(Properties.Select(p => "Property: " + p.Configuration + "|" + p.Name + "|" + p.Type.ToString(CultureInfo.InvariantCulture) + "|" + p.Value));
            lines.AddRange(Sheets.Select(p => "Sheet: " + p.Key + "|" + p.Value.ToString(CultureInfo.InvariantCulture)));
            lines.AddRange(Previews.Select(p => "Preview: " + p.Key + "|" + Convert.ToBase64String(p.Value)));
            lines.AddRange(Storages.Select(p => "Storage: " + p.Key + "|" + Convert.ToBase64String(p.Value)));
            File.WriteAllLines(path, lines);
        }
    }

    internal sealed class FeatureData
    {
        public string Name, TypeName, Parameters;

        public FeatureData(string name, string typeName, string parameters)
        {
            Name = name;
            TypeName = typeName;
            Parameters = parameters;
        }
    }

    internal sealed class ComponentData
    {
        public readonly string FileName;
        public readonly double[] Transform;

        public ComponentData(string fileName, double[] transform)
        {
            FileName = fileName;
            Transform = transform;
        }
    }

    internal sealed class PropertyData
    {
        public string Configuration, Name, Value;
        public int Type;

        public PropertyData(string configuration, string name, int type, string value)
        {
            Configuration = configuration;
            Name = name;
            Type = type;
            Value = value;
        }
    }
}
