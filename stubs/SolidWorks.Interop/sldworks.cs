// Stand-in for the SolidWorks interop assembly (SolidWorks.Interop.sldworks): the interfaces the code
// names, with the members it calls. Each comes as IName with the members and Name deriving from it,
// as the interop pairs them; the objects behind them are the stand-in's own classes.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>
    /// These are plain .NET interfaces with no ComImport or Guid attribute, unlike the interop's,
    /// so only this stub's own classes can stand behind them and no COM object of SolidWorks casts
    /// to them.
    /// </summary>
    public interface IAnnotation
    {
        bool Select3(bool AppendFlag, SelectData Data);
    }

    public interface Annotation : IAnnotation
    {
    }

    public interface IAssemblyDoc
    {
        object AddComponents3(object Names, object Transforms, object CoordinateSystemNames);
        bool EnableAssemblyRebuild { get; set; }
        object FeatureByName(string Name);
        bool ShowExploded(bool ShowIt);
    }

    public delegate int DAssemblyDocEvents_DestroyNotify2EventHandler(int DestroyType);
    public delegate int DAssemblyDocEvents_ModifyNotifyEventHandler();
    public delegate int DAssemblyDocEvents_FileSaveNotifyEventHandler(string FileName);
    public delegate int DAssemblyDocEvents_FileSaveAsNotify2EventHandler(string FileName);
    public delegate int DAssemblyDocEvents_FileSavePostNotifyEventHandler(int saveType, string FileName);

    public interface AssemblyDoc : IAssemblyDoc
    {
        event DAssemblyDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        event DAssemblyDocEvents_ModifyNotifyEventHandler ModifyNotify;
        event DAssemblyDocEvents_FileSaveNotifyEventHandler FileSaveNotify;
        event DAssemblyDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        event DAssemblyDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
    }

    public interface IAttribute
    {
        object GetParameter(string Name);
    }

    public interface Attribute : IAttribute
    {
    }

    public interface IBody2
    {
        object GetFirstFace();
        object GetEdges();
        bool Select2(bool Append, SelectData Data);
        string Name { get; }
    }

    public interface Body2 : IBody2
    {
    }

    public interface IBreakLine
    {
        bool Select(bool Append, SelectData Data);
    }

    public interface BreakLine : IBreakLine
    {
    }

    public interface IComponent2
    {
        object FirstFeature();
        bool Select3(bool Append, SelectData Data);
    }

    public interface Component2 : IComponent2
    {
    }

    public interface IConfiguration
    {
        bool ApplyDisplayState(string DisplayStateName);
        bool CreateDisplayState(string DisplayStateName);
        object GetDisplayStates();
        string Name { get; set; }
    }

    public interface Configuration : IConfiguration
    {
    }

    public interface IConfigurationManager
    {
        Configuration ActiveConfiguration { get; }
        bool EnableConfigurationTree { get; set; }
    }

    public interface ConfigurationManager : IConfigurationManager
    {
    }

    public interface ICustomPropertyManager
    {
        int Add3(string FieldName, int FieldType, string FieldValue, int OverwriteExisting);
        int Delete2(string FieldName);
        int Get5(string FieldName, bool UseCached, out string ValOut, out string ResolvedValOut, out bool WasResolved);
        int GetType2(string FieldName);
    }

    public interface CustomPropertyManager : ICustomPropertyManager
    {
    }

    public interface IDisplayDimension
    {
        object GetAnnotation();
    }

    public interface DisplayDimension : IDisplayDimension
    {
    }

    public interface IDrawingDoc
    {
        object ActiveDrawingView { get; }
        bool ActivateSheet(string Name);
        void EditSheet();
        object FeatureByName(string Name);
        object GetCurrentSheet();
        object GetFirstView();
        object GetSheetNames();
    }

    public delegate int DDrawingDocEvents_DestroyNotify2EventHandler(int DestroyType);
    public delegate int DDrawingDocEvents_ModifyNotifyEventHandler();
    public delegate int DDrawingDocEvents_FileReloadNotifyEventHandler();
    public delegate int DDrawingDocEvents_FileReloadPreNotifyEventHandler();
    public delegate int DDrawingDocEvents_FileSaveAsNotify2EventHandler(string FileName);
    public delegate int DDrawingDocEvents_FileSaveNotifyEventHandler(string FileName);
    public delegate int DDrawingDocEvents_FileSavePostCancelNotifyEventHandler();
    public delegate int DDrawingDocEvents_FileSavePostNotifyEventHandler(int saveType, string FileName);
    public delegate int DDrawingDocEvents_LoadFromStorageNotifyEventHandler();
    public delegate int DDrawingDocEvents_SaveToStorageNotifyEventHandler();

    public interface DrawingDoc : IDrawingDoc
    {
        event DDrawingDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        event DDrawingDocEvents_ModifyNotifyEventHandler ModifyNotify;
        event DDrawingDocEvents_FileReloadNotifyEventHandler FileReloadNotify;
        event DDrawingDocEvents_FileReloadPreNotifyEventHandler FileReloadPreNotify;
        event DDrawingDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        event DDrawingDocEvents_FileSaveNotifyEventHandler FileSaveNotify;
        event DDrawingDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        event DDrawingDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        event DDrawingDocEvents_LoadFromStorageNotifyEventHandler LoadFromStorageNotify;
        event DDrawingDocEvents_SaveToStorageNotifyEventHandler SaveToStorageNotify;
    }

    public interface IEntity
    {
        bool Select4(bool Append, SelectData Data);
    }

    public interface Entity : IEntity
    {
    }

    public interface IFeature
    {
        object GetSpecificFeature2();
        object GetNextFeature();
        string GetTypeName2();
        bool Select2(bool Append, int Mark);
        string Name { get; set; }
    }

    public interface Feature : IFeature
    {
    }

    public interface IFeatureManager
    {
        object InsertRefPlane(int FirstConstraint, double FirstConstraintValue, int SecondConstraint, double SecondConstraintValue, int ThirdConstraint, double ThirdConstraintValue);
        Feature FeatureExtrusion3(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool Merge, bool UseFeatScope, bool UseAutoSelect, int T0, double StartOffset, bool FlipStartOffset);
        Feature FeatureCut3(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool NormalCut, bool UseFeatScope, bool UseAutoSelect, bool AssemblyFeatureScope, bool AutoSelectComponents, bool PropagateFeatureToParts, int T0, double StartOffset, bool FlipStartOffset);
        object FeatureFillet(int Options, double R1, int Ftyp, int OverflowType, object Radii, object SetBackDistances, object PointRadiusArray);
        Feature InsertCoordinateSystem(bool XFlipped, bool YFlipped, bool ZFlipped);
        Feature InsertCutSurface(bool Flip, int KeepPieceIndex, bool Reserved1, bool Reserved2, object Reserved3, out int Errors);
        Feature InsertFeatureChamfer(int Options, int ChamferType, double Width, double Angle, double OtherDist, double VertexChamDist1, double VertexChamDist2, double VertexChamDist3);
        bool EnableFeatureTree { get; set; }
        bool EnableFeatureTreeWindow { get; set; }
        Feature InsertMoveCopyBody2(double TransX, double TransY, double TransZ, double TransDist, double RotPointX, double RotPointY, double RotPointZ, double RotAngleX, double RotAngleY, double RotAngleZ, bool BCopy, int NumCopies);
    }

    public interface FeatureManager : IFeatureManager
    {
    }

    public interface IFrame
    {
        int GetHWnd();
    }

    public interface Frame : IFrame
    {
    }

    public interface IMathPoint
    {
        object AddVector(object VectorObjIn);
        object ConvertToVector();
        object MultiplyTransform(object TransformObjIn);
        object ArrayData { get; set; }
        object Scale(double Scale);
    }

    public interface MathPoint : IMathPoint
    {
    }

    public interface IMathTransform
    {
        object ArrayData { get; set; }
        object Inverse();
        object Multiply(object TransformObjIn);
    }

    public interface MathTransform : IMathTransform
    {
    }

    public interface IMathUtility
    {
        object CreatePoint(object ArrayDataIn);
        object CreateTransform(object ArrayDataIn);
        object CreateTransformRotateAxis(object PointObjIn, object VectorObjIn, double Angle);
        object CreateVector(object ArrayDataIn);
    }

    public interface MathUtility : IMathUtility
    {
    }

    public interface IMathVector
    {
        object Cross(object VectorObjIn);
        double Dot(object VectorObjIn);
        object Normalise();
        object Scale(double Scale);
        object Subtract(object VectorObjIn);
        double GetLength();
        object MultiplyTransform(object TransformObjIn);
        object ArrayData { get; set; }
    }

    public interface MathVector : IMathVector
    {
    }

    public interface IModelDoc2
    {
        void EditSketch();
        void ViewZoomtofit2();
        object ActiveView { get; }
        object AddConfiguration3(string Name, string Comment, string AlternateName, int Options);
        void ClearSelection2(bool All);
        ConfigurationManager ConfigurationManager { get; }
        ModelDocExtension Extension { get; }
        FeatureManager FeatureManager { get; }
        object FirstFeature();
        object GetActiveConfiguration();
        int GetBlockingState();
        object GetConfigurationByName(string Name);
        object GetConfigurationNames();
        Configuration IGetConfigurationByName(string Name);
        object GetDependencies2(bool Traverseflag, bool Searchflag, bool AddReadOnlyInfo);
        object GetNext();
        string GetPathName();
        string GetTitle();
        int GetType();
        double GetUserPreferenceDoubleValue(int UserPreferenceValue);
        int GetUserPreferenceIntegerValue(int UserPreferenceValue);
        string GetUserPreferenceStringValue(int UserPreference);
        bool GetUserPreferenceToggle(int UserPreferenceToggle);
        bool SetUserPreferenceDoubleValue(int UserPreferenceValue, double Value);
        bool SetUserPreferenceIntegerValue(int UserPreferenceValue, int Value);
        bool SetUserPreferenceStringValue(int UserPreference, string Value);
        void SetUserPreferenceToggle(int UserPreferenceValue, bool OnFlag);
        object IGet3rdPartyStorage(string StreamName, bool IsStoring);
        bool IRelease3rdPartyStorage(string StreamName);
        bool IsExploded();
        bool IsOpenedReadOnly();
        void Lock();
        void UnLock();
        int ReloadOrReplace(bool ReadOnly, string ReplaceFileName, bool DontSave);
        bool Save3(int Options, ref int Errors, ref int Warnings);
        object SelectionManager { get; }
        bool SetSaveAsFileName(string FileName);
        bool ShowConfiguration2(string ConfigurationName);
        void ShowNamedView2(string VName, int ViewId);
        SketchManager SketchManager { get; }
        object VersionHistory();
        bool Visible { get; set; }
        void WindowRedraw();
    }

    public interface ModelDoc2 : IModelDoc2
    {
    }

    public interface IModelDocExtension
    {
        /// <summary>
        /// This is a method taking the configuration name here, whereas the interop declares
        /// CustomPropertyManager as a property with a parameter. Calls written as
        /// CustomPropertyManager(name) therefore compile only against this stub.
        /// </summary>
        CustomPropertyManager CustomPropertyManager(string ConfigName);
        object GetObjectByPersistReference3(object PersistId, out int ErrorCode);
        object GetPersistReference3(object Dispatch);
        bool SaveAs(string Name, int Version, int Options, object ExportData, ref int Errors, ref int Warnings);
        bool SelectByID2(string Name, string Type, double X, double Y, double Z, bool Append, int Mark, object Callout, int SelectOption);
    }

    public interface ModelDocExtension : IModelDocExtension
    {
    }

    public interface IModelView
    {
        void GraphicsRedraw(object RECT);
        bool EnableGraphicsUpdate { get; set; }
    }

    public interface ModelView : IModelView
    {
    }

    public interface IParameter
    {
        string GetStringValue();
    }

    public interface Parameter : IParameter
    {
    }

    public interface IPartDoc
    {
        object FeatureByName(string Name);
        object GetBodies2(int BodyType, bool BVisibleOnly);
        void MirrorPart();
    }

    public delegate int DPartDocEvents_DestroyNotify2EventHandler(int DestroyType);
    public delegate int DPartDocEvents_ModifyNotifyEventHandler();
    public delegate int DPartDocEvents_FileReloadNotifyEventHandler();
    public delegate int DPartDocEvents_FileReloadPreNotifyEventHandler();
    public delegate int DPartDocEvents_FileSaveAsNotify2EventHandler(string FileName);
    public delegate int DPartDocEvents_FileSaveNotifyEventHandler(string FileName);
    public delegate int DPartDocEvents_FileSavePostCancelNotifyEventHandler();
    public delegate int DPartDocEvents_FileSavePostNotifyEventHandler(int saveType, string FileName);
    public delegate int DPartDocEvents_LoadFromStorageNotifyEventHandler();
    public delegate int DPartDocEvents_SaveToStorageNotifyEventHandler();

    public interface PartDoc : IPartDoc
    {
        event DPartDocEvents_DestroyNotify2EventHandler DestroyNotify2;
        event DPartDocEvents_ModifyNotifyEventHandler ModifyNotify;
        event DPartDocEvents_FileReloadNotifyEventHandler FileReloadNotify;
        event DPartDocEvents_FileReloadPreNotifyEventHandler FileReloadPreNotify;
        event DPartDocEvents_FileSaveAsNotify2EventHandler FileSaveAsNotify2;
        event DPartDocEvents_FileSaveNotifyEventHandler FileSaveNotify;
        event DPartDocEvents_FileSavePostCancelNotifyEventHandler FileSavePostCancelNotify;
        event DPartDocEvents_FileSavePostNotifyEventHandler FileSavePostNotify;
        event DPartDocEvents_LoadFromStorageNotifyEventHandler LoadFromStorageNotify;
        event DPartDocEvents_SaveToStorageNotifyEventHandler SaveToStorageNotify;
    }

    public interface ISelectData
    {
        int Mark { get; set; }
    }

    public interface SelectData : ISelectData
    {
    }

    public interface ISelectionMgr
    {
        object CreateSelectData();
        object GetSelectedObject6(int Index, int Mark);
        int GetSelectedObjectCount2(int Mark);
        int GetSelectedObjectMark(int Index);
        int GetSelectedObjectType3(int Index, int Mark);
        object GetSelectedObjectsDrawingView2(int Index, int Mark);
        object GetSelectionPoint2(int Index, int Mark);
        object GetSelectionPointInSketchSpace2(int Index, int Mark);
        bool SetSelectionPoint2(int Index, int Mark, double X, double Y, double Z);
    }

    public interface SelectionMgr : ISelectionMgr
    {
    }

    public interface ISheet
    {
        string GetName();
        object GetProperties();
        TableAnchor TableAnchor(int Type);
    }

    public interface Sheet : ISheet
    {
    }

    public interface ISilhouetteEdge
    {
        bool Select2(bool Append, SelectData Data);
    }

    public interface SilhouetteEdge : ISilhouetteEdge
    {
    }

    public interface ISketchBlockDefinition
    {
        string FileName { get; }
        object GetInstances();
    }

    public interface SketchBlockDefinition : ISketchBlockDefinition
    {
    }

    public interface ISketchBlockInstance
    {
        string Name { get; set; }
    }

    public interface SketchBlockInstance : ISketchBlockInstance
    {
    }

    public interface ISketchLine
    {
        object GetStartPoint2();
        object GetEndPoint2();
    }

    public interface SketchLine : ISketchLine
    {
    }

    public interface ISketchManager
    {
        object ActiveSketch { get; }
        SketchSegment CreateCircleByRadius(double XC, double YC, double Zc, double Radius);
        SketchPoint CreatePoint(double X, double Y, double Z);
        void InsertSketch(bool UpdateEditRebuild);
        void Insert3DSketch(bool UpdateEditRebuild);
        SketchSegment CreateLine(double X1, double Y1, double Z1, double X2, double Y2, double Z2);
        object CreateCornerRectangle(double X1, double Y1, double Z1, double X2, double Y2, double Z2);
        bool AddToDB { get; set; }
        bool DisplayWhenAdded { get; set; }
        int GetSketchBlockDefinitionCount();
        object GetSketchBlockDefinitions();
        SketchBlockInstance InsertSketchBlockInstance(object Definition, MathPoint InsertionPoint, double Scale, double Angle);
        SketchBlockDefinition MakeSketchBlockFromFile(MathPoint InsertionPoint, string FileName, bool LinkToFile, double Scale, double Angle);
    }

    public interface SketchManager : ISketchManager
    {
    }

    public interface ISketchPoint
    {
        int Color { get; set; }
        bool Select4(bool Append, SelectData Data);
        double X { get; set; }
        double Y { get; set; }
        double Z { get; set; }
    }

    public interface SketchPoint : ISketchPoint
    {
    }

    public interface ISketchSegment
    {
        bool Select4(bool Append, SelectData Data);
    }

    public interface SketchSegment : ISketchSegment
    {
    }

    public interface ISldWorks
    {
        bool SetAddinCallbackInfo2(long ModuleHandle, object CallbackObj, int Cookie);
        int AddMenuItem4(int DocumentType, int Cookie, string MenuItem, int Position, string MenuCallback, string MenuEnableMethod, string HintString, string BitmapFileName);
        bool RemoveMenu(int DocType, string MenuItemString, string CallbackFcnAndModule);
        bool AddFileOpenItem3(int Cookie, string MethodName, string Description, string Extension, string OptionLabel, string OptionMethod);
        bool RemoveFileOpenItem2(int Cookie, string MethodName, string Description, string Extension);
        object GetMathUtility();
        object ActiveDoc { get; }
        object ActivateDoc2(string Name, bool Silent, ref int Errors);
        int CloseAndReopen(object Doc, int Option, out object NewDoc);
        void CloseDoc(string Name);
        bool CommandInProgress { get; set; }
        void DocumentVisible(bool Visible, int Type);
        void ExitApp();
        object Frame();
        int FrameHeight { get; set; }
        int FrameLeft { get; set; }
        int FrameState { get; set; }
        int FrameTop { get; set; }
        int FrameWidth { get; set; }
        object GetAddInObject(string clsid);
        string GetCurrentLanguage();
        string GetCurrentWorkingDirectory();
        bool SetCurrentWorkingDirectory(string CurrentWorkingDirectory);
        object GetDocumentDependencies2(string Document, bool Traverseflag, bool Searchflag, bool AddReadOnlyInfo);
        string GetDocumentTemplate(int Mode, string TemplateName, int PaperSize, double Width, double Height);
        object GetFirstDocument();
        object GetOpenDocument(string DocName);
        object GetOpenDocumentByName(string DocumentName);
        int GetProcessID();
        double GetUserPreferenceDoubleValue(int UserPreferenceValue);
        int GetUserPreferenceIntegerValue(int UserPreferenceValue);
        string GetUserPreferenceStringListValue(int UserPreference);
        string GetUserPreferenceStringValue(int UserPreference);
        bool GetUserPreferenceToggle(int UserPreferenceToggle);
        bool SetUserPreferenceDoubleValue(int UserPreferenceValue, double Value);
        bool SetUserPreferenceIntegerValue(int UserPreferenceValue, int Value);
        void SetUserPreferenceStringListValue(int UserPreference, string Value);
        bool SetUserPreferenceStringValue(int UserPreference, string Value);
        void SetUserPreferenceToggle(int UserPreferenceValue, bool OnFlag);
        bool GetUserProgressBar(out UserProgressBar ProgressBar);
        object NewDocument(string TemplateName, int PaperSize, double Width, double Height);
        object OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings);
        void SetMissingReferencePathName(string FileName);
        void SetPromptFilename(string FileName);
        bool UserControl { get; set; }
        bool UserControlBackground { get; set; }
        bool Visible { get; set; }
    }

    public delegate int DSldWorksEvents_DocumentLoadNotify2EventHandler(string docTitle, string docPath);
    public delegate int DSldWorksEvents_FileOpenPreNotifyEventHandler(string FileName);
    public delegate int DSldWorksEvents_FileOpenPostNotifyEventHandler(string FileName);
    public delegate int DSldWorksEvents_FileNewPreNotifyEventHandler(int DocType, string TemplateName);
    public delegate int DSldWorksEvents_FileNewNotify2EventHandler(object NewDoc, int DocType, string TemplateName);
    public delegate int DSldWorksEvents_ReferenceNotFoundNotifyEventHandler(string FileName);
    public delegate int DSldWorksEvents_PromptForFilenameNotifyEventHandler(int openOrSave, string SuggestedFileName, int DocType, int cause);
    public delegate int DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler();
    public delegate int DSldWorksEvents_DestroyNotifyEventHandler();
    public delegate int DSldWorksEvents_BeginTranslationNotifyEventHandler(string FileName, int Options);
    public delegate int DSldWorksEvents_EndTranslationNotifyEventHandler(string FileName, int Options);

    public interface SldWorks : ISldWorks
    {
        event DSldWorksEvents_DocumentLoadNotify2EventHandler DocumentLoadNotify2;
        event DSldWorksEvents_FileOpenPreNotifyEventHandler FileOpenPreNotify;
        event DSldWorksEvents_FileOpenPostNotifyEventHandler FileOpenPostNotify;
        event DSldWorksEvents_FileNewPreNotifyEventHandler FileNewPreNotify;
        event DSldWorksEvents_FileNewNotify2EventHandler FileNewNotify2;
        event DSldWorksEvents_ReferenceNotFoundNotifyEventHandler ReferenceNotFoundNotify;
        event DSldWorksEvents_PromptForFilenameNotifyEventHandler PromptForFilenameNotify;
        event DSldWorksEvents_ActiveModelDocChangeNotifyEventHandler ActiveModelDocChangeNotify;
        event DSldWorksEvents_DestroyNotifyEventHandler DestroyNotify;
        event DSldWorksEvents_BeginTranslationNotifyEventHandler BeginTranslationNotify;
        event DSldWorksEvents_EndTranslationNotifyEventHandler EndTranslationNotify;
    }

    public interface ITableAnchor
    {
        object Position { get; set; }
    }

    public interface TableAnchor : ITableAnchor
    {
    }

    public interface IUserProgressBar
    {
        bool End();
        bool Start(int Lower, int Upper, string Title);
        int UpdateProgress(int Position);
        bool UpdateTitle(string Title);
    }

    public interface UserProgressBar : IUserProgressBar
    {
    }

    public interface IVertex
    {
        object GetPoint();
    }

    public interface Vertex : IVertex
    {
    }

    public interface IView
    {
        bool FocusLocked { get; set; }
        object GetNextView();
        string Name { get; set; }
    }

    public interface View : IView
    {
    }

    public interface ISketch
    {
        MathTransform ModelToSketchTransform { get; }
    }

    public interface Sketch : ISketch
    {
    }

    public interface IEdge
    {
        object GetStartVertex();
        object GetEndVertex();
    }

    public interface Edge : IEdge
    {
    }

    public interface IRefPlane
    {
        object CornerPoints { get; }
        MathTransform Transform { get; }
    }

    public interface RefPlane : IRefPlane
    {
    }

    public interface IFace2
    {
        object GetNextFace();
        object Normal { get; }
        object GetClosestPointOn(double X, double Y, double Z);
        object GetTessTriangles(bool NoConversion);
    }

    public interface Face2 : IFace2
    {
    }

}
