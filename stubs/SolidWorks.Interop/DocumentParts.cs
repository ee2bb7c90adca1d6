// Stand-in for the objects a SolidWorks document hands out: features, configurations, the
// selection, views and managers, custom properties and assembly components.
using System;
using System.Collections.Generic;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    internal sealed class FeatureImpl : Feature
    {
        private readonly ModelDocument document;

        public FeatureImpl(ModelDocument document, string name, string typeName, string parameters)
        {
            this.document = document;
            Name = name;
            TypeName = typeName;
            Parameters = parameters;
        }

        public string Name { get; set; }
        public readonly string TypeName;
        public readonly string Parameters;

        public object GetNextFeature()
        {
            int index = document.Features.IndexOf(this);
            return index >= 0 && index + 1 < document.Features.Count ? document.Features[index + 1] : null;
        }

        public string GetTypeName2()
        {
            return TypeName;
        }

        public object GetSpecificFeature2()
        {
            throw new NotSupportedException("Reference plane geometry is not in the stand-in yet.");
        }

        public bool Select2(bool Append, int Mark)
        {
            int type = TypeName == "RefPlane" ? (int)swSelectType_e.swSelDATUMPLANES : (int)swSelectType_e.swSelBODYFEATURES;
            return document.Selection.Select(this, Append, Mark, type);
        }
    }

    internal sealed class ConfigurationImpl : Configuration
    {
        private readonly ModelDocument document;
        private readonly List<string> displayStates = new List<string> { "Display State-1" };
        private string activeDisplayState = "Display State-1";

        public ConfigurationImpl(ModelDocument document, string name)
        {
            this.document = document;
            Name = name;
        }

        public string Name { get; set; }

        public bool ApplyDisplayState(string DisplayStateName)
        {
            if (!displayStates.Contains(DisplayStateName))
                return false;
            activeDisplayState = DisplayStateName;
            return true;
        }

        public bool CreateDisplayState(string DisplayStateName)
        {
            if (displayStates.Contains(DisplayStateName))
                return false;
            displayStates.Add(DisplayStateName);
            return true;
        }

        // The active display state comes first.
        public object GetDisplayStates()
        {
            return new[] { activeDisplayState }.Concat(displayStates.Where(s => s != activeDisplayState)).ToArray();
        }
    }

    internal sealed class ConfigurationManagerImpl : ConfigurationManager
    {
        private readonly ModelDocument document;

        public ConfigurationManagerImpl(ModelDocument document)
        {
            this.document = document;
            EnableConfigurationTree = true;
        }

        public Configuration ActiveConfiguration { get { return document.ActiveConfiguration; } }
        public bool EnableConfigurationTree { get; set; }
    }

    internal sealed class SelectDataImpl : SelectData
    {
        public int Mark { get; set; }
    }

    internal sealed class SelectionManagerImpl : SelectionMgr
    {
        private sealed class Entry
        {
            public object Item;
            public int Mark;
            public int Type;
            public double[] Point = new double[3];
        }

        private readonly List<Entry> entries = new List<Entry>();

        internal void Clear()
        {
            entries.Clear();
        }

        internal bool Select(object item, bool append, int mark, int type)
        {
            if (!append)
                entries.Clear();
            entries.RemoveAll(e => e.Item == item);
            entries.Add(new Entry { Item = item, Mark = mark, Type = type });
            return true;
        }

        // Index is one-based; a mark of -1 counts every selection.
        private Entry Get(int index, int mark)
        {
            var matching = entries.Where(e => mark == -1 || e.Mark == mark).ToList();
            return index >= 1 && index <= matching.Count ? matching[index - 1] : null;
        }

        public object CreateSelectData() { return new SelectDataImpl(); }
        public object GetSelectedObject6(int Index, int Mark) { var e = Get(Index, Mark); return e == null ? null : e.Item; }
        public int GetSelectedObjectCount2(int Mark) { return entries.Count(e => Mark == -1 || e.Mark == Mark); }
        public int GetSelectedObjectMark(int Index) { var e = Get(Index, -1); return e == null ? -1 : e.Mark; }
        public int GetSelectedObjectType3(int Index, int Mark) { var e = Get(Index, Mark); return e == null ? 0 : e.Type; }
        public object GetSelectedObjectsDrawingView2(int Index, int Mark) { return null; }
        public object GetSelectionPoint2(int Index, int Mark) { var e = Get(Index, Mark); return e == null ? null : (double[])e.Point.Clone(); }
        public object GetSelectionPointInSketchSpace2(int Index, int Mark) { return GetSelectionPoint2(Index, Mark); }

        public bool SetSelectionPoint2(int Index, int Mark, double X, double Y, double Z)
        {
            var e = Get(Index, Mark);
            if (e == null)
                return false;
            e.Point = new[] { X, Y, Z };
            return true;
        }
    }

    internal sealed class ModelViewImpl : ModelView
    {
        public bool EnableGraphicsUpdate { get; set; } = true;
        public string ViewName;
        public int Redraws;

        public void GraphicsRedraw(object RECT)
        {
            Redraws++;
        }
    }

    internal sealed class FeatureManagerImpl : FeatureManager
    {
        private readonly ModelDocument document;

        public FeatureManagerImpl(ModelDocument document)
        {
            this.document = document;
            EnableFeatureTree = true;
            EnableFeatureTreeWindow = true;
        }

        public bool EnableFeatureTree { get; set; }
        public bool EnableFeatureTreeWindow { get; set; }

        public object InsertRefPlane(int FirstConstraint, double FirstConstraintValue, int SecondConstraint, double SecondConstraintValue, int ThirdConstraint, double ThirdConstraintValue) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public Feature FeatureExtrusion3(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool Merge, bool UseFeatScope, bool UseAutoSelect, int T0, double StartOffset, bool FlipStartOffset) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public Feature FeatureCut3(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool NormalCut, bool UseFeatScope, bool UseAutoSelect, bool AssemblyFeatureScope, bool AutoSelectComponents, bool PropagateFeatureToParts, int T0, double StartOffset, bool FlipStartOffset) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public object FeatureFillet(int Options, double R1, int Ftyp, int OverflowType, object Radii, object SetBackDistances, object PointRadiusArray) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public Feature InsertCoordinateSystem(bool XFlipped, bool YFlipped, bool ZFlipped) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public Feature InsertCutSurface(bool Flip, int KeepPieceIndex, bool Reserved1, bool Reserved2, object Reserved3, out int Errors) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public Feature InsertFeatureChamfer(int Options, int ChamferType, double Width, double Angle, double OtherDist, double VertexChamDist1, double VertexChamDist2, double VertexChamDist3) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }

        public Feature InsertMoveCopyBody2(double TransX, double TransY, double TransZ, double TransDist, double RotPointX, double RotPointY, double RotPointZ, double RotAngleX, double RotAngleY, double RotAngleZ, bool BCopy, int NumCopies)
        {
            throw new NotSupportedException("Moving bodies is not in the stand-in.");
        }
    }

    internal sealed class SketchManagerImpl : SketchManager
    {
        public bool AddToDB { get; set; }
        public bool DisplayWhenAdded { get; set; } = true;

        public object ActiveSketch { get { return null; } }
        public SketchSegment CreateCircleByRadius(double XC, double YC, double Zc, double Radius) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public SketchPoint CreatePoint(double X, double Y, double Z) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public void InsertSketch(bool UpdateEditRebuild) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public void Insert3DSketch(bool UpdateEditRebuild) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public SketchSegment CreateLine(double X1, double Y1, double Z1, double X2, double Y2, double Z2) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }
        public object CreateCornerRectangle(double X1, double Y1, double Z1, double X2, double Y2, double Z2) { throw new NotSupportedException("Sketching and features are not in the stand-in yet."); }

        public int GetSketchBlockDefinitionCount() { return 0; }
        public object GetSketchBlockDefinitions() { return null; }

        public SketchBlockInstance InsertSketchBlockInstance(object Definition, MathPoint InsertionPoint, double Scale, double Angle)
        {
            throw new NotSupportedException("Sketch blocks are not in the stand-in.");
        }

        public SketchBlockDefinition MakeSketchBlockFromFile(MathPoint InsertionPoint, string FileName, bool LinkToFile, double Scale, double Angle)
        {
            throw new NotSupportedException("Sketch blocks are not in the stand-in.");
        }
    }

    internal sealed class CustomPropertyManagerImpl : CustomPropertyManager
    {
        private readonly ModelDocument document;
        private readonly string configuration;

        public CustomPropertyManagerImpl(ModelDocument document, string configuration)
        {
            this.document = document;
            this.configuration = configuration;
        }

        private PropertyData Find(string name)
        {
            return document.Properties.FirstOrDefault(p => p.Configuration == configuration && string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public int Add3(string FieldName, int FieldType, string FieldValue, int OverwriteExisting)
        {
            var existing = Find(FieldName);
            if (existing != null)
            {
                if (OverwriteExisting == (int)swCustomPropertyAddOption_e.swCustomPropertyOnlyIfNew)
                    return (int)swCustomInfoAddResult_e.swCustomInfoAddResult_GenericFail;
                if (OverwriteExisting == (int)swCustomPropertyAddOption_e.swCustomPropertyReplaceValue && existing.Type != FieldType)
                    return (int)swCustomInfoAddResult_e.swCustomInfoAddResult_MismatchAgainstExistingType;
                document.Properties.Remove(existing);
            }
            document.Properties.Add(new PropertyData(configuration, FieldName, FieldType, FieldValue ?? string.Empty));
            return (int)swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged;
        }

        public int Delete2(string FieldName)
        {
            var existing = Find(FieldName);
            if (existing == null)
                return (int)swCustomInfoAddResult_e.swCustomInfoAddResult_GenericFail;
            document.Properties.Remove(existing);
            return (int)swCustomInfoAddResult_e.swCustomInfoAddResult_AddedOrChanged;
        }

        public int Get5(string FieldName, bool UseCached, out string ValOut, out string ResolvedValOut, out bool WasResolved)
        {
            var existing = Find(FieldName);
            ValOut = existing == null ? string.Empty : existing.Value;
            ResolvedValOut = ValOut;
            WasResolved = existing != null;
            return existing == null ? (int)swCustomInfoGetResult_e.swCustomInfoGetResult_NotPresent : (int)swCustomInfoGetResult_e.swCustomInfoGetResult_ResolvedValue;
        }

        public int GetType2(string FieldName)
        {
            var existing = Find(FieldName);
            return existing == null ? (int)swCustomInfoType_e.swCustomInfoUnknown : existing.Type;
        }
    }

    internal sealed class ComponentImpl : Component2
    {
        private readonly AssemblyDocument assembly;

        public ComponentImpl(AssemblyDocument assembly, string fileName, double[] transform)
        {
            this.assembly = assembly;
            FileName = fileName;
            Transform = transform;
        }

        public readonly string FileName;
        public readonly double[] Transform;

        public object FirstFeature()
        {
            return null;
        }

        public bool Select3(bool Append, SelectData Data)
        {
            return assembly.Selection.Select(this, Append, Data == null ? -1 : Data.Mark, (int)swSelectType_e.swSelCOMPONENTS);
        }
    }
}
