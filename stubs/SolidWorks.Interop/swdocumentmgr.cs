// Stand-in for the SolidWorks Document Manager (SolidWorks.Interop.swdocumentmgr), which reads and
// writes SolidWorks files without SolidWorks: it works on the same plain-text files as the rest of
// the stand-in. Like the Document Manager with a key it does not accept, GetApplication returns
// null for every key, unless a test's own call has set SwDMClassFactory.LicenseAccepted to true
// (false at start; nothing outside the tests sets it).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SolidWorks.Interop.swdocumentmgr
{
    public enum SwDmCustomInfoType { swDmCustomInfoUnknown = 0, swDmCustomInfoNumber = 3, swDmCustomInfoDouble = 5, swDmCustomInfoYesOrNo = 11, swDmCustomInfoText = 30, swDmCustomInfoDate = 64 }
    public enum SwDmDocumentSaveError { swDmDocumentSaveErrorNone = 0, swDmDocumentSaveErrorFail = 1, swDmDocumentSaveErrorReadOnly = 2 }
    public enum SwDmDocumentOpenError { swDmDocumentOpenErrorNone = 0, swDmDocumentOpenErrorFail = 1, swDmDocumentOpenErrorNonSW = 2, swDmDocumentOpenErrorFileNotFound = 3 }
    public enum SwDmPreviewError { swDmPreviewErrorNone = 0, swDmPreviewErrorNoPreview = 1 }
    public enum SwDmXmlDataError { swDmXmlDataErrorNone = 0, swDmXmlDataErrorNoData = 1, swDmXmlDataErrorFail = 2 }
    public enum SwDmDocumentType { swDmDocumentUnknown = 0, swDmDocumentPart = 1, swDmDocumentAssembly = 2, swDmDocumentDrawing = 3 }

    public interface ISwDMApplication
    {
        object GetDocument(string FullPathName, SwDmDocumentType docType, bool allowReadOnly, out SwDmDocumentOpenError result);
        SwDMSearchOption GetSearchOptionObject();
    }

    public interface SwDMSearchOption
    {
        int SearchFilters { get; set; }
        void AddSearchPath(string path);
    }

    public interface ISwDMDocument
    {
        void CloseDoc();
        string GetCustomProperty(string FieldName, out SwDmCustomInfoType FieldType);
        object GetCustomPropertyNames();
    }

    public interface SwDMDocument12 : ISwDMDocument
    {
        object GetPreviewBitmap(out SwDmPreviewError result);
        object GetPreviewPNGBitmap(out SwDmPreviewError result);
        int GetVersion();
    }

    public interface ISwDMDocument18 : SwDMDocument12
    {
        string FullName { get; }
        ISwDMConfigurationMgr ConfigurationManager { get; }
        bool AddCustomProperty(string FieldName, SwDmCustomInfoType FieldType, string FieldValue);
        bool AddInvisibleCustomProperty(string FieldName, SwDmCustomInfoType FieldType, string FieldValue);
        bool DeleteCustomProperty(string FieldName);
        bool SetCustomProperty(string FieldName, string FieldValue);
        bool SetInvisibleCustomProperty(string FieldName, string FieldValue);
        string GetInvisibleCustomProperty(string FieldName, out SwDmCustomInfoType FieldType);
        object GetInvisibleCustomPropertyNames();
        object GetAllExternalReferences4(SwDMSearchOption pSrcOption, out object brokenRefVar, out object isVirtual, out object timeStamp);
        void GetChangedReferences(out object originalReferences, out object newReferences);
        void ReplaceReference(string OriginalPath, string NewPath);
        object GetPreviewBitmapBytes(out SwDmPreviewError result);
        object GetPreviewPNGBitmapBytes(out SwDmPreviewError result);
        object GetSheetNames();
        int GetSheetProperties(string SheetName, out object Properties);
        void GetXmlStream(string fileName, out SwDmXmlDataError result);
        SwDmDocumentSaveError Save();
        SwDmDocumentSaveError SaveAs(string NewFullName);
    }

    public interface ISwDMConfigurationMgr
    {
        string GetActiveConfigurationName();
        object GetConfigurationByName(string ConfigName);
        int GetConfigurationCount();
        object GetConfigurationNames();
    }

    public interface ISwDMConfiguration
    {
        bool AddCustomProperty(string FieldName, SwDmCustomInfoType FieldType, string FieldValue);
        bool DeleteCustomProperty(string FieldName);
        string GetCustomProperty(string FieldName, out SwDmCustomInfoType FieldType);
        object GetCustomPropertyNames();
        bool SetCustomProperty(string FieldName, string FieldValue);
    }

    public interface ISwDMConfiguration14 : ISwDMConfiguration
    {
        object GetComponents();
        string GetCustomProperty2(string FieldName, out SwDmCustomInfoType FieldType);
    }

    public interface ISwDMComponent9
    {
        bool IsVirtual { get; }
        string Name { get; }
        string PathName { get; }
        object GetDocument2(bool readOption, SwDMSearchOption searchOption, out SwDmDocumentOpenError Error);
    }

    public class SwDMClassFactory
    {
        public static bool LicenseAccepted = false;

        public ISwDMApplication GetApplication(string LicenseKey)
        {
            return LicenseAccepted ? new DocumentManager() : null;
        }
    }

    internal sealed class DocumentManager : ISwDMApplication
    {
        public object GetDocument(string FullPathName, SwDmDocumentType docType, bool allowReadOnly, out SwDmDocumentOpenError result)
        {
            if (!File.Exists(FullPathName))
            {
                result = SwDmDocumentOpenError.swDmDocumentOpenErrorFileNotFound;
                return null;
            }
            var content = sldworks.DocumentFile.Read(FullPathName);
            if (content.Type == swconst.swDocumentTypes_e.swDocNONE
                || (docType != SwDmDocumentType.swDmDocumentUnknown && (int)docType != (int)content.Type))
            {
                result = SwDmDocumentOpenError.swDmDocumentOpenErrorNonSW;
                return null;
            }
            result = SwDmDocumentOpenError.swDmDocumentOpenErrorNone;
            return new DocumentManagerDocument(this, Path.GetFullPath(FullPathName), content, allowReadOnly);
        }

        public SwDMSearchOption GetSearchOptionObject()
        {
            return new SearchOption();
        }
    }

    internal sealed class SearchOption : SwDMSearchOption
    {
        public readonly List<string> Paths = new List<string>();
        public int SearchFilters { get; set; }

        public void AddSearchPath(string path)
        {
            Paths.Add(path);
        }
    }

    // A component whose file name holds '^' is virtual: stored with its assembly.
    internal sealed class DocumentManagerComponent : ISwDMComponent9
    {
        private readonly DocumentManager manager;

        public DocumentManagerComponent(DocumentManager manager, string pathName)
        {
            this.manager = manager;
            PathName = pathName;
        }

        public string PathName { get; private set; }
        public bool IsVirtual { get { return Path.GetFileName(PathName).Contains("^"); } }
        public string Name { get { return Path.GetFileNameWithoutExtension(PathName); } }

        public object GetDocument2(bool readOption, SwDMSearchOption searchOption, out SwDmDocumentOpenError Error)
        {
            // The stub ignores searchOption and opens PathName exactly as stored, unlike the
            // Document Manager, which uses the search option's paths and filters to find a
            // referenced file that is not at its stored location.
            return manager.GetDocument(PathName, SwDmDocumentType.swDmDocumentUnknown, readOption, out Error);
        }
    }

    internal sealed class DocumentManagerDocument : ISwDMDocument18, ISwDMConfigurationMgr
    {
        private const string Invisible = "*";
        private readonly DocumentManager manager;
        private readonly sldworks.DocumentFile content;
        private readonly bool readOnly;
        private readonly List<KeyValuePair<string, string>> changedReferences = new List<KeyValuePair<string, string>>();
        private bool closed;

        public DocumentManagerDocument(DocumentManager manager, string path, sldworks.DocumentFile content, bool readOnly)
        {
            this.manager = manager;
            FullName = path;
            this.content = content;
            this.readOnly = readOnly;
        }

        public string FullName { get; private set; }
        public ISwDMConfigurationMgr ConfigurationManager { get { return this; } }

        public void CloseDoc()
        {
            closed = true;
        }

        #region Custom properties
        internal string Get(string configuration, string name, out SwDmCustomInfoType type)
        {
            var property = content.Properties.FirstOrDefault(p => p.Configuration == configuration && string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
            type = property == null ? SwDmCustomInfoType.swDmCustomInfoUnknown : (SwDmCustomInfoType)property.Type;
            return property == null ? null : property.Value;
        }

        internal string[] Names(string configuration)
        {
            var names = content.Properties.Where(p => p.Configuration == configuration).Select(p => p.Name).ToArray();
            return names.Length == 0 ? null : names;
        }

        internal bool Add(string configuration, string name, SwDmCustomInfoType type, string value)
        {
            SwDmCustomInfoType existing;
            if (Get(configuration, name, out existing) != null)
                return false;
            content.Properties.Add(new sldworks.PropertyData(configuration, name, (int)type, value ?? string.Empty));
            return true;
        }

        internal bool Set(string configuration, string name, string value)
        {
            var property = content.Properties.FirstOrDefault(p => p.Configuration == configuration && string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
            if (property == null)
                return false;
            property.Value = value ?? string.Empty;
            return true;
        }

        internal bool Delete(string configuration, string name)
        {
            return content.Properties.RemoveAll(p => p.Configuration == configuration && string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)) > 0;
        }

        public string GetCustomProperty(string FieldName, out SwDmCustomInfoType FieldType) { return Get(string.Empty, FieldName, out FieldType); }
        public object GetCustomPropertyNames() { return Names(string.Empty); }
        public bool AddCustomProperty(string FieldName, SwDmCustomInfoType FieldType, string FieldValue) { return Add(string.Empty, FieldName, FieldType, FieldValue); }
        public bool SetCustomProperty(string FieldName, string FieldValue) { return Set(string.Empty, FieldName, FieldValue); }
        public bool DeleteCustomProperty(string FieldName) { return Delete(string.Empty, FieldName); }
        public string GetInvisibleCustomProperty(string FieldName, out SwDmCustomInfoType FieldType) { return Get(Invisible, FieldName, out FieldType); }
        public object GetInvisibleCustomPropertyNames() { return Names(Invisible); }
        public bool AddInvisibleCustomProperty(string FieldName, SwDmCustomInfoType FieldType, string FieldValue) { return Add(Invisible, FieldName, FieldType, FieldValue); }
        public bool SetInvisibleCustomProperty(string FieldName, string FieldValue) { return Set(Invisible, FieldName, FieldValue); }
        #endregion

        #region Configurations
        private string[] ConfigurationNames { get { return content.Configurations.DefaultIfEmpty("Default").ToArray(); } }

        /// <summary>
        /// The stub reports the first stored configuration as active, or "Default" when the file
        /// lists none, whereas the Document Manager returns the configuration that was active when
        /// the file was last saved.
        /// </summary>
        public string GetActiveConfigurationName() { return ConfigurationNames[0]; }
        public int GetConfigurationCount() { return ConfigurationNames.Length; }
        public object GetConfigurationNames() { return ConfigurationNames; }

        public object GetConfigurationByName(string ConfigName)
        {
            return ConfigurationNames.Contains(ConfigName) ? new DocumentManagerConfiguration(this, ConfigName) : null;
        }

        internal object[] Components()
        {
            return CurrentComponents().Select(c => (object)new DocumentManagerComponent(manager, c)).ToArray();
        }
        #endregion

        #region References
        private string Replaced(string path)
        {
            var change = changedReferences.LastOrDefault(c => string.Equals(c.Key, path, StringComparison.OrdinalIgnoreCase));
            return change.Key == null ? path : change.Value;
        }

        private IEnumerable<string> CurrentComponents()
        {
            return content.Components.Select(c => Replaced(c.FileName)).Distinct(StringComparer.OrdinalIgnoreCase);
        }

        // The referenced files; a file that is missing reports error 2.
        public object GetAllExternalReferences4(SwDMSearchOption pSrcOption, out object brokenRefVar, out object isVirtual, out object timeStamp)
        {
            // pSrcOption is never read here, so a reference counts as broken (2) whenever its
            // stored path, after any pending ReplaceReference, does not exist. The Document
            // Manager instead first looks for a missing reference through the search option's
            // paths before reporting it as broken.
            var files = CurrentComponents().ToArray();
            brokenRefVar = files.Select(f => File.Exists(f) ? 0 : 2).ToArray();
            isVirtual = files.Select(f => Path.GetFileName(f).Contains("^")).ToArray();
            timeStamp = files.Select(f => File.Exists(f) ? File.GetLastWriteTimeUtc(f).ToFileTimeUtc() : 0L).ToArray();
            return files.Length == 0 ? null : files;
        }

        public void ReplaceReference(string OriginalPath, string NewPath)
        {
            changedReferences.Add(new KeyValuePair<string, string>(OriginalPath, NewPath));
        }

        public void GetChangedReferences(out object originalReferences, out object newReferences)
        {
            originalReferences = changedReferences.Count == 0 ? null : changedReferences.Select(c => c.Key).ToArray();
            newReferences = changedReferences.Count == 0 ? null : changedReferences.Select(c => c.Value).ToArray();
        }

        // The component tree, read from the referenced files.
        public void GetXmlStream(string fileName, out SwDmXmlDataError result)
        {
            if (content.Components.Count == 0)
            {
                result = SwDmXmlDataError.swDmXmlDataErrorNoData;
                return;
            }
            var root = new XElement("DataFile", CurrentComponents().Select(c => ComponentElement(c, new HashSet<string>(StringComparer.OrdinalIgnoreCase))));
            new XDocument(root).Save(fileName);
            result = SwDmXmlDataError.swDmXmlDataErrorNone;
        }

        private static XElement ComponentElement(string path, HashSet<string> seen)
        {
            var element = new XElement("Component", new XAttribute("Path", path), new XAttribute("Virtual", Path.GetFileName(path).Contains("^")));
            if (seen.Add(path) && File.Exists(path))
                element.Add(sldworks.DocumentFile.Read(path).Components.Select(c => ComponentElement(c.FileName, seen)));
            return element;
        }
        #endregion

        #region Saving
        public SwDmDocumentSaveError Save()
        {
            return readOnly || closed ? SwDmDocumentSaveError.swDmDocumentSaveErrorReadOnly : Write(FullName);
        }

        public SwDmDocumentSaveError SaveAs(string NewFullName)
        {
            if (closed)
                return SwDmDocumentSaveError.swDmDocumentSaveErrorFail;
            var result = Write(Path.GetFullPath(NewFullName));
            if (result == SwDmDocumentSaveError.swDmDocumentSaveErrorNone)
                FullName = Path.GetFullPath(NewFullName);
            return result;
        }

        // The file with the replaced references applied.
        private SwDmDocumentSaveError Write(string path)
        {
            var components = content.Components.Select(c => new sldworks.ComponentData(Replaced(c.FileName), c.Transform)).ToList();
            content.Components.Clear();
            content.Components.AddRange(components);
            changedReferences.Clear();
            content.Write(path);
            return SwDmDocumentSaveError.swDmDocumentSaveErrorNone;
        }
        #endregion

        #region Previews, sheets, version
        private object Preview(string format, out SwDmPreviewError result)
        {
            byte[] bytes;
            result = content.Previews.TryGetValue(format, out bytes) ? SwDmPreviewError.swDmPreviewErrorNone : SwDmPreviewError.swDmPreviewErrorNoPreview;
            return bytes;
        }

        public object GetPreviewPNGBitmapBytes(out SwDmPreviewError result) { return Preview("png", out result); }
        public object GetPreviewBitmapBytes(out SwDmPreviewError result) { return Preview("bmp", out result); }

        // OLE pictures need Windows: the stand-in hands out none.
        public object GetPreviewPNGBitmap(out SwDmPreviewError result) { result = SwDmPreviewError.swDmPreviewErrorNoPreview; return null; }
        public object GetPreviewBitmap(out SwDmPreviewError result) { result = SwDmPreviewError.swDmPreviewErrorNoPreview; return null; }

        public object GetSheetNames()
        {
            return content.Sheets.Count == 0 ? null : content.Sheets.Select(s => s.Key).ToArray();
        }

        // 1 when the sheet exists; its properties start with the paper size.
        public int GetSheetProperties(string SheetName, out object Properties)
        {
            var sheet = content.Sheets.FirstOrDefault(s => s.Key == SheetName);
            // The stub's array holds only the sheet's one stored number. The Document Manager's
            // array carries further entries after the paper size, such as the sheet's scale and
            // dimensions, so code that reads a later index gets an IndexOutOfRangeException here.
            Properties = sheet.Key == null ? null : new double[] { sheet.Value };
            return sheet.Key == null ? 0 : 1;
        }

        public int GetVersion()
        {
            return content.Version;
        }
        #endregion
    }

    internal sealed class DocumentManagerConfiguration : ISwDMConfiguration14
    {
        private readonly DocumentManagerDocument document;
        private readonly string name;

        public DocumentManagerConfiguration(DocumentManagerDocument document, string name)
        {
            this.document = document;
            this.name = name;
        }

        public bool AddCustomProperty(string FieldName, SwDmCustomInfoType FieldType, string FieldValue) { return document.Add(name, FieldName, FieldType, FieldValue); }
        public bool DeleteCustomProperty(string FieldName) { return document.Delete(name, FieldName); }
        public string GetCustomProperty(string FieldName, out SwDmCustomInfoType FieldType) { return document.Get(name, FieldName, out FieldType); }
        public string GetCustomProperty2(string FieldName, out SwDmCustomInfoType FieldType) { return document.Get(name, FieldName, out FieldType); }
        public object GetCustomPropertyNames() { return document.Names(name); }
        public bool SetCustomProperty(string FieldName, string FieldValue) { return document.Set(name, FieldName, FieldValue); }
        public object GetComponents() { return document.Components(); }
    }
}
