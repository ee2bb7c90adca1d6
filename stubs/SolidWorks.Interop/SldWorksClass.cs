// Stand-in for SolidWorks itself (the application behind SldWorks): created by New SldWorksClass or
// through its ProgId, and registered as the running "SldWorks.Application" when created, as
// SolidWorks does. It holds the open documents, the user preferences and a frame window (a
// WinForms window of this process), and stands for its process with a child process that ends
// when the application exits.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    [ProgId(ProgId)]
    public class SldWorksClass : SldWorks
    {
        internal const string ProgId = "SldWorks.Application";

        private readonly List<ModelDocument> documents = new List<ModelDocument>();
        private readonly Dictionary<int, object> preferences = new Dictionary<int, object>();
        private readonly Dictionary<swDocumentTypes_e, int> newDocumentCounts = new Dictionary<swDocumentTypes_e, int>();
        private readonly HashSet<swDocumentTypes_e> hiddenTypes = new HashSet<swDocumentTypes_e>();
        private ModelDocument activeDocument;
        private FrameImpl frame;
        private Process process;
        private string workingDirectory = Environment.CurrentDirectory;
        private string missingReferencePath;

        public SldWorksClass()
        {
            ComRuntime.ComRuntime.RegisterActiveObject(ProgId, this);
            FrameWidth = 1024;
            FrameHeight = 768;
            // The default templates that come with the stand-in, as an installation brings its own.
            var templates = Path.Combine(Path.GetDirectoryName(typeof(SldWorksClass).Assembly.Location), "Templates");
            preferences[(int)swUserPreferenceStringValue_e.swDefaultTemplatePart] = Path.Combine(templates, "Part.prtdot");
            preferences[(int)swUserPreferenceStringValue_e.swDefaultTemplateAssembly] = Path.Combine(templates, "Assembly.asmdot");
            preferences[(int)swUserPreferenceStringValue_e.swDefaultTemplateDrawing] = Path.Combine(templates, "Drawing.drwdot");
        }

        public event DSldWorksEvents_DocumentLoadNotify2EventHandler DocumentLoadNotify2;
        public event DSldWorksEvents_FileOpenPreNotifyEventHandler FileOpenPreNotify;
        public event DSldWorksEvents_FileOpenPostNotifyEventHandler FileOpenPostNotify;
        public event DSldWorksEvents_FileNewPreNotifyEventHandler FileNewPreNotify;
        public event DSldWorksEvents_FileNewNotify2EventHandler FileNewNotify2;
        /// <summary>
        /// ReferenceNotFoundNotify, PromptForFilenameNotify, BeginTranslationNotify and
        /// EndTranslationNotify are declared, but nothing in this class raises them. SolidWorks
        /// raises them when a reference is missing, when it asks for a file name, and around an
        /// import or export.
        /// </summary>
        public event DSldWorksEvents_ReferenceNotFoundNotifyEventHandler ReferenceNotFoundNotify;
        public event DSldWorksEvents_PromptForFilenameNotifyEventHandler PromptForFilenameNotify;
        public event DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler ActiveModelDocChangeNotify;
        public event DSldWorksEvents_DestroyNotifyEventHandler DestroyNotify;
        public event DSldWorksEvents_BeginTranslationNotifyEventHandler BeginTranslationNotify;
        public event DSldWorksEvents_EndTranslationNotifyEventHandler EndTranslationNotify;

        public bool CommandInProgress { get; set; }
        public bool UserControl { get; set; }
        public bool UserControlBackground { get; set; }
        /// <summary>
        /// Setting Visible only stores the flag here and never shows the frame window, whereas
        /// SolidWorks shows or hides its main window with it.
        /// </summary>
        public bool Visible { get; set; }
        public int FrameHeight { get; set; }
        /// <summary>
        /// Frame reads FrameLeft, FrameTop, FrameWidth and FrameHeight only once, when it first
        /// builds the window, and nothing reads FrameState. Later sets move or resize nothing,
        /// unlike SolidWorks, whose main window follows these values.
        /// </summary>
        public int FrameLeft { get; set; }
        public int FrameState { get; set; }
        public int FrameTop { get; set; }
        public int FrameWidth { get; set; }

        #region Documents
        internal ModelDocument FindDocument(string name)
        {
            return documents.FirstOrDefault(d => d.Matches(name));
        }

        internal object NextDocument(ModelDocument document)
        {
            int index = documents.IndexOf(document);
            return index >= 0 && index + 1 < documents.Count ? documents[index + 1] : null;
        }

        private ModelDocument Create(swDocumentTypes_e type, string path, string title, DocumentFile content, bool readOnly)
        {
            switch (type)
            {
                case swDocumentTypes_e.swDocPART:
                    return new PartDocument(this, path, title, content, readOnly);
                case swDocumentTypes_e.swDocASSEMBLY:
                    return new AssemblyDocument(this, path, title, content, readOnly);
                case swDocumentTypes_e.swDocDRAWING:
                    return new DrawingDocument(this, path, title, content, readOnly);
                default:
                    return null;
            }
        }

        private void Activate(ModelDocument document)
        {
            if (activeDocument == document)
                return;
            activeDocument = document;
            var handler = ActiveModelDocChangeNotify;
            if (handler != null)
                handler();
        }

        // A new, unsaved document of the given type and title, made active.
        internal ModelDocument AddNew(swDocumentTypes_e type, string title)
        {
            var document = Create(type, null, title, new DocumentFile { Type = type }, false);
            Add(document);
            return document;
        }

        private void Add(ModelDocument document)
        {
            document.Visible = !hiddenTypes.Contains(document.DocumentType);
            documents.Add(document);
            Activate(document);
        }

        // A document from a template file (its type from the template's extension).
        public object NewDocument(string TemplateName, int PaperSize, double Width, double Height)
        {
            if (string.IsNullOrEmpty(TemplateName) || !File.Exists(TemplateName))
                return null;
            var content = DocumentFile.Read(TemplateName);
            var preHandler = FileNewPreNotify;
            if (preHandler != null && preHandler((int)content.Type, TemplateName) != 0)
                return null;
            int count;
            newDocumentCounts.TryGetValue(content.Type, out count);
            newDocumentCounts[content.Type] = ++count;
            string prefix = content.Type == swDocumentTypes_e.swDocPART ? "Part" : content.Type == swDocumentTypes_e.swDocASSEMBLY ? "Assem" : "Draw";
            var document = Create(content.Type, null, prefix + count, content, false);
            if (document == null)
                return null;
            Add(document);
            var handler = FileNewNotify2;
            if (handler != null)
                handler(document, (int)content.Type, TemplateName);
            return document;
        }

        // Any file with a SolidWorks extension opens as a document of that type.
        public object OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings)
        {
            Errors = 0;
            Warnings = 0;
            var open = FindDocument(FileName);
            if (open != null)
            {
                Warnings = (int)swFileLoadWarning_e.swFileLoadWarning_AlreadyOpen;
                Activate(open);
                return open;
            }
            if (!File.Exists(FileName))
            {
                Errors = (int)swFileLoadError_e.swFileNotFoundError;
                return null;
            }
            var preHandler = FileOpenPreNotify;
            if (preHandler != null && preHandler(FileName) != 0)
            {
                Errors = (int)swFileLoadError_e.swGenericError;
                return null;
            }
            var content = DocumentFile.Read(FileName);
            if (content.Type == swDocumentTypes_e.swDocNONE || (Type != 0 && Type != (int)content.Type))
            {
                Errors = (int)swFileLoadError_e.swInvalidFileTypeError;
                return null;
            }
            bool readOnly = (Options & (int)swOpenDocOptions_e.swOpenDocOptions_ReadOnly) != 0;
            var document = Create(content.Type, Path.GetFullPath(FileName), null, content, readOnly);
            Add(document);
            var loadHandler = DocumentLoadNotify2;
            if (loadHandler != null)
                loadHandler(document.GetTitle(), document.GetPathName());
            var postHandler = FileOpenPostNotify;
            if (postHandler != null)
                postHandler(FileName);
            return document;
        }

        public object ActiveDoc { get { return activeDocument; } }

        public object ActivateDoc2(string Name, bool Silent, ref int Errors)
        {
            var document = FindDocument(Name);
            if (document == null)
            {
                Errors = (int)swActivateDocError_e.swGenericActivateError;
                return null;
            }
            Errors = 0;
            Activate(document);
            return document;
        }

        // Closes the document; its destroy notification tells who holds it.
        public void CloseDoc(string Name)
        {
            var document = FindDocument(Name);
            if (document == null)
                return;
            documents.Remove(document);
            if (activeDocument == document)
                Activate(documents.LastOrDefault());
            document.RaiseDestroy((int)swDestroyNotifyType_e.swDestroyNotifyDestroy);
        }

        public int CloseAndReopen(object Doc, int Option, out object NewDoc)
        {
            NewDoc = null;
            var document = Doc as ModelDocument;
            if (document == null || !documents.Contains(document) || !File.Exists(document.GetPathName()))
                return 1;
            string path = document.GetPathName();
            CloseDoc(path);
            int errors = 0, warnings = 0;
            NewDoc = OpenDoc6(path, (int)document.DocumentType, (Option & 1) != 0 ? (int)swOpenDocOptions_e.swOpenDocOptions_ReadOnly : 0, string.Empty, ref errors, ref warnings);
            return NewDoc == null ? 1 : 0;
        }

        public void DocumentVisible(bool Visible, int Type)
        {
            if (Visible)
                hiddenTypes.Remove((swDocumentTypes_e)Type);
            else
                hiddenTypes.Add((swDocumentTypes_e)Type);
        }

        public object GetFirstDocument()
        {
            return documents.FirstOrDefault();
        }

        public object GetOpenDocument(string DocName)
        {
            return FindDocument(DocName);
        }

        public object GetOpenDocumentByName(string DocumentName)
        {
            return documents.FirstOrDefault(d => string.Equals(d.GetPathName(), DocumentName, StringComparison.OrdinalIgnoreCase));
        }

        // Pairs of file name and full path of what an assembly file references.
        public object GetDocumentDependencies2(string Document, bool Traverseflag, bool Searchflag, bool AddReadOnlyInfo)
        {
            if (!File.Exists(Document))
                return null;
            var result = new List<string>();
            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            var pending = new Queue<string>(DocumentFile.Read(Document).Components.Select(c => c.FileName));
            while (pending.Count > 0)
            {
                var file = pending.Dequeue();
                if (!seen.Add(file))
                    continue;
                result.Add(Path.GetFileName(file));
                result.Add(file);
                if (Traverseflag && File.Exists(file))
                    foreach (var component in DocumentFile.Read(file).Components)
                        pending.Enqueue(component.FileName);
            }
            return result.ToArray();
        }

        // The default template of a document type, from the user preferences.
        public string GetDocumentTemplate(int Mode, string TemplateName, int PaperSize, double Width, double Height)
        {
            switch ((swDocumentTypes_e)Mode)
            {
                case swDocumentTypes_e.swDocPART:
                    return GetUserPreferenceStringValue((int)swUserPreferenceStringValue_e.swDefaultTemplatePart);
                case swDocumentTypes_e.swDocASSEMBLY:
                    return GetUserPreferenceStringValue((int)swUserPreferenceStringValue_e.swDefaultTemplateAssembly);
                case swDocumentTypes_e.swDocDRAWING:
                    return GetUserPreferenceStringValue((int)swUserPreferenceStringValue_e.swDefaultTemplateDrawing);
                default:
                    return string.Empty;
            }
        }
        #endregion

        #region Preferences
        public double GetUserPreferenceDoubleValue(int UserPreferenceValue) { return Preference(UserPreferenceValue, 0.0); }
        public int GetUserPreferenceIntegerValue(int UserPreferenceValue) { return Preference(UserPreferenceValue, 0); }
        public string GetUserPreferenceStringListValue(int UserPreference) { return Preference(UserPreference, string.Empty); }
        public string GetUserPreferenceStringValue(int UserPreference) { return Preference(UserPreference, string.Empty); }
        public bool GetUserPreferenceToggle(int UserPreferenceToggle) { return Preference(UserPreferenceToggle, false); }
        public bool SetUserPreferenceDoubleValue(int UserPreferenceValue, double Value) { preferences[UserPreferenceValue] = Value; return true; }
        public bool SetUserPreferenceIntegerValue(int UserPreferenceValue, int Value) { preferences[UserPreferenceValue] = Value; return true; }
        public void SetUserPreferenceStringListValue(int UserPreference, string Value) { preferences[UserPreference] = Value; }
        public bool SetUserPreferenceStringValue(int UserPreference, string Value) { preferences[UserPreference] = Value; return true; }
        public void SetUserPreferenceToggle(int UserPreferenceValue, bool OnFlag) { preferences[UserPreferenceValue] = OnFlag; }

        private T Preference<T>(int key, T fallback)
        {
            object value;
            return preferences.TryGetValue(key, out value) && value is T ? (T)value : fallback;
        }
        #endregion

        #region Application
        public object Frame()
        {
            if (frame == null)
                frame = new FrameImpl(this);
            return frame;
        }

        public object GetMathUtility()
        {
            return new MathUtilityImpl();
        }

        public object GetAddInObject(string clsid)
        {
            // This stub always returns null, even for a loaded add-in, while SolidWorks returns
            // the object of the add-in loaded under that CLSID.
            return null;
        }

        public string GetCurrentLanguage()
        {
            // This stub always returns "english", whatever the settings, while SolidWorks reports
            // the language it is running in.
            return "english";
        }

        public string GetCurrentWorkingDirectory()
        {
            return workingDirectory;
        }

        public bool SetCurrentWorkingDirectory(string CurrentWorkingDirectory)
        {
            workingDirectory = CurrentWorkingDirectory;
            return true;
        }

        // The process that stands for SolidWorks: it ends when the application exits.
        public int GetProcessID()
        {
            // The id belongs to a child sleep process started on the first call, not to this
            // process, while SolidWorks returns the id of its own process.
            if (process == null)
                process = Process.Start(new ProcessStartInfo("sleep", "86400") { UseShellExecute = false });
            return process.Id;
        }

        public bool GetUserProgressBar(out UserProgressBar ProgressBar)
        {
            // Each call makes a new bar that only records its range, title and position and draws
            // nothing, where SolidWorks shows the bar in its status bar.
            ProgressBar = new UserProgressBarImpl();
            return true;
        }

        public void SetMissingReferencePathName(string FileName)
        {
            // The path is stored, but nothing in this class reads it, so opening a file never uses
            // it in place of a missing reference as SolidWorks does.
            missingReferencePath = FileName;
        }

        /// <summary>
        /// The name is ignored here, while SolidWorks takes it as the file name for its next prompt
        /// for a file.
        /// </summary>
        public void SetPromptFilename(string FileName)
        {
        }

        #region Add-ins
        // What the loaded add-ins registered: the object that takes the callbacks of each cookie,
        // menu items and File>Open handlers.
        private readonly Dictionary<int, object> addinCallbacks = new Dictionary<int, object>();
        private readonly List<Registration> menuItems = new List<Registration>();
        private readonly List<Registration> fileOpenItems = new List<Registration>();

        private sealed class Registration
        {
            public int Cookie, DocumentType;
            public string Item, Callback;
        }

        public bool SetAddinCallbackInfo2(long ModuleHandle, object CallbackObj, int Cookie)
        {
            addinCallbacks[Cookie] = CallbackObj;
            return true;
        }

        public int AddMenuItem4(int DocumentType, int Cookie, string MenuItem, int Position, string MenuCallback, string MenuEnableMethod, string HintString, string BitmapFileName)
        {
            menuItems.Add(new Registration { Cookie = Cookie, DocumentType = DocumentType, Item = MenuItem, Callback = MenuCallback });
            return menuItems.Count;
        }

        public bool RemoveMenu(int DocType, string MenuItemString, string CallbackFcnAndModule)
        {
            return menuItems.RemoveAll(m => m.DocumentType == DocType && m.Item == MenuItemString && m.Callback == CallbackFcnAndModule) > 0;
        }

        public bool AddFileOpenItem3(int Cookie, string MethodName, string Description, string Extension, string OptionLabel, string OptionMethod)
        {
            fileOpenItems.Add(new Registration { Cookie = Cookie, Item = Extension, Callback = MethodName });
            return true;
        }

        public bool RemoveFileOpenItem2(int Cookie, string MethodName, string Description, string Extension)
        {
            return fileOpenItems.RemoveAll(i => i.Cookie == Cookie && i.Callback == MethodName && i.Item == Extension) > 0;
        }

        // The user's File>Open of a file of an extension that an add-in registered: its handler
        // opens it.
        public void FileOpen(string fileName)
        {
            Call(fileOpenItems.First(i => string.Equals("." + i.Item, Path.GetExtension(fileName), StringComparison.OrdinalIgnoreCase)), fileName);
        }

        // The user picks a menu item by its caption (the text before the first '@') among those
        // shown for the active document's type.
        public bool RunMenuItem(string caption)
        {
            int type = activeDocument == null ? (int)swDocumentTypes_e.swDocNONE : (int)activeDocument.DocumentType;
            var item = menuItems.FirstOrDefault(m => m.DocumentType == type && m.Item.Split('@')[0] == caption);
            if (item == null)
                return false;
            var open = item.Callback.IndexOf('(');
            if (open < 0)
                Call(item);
            else
                Call(new Registration { Cookie = item.Cookie, Callback = item.Callback.Substring(0, open) }, item.Callback.Substring(open + 1).TrimEnd(')'));
            return true;
        }

        // A callback "Name" or "Name(argument)" is the public method of that name of the add-in's
        // callback object, called with the argument as a string.
        private void Call(Registration item, params object[] arguments)
        {
            var target = addinCallbacks[item.Cookie];
            target.GetType().GetMethod(item.Callback).Invoke(target, arguments);
        }
        #endregion

        // Closes every document, then ends the application.
        public void ExitApp()
        {
            foreach (var document in documents.ToList())
                CloseDoc(document.GetPathName().Length > 0 ? document.GetPathName() : document.GetTitle());
            var handler = DestroyNotify;
            if (handler != null)
                handler();
            if (frame != null)
                frame.Close();
            if (process != null && !process.HasExited)
                process.Kill();
            ComRuntime.ComRuntime.RevokeActiveObject(ProgId);
        }
        #endregion
    }

    internal sealed class FrameImpl : Frame
    {
        private readonly Form window;

        public FrameImpl(SldWorksClass application)
        {
            window = new Form
            {
                Text = "SolidWorks",
                StartPosition = FormStartPosition.Manual,
                Left = application.FrameLeft,
                Top = application.FrameTop,
                Width = application.FrameWidth,
                Height = application.FrameHeight,
                ShowInTaskbar = false,
            };
        }

        public int GetHWnd()
        {
            return window.Handle.ToInt32();
        }

        public void Close()
        {
            window.Dispose();
        }
    }

    internal sealed class UserProgressBarImpl : UserProgressBar
    {
        public int Lower, Upper, Position;
        public string Title;
        public bool Running;

        public bool Start(int Lower, int Upper, string Title)
        {
            this.Lower = Lower;
            this.Upper = Upper;
            this.Title = Title;
            Position = Lower;
            Running = true;
            return true;
        }

        public int UpdateProgress(int Position)
        {
            if (!Running || Position < Lower || Position > Upper)
                return 0;
            this.Position = Position;
            return 1;
        }

        public bool UpdateTitle(string Title)
        {
            if (!Running)
                return false;
            this.Title = Title;
            return true;
        }

        public bool End()
        {
            bool wasRunning = Running;
            Running = false;
            return wasRunning;
        }
    }
}
