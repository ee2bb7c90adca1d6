// Stand-in for SolidWorks documents (parts, assemblies, drawings) and the objects they hand out.
// A document lives in the stand-in application, is saved as DocumentFile text and raises the
// destroy notification when it is closed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    internal abstract class ModelDocument : ModelDoc2, ModelDocExtension
    {
        protected readonly SldWorksClass application;
        private readonly Dictionary<int, object> preferences = new Dictionary<int, object>();
        private string pathName;
        private readonly string newTitle;
        private string saveAsFileName;
        internal readonly List<FeatureImpl> Features = new List<FeatureImpl>();
        internal readonly List<ConfigurationImpl> Configurations = new List<ConfigurationImpl>();
        internal readonly List<PropertyData> Properties = new List<PropertyData>();
        internal readonly Dictionary<string, byte[]> Storages = new Dictionary<string, byte[]>();
        private readonly Dictionary<string, StorageStream> openStorages = new Dictionary<string, StorageStream>();
        internal readonly SelectionManagerImpl Selection = new SelectionManagerImpl();
        private readonly ModelViewImpl view = new ModelViewImpl();
        private readonly FeatureManagerImpl featureManager;
        internal readonly SketchManagerImpl Sketches;
        private readonly ConfigurationManagerImpl configurationManager;
        private int locks;

        protected ModelDocument(SldWorksClass application, string pathName, string newTitle, DocumentFile content, bool readOnly)
        {
            this.application = application;
            this.pathName = pathName ?? string.Empty;
            this.newTitle = newTitle;
            IsReadOnly = readOnly;
            Visible = true;
            featureManager = new FeatureManagerImpl(this);
            Sketches = new SketchManagerImpl(this);
            configurationManager = new ConfigurationManagerImpl(this);
            Load(content);
        }

        internal abstract swDocumentTypes_e DocumentType { get; }

        internal bool IsReadOnly;

        internal ConfigurationImpl ActiveConfiguration;

        internal void Load(DocumentFile content)
        {
            Features.Clear();
            Configurations.Clear();
            Properties.Clear();
            if (content.Features.Count == 0)
            {
                Features.Add(new FeatureImpl(this, "Front Plane", "RefPlane", "normal=0,0,1"));
                Features.Add(new FeatureImpl(this, "Top Plane", "RefPlane", "normal=0,1,0"));
                Features.Add(new FeatureImpl(this, "Right Plane", "RefPlane", "normal=1,0,0"));
                Features.Add(new FeatureImpl(this, "Origin", "OriginProfileFeature", string.Empty));
            }
            Features.AddRange(content.Features.Select(f => new FeatureImpl(this, f.Name, f.TypeName, f.Parameters)));
            foreach (var name in content.Configurations.DefaultIfEmpty("Default"))
                Configurations.Add(new ConfigurationImpl(this, name));
            ActiveConfiguration = Configurations[0];
            Properties.AddRange(content.Properties);
            Storages.Clear();
            foreach (var storage in content.Storages)
                Storages[storage.Key] = storage.Value;
            LoadComponents(content);
        }

        protected virtual void LoadComponents(DocumentFile content)
        {
        }

        protected virtual void SaveComponents(DocumentFile content)
        {
        }

        // The version that this stand-in writes into the files it saves.
        internal const int SavedVersion = 1;

        internal DocumentFile ToFile()
        {
            var content = new DocumentFile { Type = DocumentType, Version = SavedVersion };
            content.Previews["png"] = RenderPreview();
            content.Configurations.AddRange(Configurations.Select(c => c.Name));
            content.Features.AddRange(Features.Select(f => new FeatureData(f.Name, f.TypeName, f.Parameters)));
            content.Properties.AddRange(Properties);
            foreach (var storage in Storages)
                content.Storages[storage.Key] = storage.Value;
            SaveComponents(content);
            return content;
        }

        // A preview picture of the feature tree: one bar per feature.
        private byte[] RenderPreview()
        {
            using (var bitmap = new System.Drawing.Bitmap(64, 64))
            using (var graphics = System.Drawing.Graphics.FromImage(bitmap))
            using (var stream = new MemoryStream())
            {
                graphics.Clear(System.Drawing.Color.White);
                for (int i = 0; i < Features.Count && i < 12; i++)
                    graphics.FillRectangle(System.Drawing.Brushes.SteelBlue, 4, 4 + i * 5, 8 + Features[i].Name.Length * 2, 3);
                bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                return stream.ToArray();
            }
        }

        internal bool Matches(string name)
        {
            return string.Equals(pathName, name, StringComparison.OrdinalIgnoreCase)
                || (pathName.Length > 0 && string.Equals(Path.GetFileName(pathName), name, StringComparison.OrdinalIgnoreCase))
                || string.Equals(GetTitle(), name, StringComparison.OrdinalIgnoreCase);
        }

        // Notifications that the document kinds raise through their own events.
        internal abstract int RaiseDestroy(int destroyType);
        internal virtual int RaiseFileSave(string fileName) { return 0; }
        // A feature, property or component was added or changed.
        internal virtual void RaiseModify() { }
        internal virtual int RaiseFileSaveAs(string fileName) { return 0; }
        internal virtual void RaiseFileSavePost(int saveType, string fileName) { }
        internal virtual void RaiseFileReload(bool before) { }

        #region ModelDoc2
        public object ActiveView { get { return view; } }
        public ConfigurationManager ConfigurationManager { get { return configurationManager; } }
        public ModelDocExtension Extension { get { return this; } }
        public FeatureManager FeatureManager { get { return featureManager; } }
        public SketchManager SketchManager { get { return Sketches; } }
        public object SelectionManager { get { return Selection; } }
        public bool Visible { get; set; }

        public object AddConfiguration3(string Name, string Comment, string AlternateName, int Options)
        {
            if (Configurations.Any(c => c.Name == Name))
                return null;
            var configuration = new ConfigurationImpl(this, Name);
            Configurations.Add(configuration);
            if ((Options & (int)swConfigurationOptions2_e.swConfigOption_DontActivate) == 0)
                ActiveConfiguration = configuration;
            return configuration;
        }

        public void ClearSelection2(bool All)
        {
            Selection.Clear();
        }

        public object FirstFeature()
        {
            return Features.FirstOrDefault();
        }

        public object GetActiveConfiguration()
        {
            return ActiveConfiguration;
        }

        public int GetBlockingState()
        {
            return 0;
        }

        public object GetConfigurationByName(string Name)
        {
            return Configurations.FirstOrDefault(c => c.Name == Name);
        }

        public Configuration IGetConfigurationByName(string Name)
        {
            return (Configuration)GetConfigurationByName(Name);
        }

        public object GetConfigurationNames()
        {
            return Configurations.Select(c => c.Name).ToArray();
        }

        /// <summary>
        /// Parts and drawings in this stub always give null. SolidWorks lists a drawing's
        /// referenced models here.
        /// </summary>
        public virtual object GetDependencies2(bool Traverseflag, bool Searchflag, bool AddReadOnlyInfo)
        {
            return null;
        }

        public object GetNext()
        {
            return application.NextDocument(this);
        }

        public string GetPathName()
        {
            return pathName;
        }

        public string GetTitle()
        {
            return pathName.Length > 0 ? Path.GetFileName(pathName) : newTitle;
        }

        public int GetType()
        {
            return (int)DocumentType;
        }

        /// <summary>
        /// In this stub, a preference that was never set reads as 0, an empty string or false, and
        /// every setter returns true. SolidWorks reads the document's own settings, which start
        /// from its template.
        /// </summary>
        public double GetUserPreferenceDoubleValue(int UserPreferenceValue) { return Preference(UserPreferenceValue, 0.0); }
        public int GetUserPreferenceIntegerValue(int UserPreferenceValue) { return Preference(UserPreferenceValue, 0); }
        public string GetUserPreferenceStringValue(int UserPreference) { return Preference(UserPreference, string.Empty); }
        public bool GetUserPreferenceToggle(int UserPreferenceToggle) { return Preference(UserPreferenceToggle, false); }
        public bool SetUserPreferenceDoubleValue(int UserPreferenceValue, double Value) { preferences[UserPreferenceValue] = Value; return true; }
        public bool SetUserPreferenceIntegerValue(int UserPreferenceValue, int Value) { preferences[UserPreferenceValue] = Value; return true; }
        public bool SetUserPreferenceStringValue(int UserPreference, string Value) { preferences[UserPreference] = Value; return true; }
        public void SetUserPreferenceToggle(int UserPreferenceValue, bool OnFlag) { preferences[UserPreferenceValue] = OnFlag; }

        private T Preference<T>(int key, T fallback)
        {
            object value;
            return preferences.TryGetValue(key, out value) ? (T)value : fallback;
        }

        // A stream of the document's storage: empty for writing, its saved bytes for reading
        // (none when it was never written).
        public object IGet3rdPartyStorage(string StreamName, bool IsStoring)
        {
            byte[] saved = null;
            if (!IsStoring && !Storages.TryGetValue(StreamName, out saved))
                return null;
            var stream = new StorageStream(IsStoring ? new byte[0] : saved);
            openStorages[StreamName] = stream;
            return stream;
        }

        // What was written goes into the document, which keeps it when saved.
        public bool IRelease3rdPartyStorage(string StreamName)
        {
            StorageStream stream;
            if (!openStorages.TryGetValue(StreamName, out stream))
                return false;
            openStorages.Remove(StreamName);
            if (stream.Written)
            {
                Storages[StreamName] = stream.ToArray();
                RaiseModify();
            }
            return true;
        }

        public bool IsExploded()
        {
            return false;
        }

        public bool IsOpenedReadOnly()
        {
            return IsReadOnly;
        }

        /// <summary>
        /// This stub only counts the calls. SolidWorks blocks user interaction with the document
        /// while it is locked.
        /// </summary>
        public void Lock()
        {
            locks++;
        }

        public void UnLock()
        {
            locks--;
        }

        public int ReloadOrReplace(bool ReadOnly, string ReplaceFileName, bool DontSave)
        {
            if (!File.Exists(ReplaceFileName))
                return 1;
            RaiseFileReload(true);
            pathName = ReplaceFileName;
            IsReadOnly = ReadOnly;
            Load(DocumentFile.Read(ReplaceFileName));
            RaiseFileReload(false);
            return (int)swComponentReloadError_e.swReloadOkay;
        }

        public bool Save3(int Options, ref int Errors, ref int Warnings)
        {
            Warnings = 0;
            if (pathName.Length == 0)
            {
                Errors = (int)swFileSaveError_e.swFileNameEmpty;
                return false;
            }
            if (IsReadOnly)
            {
                Errors = (int)swFileSaveError_e.swReadOnlySaveError;
                return false;
            }
            RaiseFileSave(pathName);
            ToFile().Write(pathName);
            Errors = 0;
            RaiseFileSavePost((int)swFileSaveTypes_e.swFileSave, pathName);
            return true;
        }

        public bool SetSaveAsFileName(string FileName)
        {
            saveAsFileName = FileName;
            return true;
        }

        public bool ShowConfiguration2(string ConfigurationName)
        {
            var configuration = Configurations.FirstOrDefault(c => c.Name == ConfigurationName);
            if (configuration == null)
                return false;
            ActiveConfiguration = configuration;
            return true;
        }

        public void ShowNamedView2(string VName, int ViewId)
        {
            view.ViewName = ViewId >= 0 ? ViewId.ToString(CultureInfo.InvariantCulture) : VName;
        }

        /// <summary>
        /// This stub always gives an empty array. SolidWorks lists the versions the document was
        /// saved in.
        /// </summary>
        public object VersionHistory()
        {
            return new string[0];
        }

        public void WindowRedraw()
        {
            view.Redraws++;
        }

        public void EditSketch()
        {
            // This stub always throws. SolidWorks opens the selected sketch for editing.
            throw new NotSupportedException("Editing an existing sketch is not in the stand-in.");
        }

        public void ViewZoomtofit2()
        {
            view.Redraws++;
        }
        #endregion

        #region ModelDocExtension
        public CustomPropertyManager CustomPropertyManager(string ConfigName)
        {
            return new CustomPropertyManagerImpl(this, ConfigName ?? string.Empty);
        }

        // A feature is referred to by its name; a deleted one is no longer found.
        public object GetObjectByPersistReference3(object PersistId, out int ErrorCode)
        {
            var text = System.Text.Encoding.UTF8.GetString((byte[])PersistId);
            var feature = text.StartsWith("feature:", StringComparison.Ordinal) ? Features.FirstOrDefault(f => f.Name == text.Substring(8)) : null;
            ErrorCode = (int)(feature == null ? swPersistReferencedObjectStates_e.swPersistReferencedObject_Deleted : swPersistReferencedObjectStates_e.swPersistReferencedObject_Ok);
            return feature;
        }

        public object GetPersistReference3(object Dispatch)
        {
            var feature = Dispatch as FeatureImpl;
            return feature == null || !Features.Contains(feature) ? null : System.Text.Encoding.UTF8.GetBytes("feature:" + feature.Name);
        }

        /// <summary>
        /// This stub accepts a name only when its extension gives the document's own type, and it
        /// ignores Version and ExportData. SolidWorks also exports to other formats chosen by the
        /// extension.
        /// </summary>
        public bool SaveAs(string Name, int Version, int Options, object ExportData, ref int Errors, ref int Warnings)
        {
            Warnings = 0;
            bool copy = (Options & (int)swSaveAsOptions_e.swSaveAsOptions_Copy) != 0;
            if (string.IsNullOrEmpty(Name) || DocumentFile.TypeOfExtension(Name) != DocumentType)
            {
                Errors = (int)swFileSaveError_e.swGenericSaveError;
                return false;
            }
            saveAsFileName = null;
            if (RaiseFileSaveAs(Name) != 0 && saveAsFileName != null)
                Name = saveAsFileName;
            string target = Path.GetFullPath(Name);
            ToFile().Write(target);
            if (!copy)
            {
                pathName = target;
                IsReadOnly = false;
            }
            Errors = 0;
            RaiseFileSavePost((int)(copy ? swFileSaveTypes_e.swFileSaveAsCopy : swFileSaveTypes_e.swFileSaveAs), target);
            return true;
        }

        /// <summary>
        /// This stub looks up features by name only, ignores Type, the coordinates, Callout and
        /// SelectOption, and records every selection as a datum plane. SolidWorks selects any
        /// entity of the given type.
        /// </summary>
        public bool SelectByID2(string Name, string Type, double X, double Y, double Z, bool Append, int Mark, object Callout, int SelectOption)
        {
            var feature = Features.FirstOrDefault(f => f.Name == Name);
            if (feature == null)
                return false;
            return Selection.Select(feature, Append, Mark, (int)swSelectType_e.swSelDATUMPLANES);
        }
        #endregion
    }

    internal sealed class PartDocument : ModelDocument, PartDoc
    {
        public PartDocument(SldWorksClass application, string pathName, string newTitle, DocumentFile content, bool readOnly)
            : base(application, pathName, newTitle, content, readOnly)
        {
        }

        internal override swDocumentTypes_e DocumentType { get { return swDocumentTypes_e.swDocPART; } }

        public event DPartDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        public event DPartDocEvents_ModifyNotifyEventHandler ModifyNotify;
        public event DPartDocEvents_FileReloadNotifyEventHandler FileReloadNotify;
        public event DPartDocEvents_FileReloadPreNotifyEventHandler FileReloadPreNotify;
        public event DPartDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        public event DPartDocEvents_FileSaveNotifyEventHandler FileSaveNotify;
        public event DPartDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        public event DPartDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        public event DPartDocEvents_LoadFromStorageNotifyEventHandler LoadFromStorageNotify;
        public event DPartDocEvents_SaveToStorageNotifyEventHandler SaveToStorageNotify;

        internal override int RaiseDestroy(int destroyType) { var h = DestroyNotify2; return h == null ? 0 : h(destroyType); }
        internal override void RaiseModify() { var h = ModifyNotify; if (h != null) h(); }
        internal override int RaiseFileSave(string fileName) { var h = FileSaveNotify; return h == null ? 0 : h(fileName); }
        internal override int RaiseFileSaveAs(string fileName) { var h = FileSaveAsNotify2; return h == null ? 0 : h(fileName); }
        internal override void RaiseFileSavePost(int saveType, string fileName) { var h = FileSavePostNotify; if (h != null) h(saveType, fileName); }
        internal override void RaiseFileReload(bool before)
        {
            var h = before ? (Delegate)FileReloadPreNotify : FileReloadNotify;
            if (h != null) h.DynamicInvoke();
        }

        public object FeatureByName(string Name)
        {
            return Features.FirstOrDefault(f => f.Name == Name);
        }

        // The bodies of its extrusions, each from the extrusion's first profile.
        public object GetBodies2(int BodyType, bool BVisibleOnly)
        {
            // This stub ignores BodyType and BVisibleOnly, which SolidWorks uses to filter the
            // bodies it returns.
            var bodies = Features.Where(f => f.TypeName == "Extrusion").Select(f => (object)new BodyImpl(this, f.Name,
                Profile.Parse(FeatureParameters.Get(f.Parameters, "profiles").Split('/')[0]),
                Vec.Parse(FeatureParameters.Get(f.Parameters, "direction")),
                double.Parse(FeatureParameters.Get(f.Parameters, "depth"), System.Globalization.CultureInfo.InvariantCulture))).ToArray();
            return bodies.Length == 0 ? null : bodies;
        }

        // A new part, the mirror image of this one about the selected plane, becomes the active
        // document.
        public void MirrorPart()
        {
            var plane = Selection.Items.OfType<FeatureImpl>().FirstOrDefault(f => f.TypeName == "RefPlane");
            if (plane == null)
                return;
            var mirror = application.AddNew(swDocumentTypes_e.swDocPART, "Mirror" + GetTitle());
            mirror.Features.Add(new FeatureImpl(mirror, "Mirror-" + GetTitle(), "MirrorStock", "part=" + GetPathName() + ";plane=" + plane.Name));
        }
    }

    internal sealed class AssemblyDocument : ModelDocument, AssemblyDoc
    {
        internal readonly List<ComponentImpl> Components = new List<ComponentImpl>();

        public AssemblyDocument(SldWorksClass application, string pathName, string newTitle, DocumentFile content, bool readOnly)
            : base(application, pathName, newTitle, content, readOnly)
        {
        }

        internal override swDocumentTypes_e DocumentType { get { return swDocumentTypes_e.swDocASSEMBLY; } }

        public event DAssemblyDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        public event DAssemblyDocEvents_ModifyNotifyEventHandler ModifyNotify;
        public event DAssemblyDocEvents_FileSaveNotifyEventHandler FileSaveNotify;
        public event DAssemblyDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        public event DAssemblyDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;

        internal override int RaiseDestroy(int destroyType) { var h = DestroyNotify2; return h == null ? 0 : h(destroyType); }
        internal override void RaiseModify() { var h = ModifyNotify; if (h != null) h(); }
        internal override int RaiseFileSave(string fileName) { var h = FileSaveNotify; return h == null ? 0 : h(fileName); }
        internal override int RaiseFileSaveAs(string fileName) { var h = FileSaveAsNotify2; return h == null ? 0 : h(fileName); }
        internal override void RaiseFileSavePost(int saveType, string fileName) { var h = FileSavePostNotify; if (h != null) h(saveType, fileName); }

        protected override void LoadComponents(DocumentFile content)
        {
            Components.Clear();
            Components.AddRange(content.Components.Select(c => new ComponentImpl(this, c.FileName, c.Transform)));
        }

        protected override void SaveComponents(DocumentFile content)
        {
            content.Components.AddRange(Components.Select(c => new ComponentData(c.FileName, c.Transform)));
        }

        public bool EnableAssemblyRebuild { get; set; }

        // Inserts one component per file; a file that neither is open nor exists fails the call.
        public object AddComponents3(object Names, object Transforms, object CoordinateSystemNames)
        {
            // This stub ignores CoordinateSystemNames. SolidWorks uses them to place components
            // relative to named coordinate systems.
            var names = (string[])Names;
            var transforms = (double[])Transforms;
            if (names == null || transforms == null || transforms.Length < names.Length * 16)
                return null;
            if (names.Any(n => application.FindDocument(n) == null && !File.Exists(n)))
                return null;
            var added = new List<object>();
            for (int i = 0; i < names.Length; i++)
            {
                var transform = new double[16];
                Array.Copy(transforms, i * 16, transform, 0, 16);
                var component = new ComponentImpl(this, Path.GetFullPath(names[i]), transform);
                Components.Add(component);
                added.Add(component);
            }
            return added.ToArray();
        }

        public object FeatureByName(string Name)
        {
            return Features.FirstOrDefault(f => f.Name == Name);
        }

        /// <summary>
        /// This stub does nothing and reports success. SolidWorks shows or hides the exploded view.
        /// </summary>
        public bool ShowExploded(bool ShowIt)
        {
            return true;
        }

        // Pairs of file name and full path; with traverse, the components of the components too.
        public override object GetDependencies2(bool Traverseflag, bool Searchflag, bool AddReadOnlyInfo)
        {
            var result = new List<string>();
            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            CollectDependencies(Components.Select(c => c.FileName), Traverseflag, seen, result);
            return result.ToArray();
        }

        private static void CollectDependencies(IEnumerable<string> files, bool traverse, HashSet<string> seen, List<string> result)
        {
            foreach (var file in files)
            {
                if (!seen.Add(file))
                    continue;
                result.Add(Path.GetFileName(file));
                result.Add(file);
                if (traverse && File.Exists(file))
                    CollectDependencies(DocumentFile.Read(file).Components.Select(c => c.FileName), true, seen, result);
            }
        }
    }

    internal sealed class DrawingDocument : ModelDocument, DrawingDoc
    {
        public DrawingDocument(SldWorksClass application, string pathName, string newTitle, DocumentFile content, bool readOnly)
            : base(application, pathName, newTitle, content, readOnly)
        {
        }

        internal override swDocumentTypes_e DocumentType { get { return swDocumentTypes_e.swDocDRAWING; } }

        public event DDrawingDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        public event DDrawingDocEvents_ModifyNotifyEventHandler ModifyNotify;
        public event DDrawingDocEvents_FileReloadNotifyEventHandler FileReloadNotify;
        public event DDrawingDocEvents_FileReloadPreNotifyEventHandler FileReloadPreNotify;
        public event DDrawingDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        public event DDrawingDocEvents_FileSaveNotifyEventHandler FileSaveNotify;
        public event DDrawingDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        public event DDrawingDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        public event DDrawingDocEvents_LoadFromStorageNotifyEventHandler LoadFromStorageNotify;
        public event DDrawingDocEvents_SaveToStorageNotifyEventHandler SaveToStorageNotify;

        internal override int RaiseDestroy(int destroyType) { var h = DestroyNotify2; return h == null ? 0 : h(destroyType); }
        internal override void RaiseModify() { var h = ModifyNotify; if (h != null) h(); }
        internal override int RaiseFileSave(string fileName) { var h = FileSaveNotify; return h == null ? 0 : h(fileName); }
        internal override int RaiseFileSaveAs(string fileName) { var h = FileSaveAsNotify2; return h == null ? 0 : h(fileName); }
        internal override void RaiseFileSavePost(int saveType, string fileName) { var h = FileSavePostNotify; if (h != null) h(saveType, fileName); }
        internal override void RaiseFileReload(bool before)
        {
            var h = before ? (Delegate)FileReloadPreNotify : FileReloadNotify;
            if (h != null) h.DynamicInvoke();
        }

        /// <summary>
        /// This stub always gives null. SolidWorks returns the drawing's active view.
        /// </summary>
        public object ActiveDrawingView { get { return null; } }

        internal readonly List<SheetImpl> Sheets = new List<SheetImpl>();
        private SheetImpl currentSheet;

        // Its sheets with their paper sizes; a new drawing has one.
        protected override void LoadComponents(DocumentFile content)
        {
            Sheets.Clear();
            Sheets.AddRange(content.Sheets.DefaultIfEmpty(new KeyValuePair<string, int>("Sheet1", 0)).Select(s => new SheetImpl(s.Key, s.Value)));
            currentSheet = Sheets[0];
        }

        protected override void SaveComponents(DocumentFile content)
        {
            content.Sheets.AddRange(Sheets.Select(s => new KeyValuePair<string, int>(s.Name, s.PaperSize)));
        }

        public bool ActivateSheet(string Name)
        {
            var sheet = Sheets.FirstOrDefault(s => s.Name == Name);
            if (sheet == null)
                return false;
            currentSheet = sheet;
            return true;
        }

        /// <summary>
        /// This stub does nothing. SolidWorks leaves sheet-format editing and returns to editing
        /// the sheet.
        /// </summary>
        public void EditSheet()
        {
        }

        public object FeatureByName(string Name)
        {
            return Features.FirstOrDefault(f => f.Name == Name);
        }

        public object GetCurrentSheet()
        {
            return currentSheet;
        }

        // The current sheet comes first, as a view of its own; the stand-in's sheets hold no
        // drawing views.
        public object GetFirstView()
        {
            return new ViewImpl { Name = currentSheet.Name };
        }

        public object GetSheetNames()
        {
            return Sheets.Select(s => s.Name).ToArray();
        }
    }

    // A drawing sheet: its name, paper size and the anchors of its tables (at the sheet's origin
    // until moved).
    internal sealed class SheetImpl : Sheet
    {
        private readonly Dictionary<int, TableAnchorImpl> anchors = new Dictionary<int, TableAnchorImpl>();

        public SheetImpl(string name, int paperSize)
        {
            Name = name;
            PaperSize = paperSize;
        }

        public readonly string Name;
        public readonly int PaperSize;

        public string GetName() { return Name; }
        // Paper size, template, scale 1:1 (the stand-in's sheets are not scaled), first angle.
        public object GetProperties() { return new double[] { PaperSize, 0, 1, 1, 0 }; }

        public TableAnchor TableAnchor(int Type)
        {
            TableAnchorImpl anchor;
            if (!anchors.TryGetValue(Type, out anchor))
                anchors[Type] = anchor = new TableAnchorImpl();
            return anchor;
        }
    }

    internal sealed class TableAnchorImpl : TableAnchor
    {
        public object Position { get; set; } = new double[3];
    }

    internal sealed class ViewImpl : View
    {
        public bool FocusLocked { get; set; }
        public string Name { get; set; }
        public object GetNextView() { return null; }
    }
}
