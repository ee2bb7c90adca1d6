// Stand-in for the objects a SolidWorks document hands out: features, configurations, the
// selection, views and managers, custom properties and assembly components.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    internal class FeatureImpl : Feature
    {
        protected readonly ModelDocument document;

        public FeatureImpl(ModelDocument document, string name, string typeName, string parameters)
        {
            this.document = document;
            Name = name;
            TypeName = typeName;
            Parameters = parameters;
        }

        public string Name { get; set; }
        public readonly string TypeName;
        public string Parameters;

        public object GetNextFeature()
        {
            int index = document.Features.IndexOf(this);
            return index >= 0 && index + 1 < document.Features.Count ? document.Features[index + 1] : null;
        }

        public string GetTypeName2()
        {
            return TypeName;
        }

        // A reference plane: through its origin (the model's origin unless given) with its normal.
        public object GetSpecificFeature2()
        {
            if (TypeName != "RefPlane")
                return this;
            var origin = FeatureParameters.Get(Parameters, "origin");
            return new RefPlaneImpl(origin == null ? new double[3] : Vec.Parse(origin), Vec.Parse(FeatureParameters.Get(Parameters, "normal")));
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

        internal IEnumerable<object> Items { get { return entries.Select(e => e.Item); } }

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
        /// <summary>
        /// GetSelectedObjectsDrawingView2 always gives null here, unlike SolidWorks, which gives
        /// the drawing view that the selected object lies in.
        /// </summary>
        public object GetSelectedObjectsDrawingView2(int Index, int Mark) { return null; }
        public object GetSelectionPoint2(int Index, int Mark) { var e = Get(Index, Mark); return e == null ? null : (double[])e.Point.Clone(); }
        /// <summary>
        /// Gives the stored point unchanged, where SolidWorks converts the selection point into the
        /// sketch's own coordinates.
        /// </summary>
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

        /// <summary>
        /// Only counts the call: the rectangle is ignored and nothing is drawn, unlike SolidWorks,
        /// which redraws the view.
        /// </summary>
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

        // A new feature, named after its kind and numbered on.
        private Feature Add(string prefix, string typeName, string parameters)
        {
            int number = document.Features.Count(f => f.TypeName == typeName && f.Name.StartsWith(prefix, StringComparison.Ordinal)) + 1;
            var feature = new FeatureImpl(document, prefix + number, typeName, parameters);
            document.Features.Add(feature);
            document.ClearSelection2(true);
            document.RaiseModify();
            return feature;
        }

        // The plane through the selected sketch point, normal to the selected line.
        public object InsertRefPlane(int FirstConstraint, double FirstConstraintValue, int SecondConstraint, double SecondConstraintValue, int ThirdConstraint, double ThirdConstraintValue)
        {
            // The six constraint arguments are ignored, unlike SolidWorks, which builds the plane
            // from them. The plane is built only from the first selected sketch point and the
            // first selected straight segment.
            var point = document.Selection.Items.OfType<SketchPointImpl>().FirstOrDefault();
            var line = document.Selection.Items.OfType<SketchSegmentImpl>().FirstOrDefault(s => s.Center == null);
            if (point == null || line == null)
                return null;
            return Add("Plane", "RefPlane", "origin=" + Vec.Format(point.Point) + ";normal=" + Vec.Format(Vec.Unit(Vec.Sub(line.End, line.Start))));
        }

        // The active sketch's profiles extruded by D1 along its normal, or against it with Dir.
        private Feature Extrude(string prefix, string typeName, bool reversed, double depth)
        {
            var sketch = document.Sketches.Active as SketchImpl;
            if (sketch == null || sketch.Is3D || depth <= 0)
                return null;
            var profiles = sketch.Profiles();
            document.Sketches.InsertSketch(true);
            if (profiles.Count == 0)
                return null;
            var direction = reversed ? Vec.Scale(sketch.Normal, -1) : sketch.Normal;
            return Add(prefix, typeName, "sketch=" + sketch.Name + ";depth=" + depth.ToString("R", CultureInfo.InvariantCulture) + ";direction=" + Vec.Format(direction) + ";profiles=" + string.Join("/", profiles));
        }

        public Feature FeatureExtrusion3(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool Merge, bool UseFeatScope, bool UseAutoSelect, int T0, double StartOffset, bool FlipStartOffset)
        {
            // Of all the arguments only Dir and D1 are used: Sd, Flip, end conditions, the second
            // direction, draft, offsets and Merge are ignored, where SolidWorks applies them.
            return Extrude("Boss-Extrude", "Extrusion", Dir, D1);
        }

        // A cut goes into the material, against the normal of the sketch's plane, or along it with Dir.
        public Feature FeatureCut3(bool Sd, bool Flip, bool Dir, int T1, int T2, double D1, double D2, bool Dchk1, bool Dchk2, bool Ddir1, bool Ddir2, double Dang1, double Dang2, bool OffsetReverse1, bool OffsetReverse2, bool TranslateSurface1, bool TranslateSurface2, bool NormalCut, bool UseFeatScope, bool UseAutoSelect, bool AssemblyFeatureScope, bool AutoSelectComponents, bool PropagateFeatureToParts, int T0, double StartOffset, bool FlipStartOffset)
        {
            // As with extrusions, only Dir and D1 count; NormalCut, the feature-scope options, the
            // second direction and the end conditions are ignored, where SolidWorks applies them.
            return Extrude("Cut-Extrude", "Cut", !Dir, D1);
        }

        private string SelectedEdges()
        {
            var edges = document.Selection.Items.OfType<EdgeImpl>().ToList();
            return edges.Count == 0 ? null : string.Join("/", edges);
        }

        public object FeatureFillet(int Options, double R1, int Ftyp, int OverflowType, object Radii, object SetBackDistances, object PointRadiusArray)
        {
            // Only R1 is used, as one constant radius for all selected edges; Options, the fillet
            // and overflow types and the radius and setback arrays are ignored, where SolidWorks
            // applies them.
            var edges = SelectedEdges();
            return edges == null ? null : Add("Fillet", "Fillet", "radius=" + R1.ToString("R", CultureInfo.InvariantCulture) + ";edges=" + edges);
        }

        public Feature InsertFeatureChamfer(int Options, int ChamferType, double Width, double Angle, double OtherDist, double VertexChamDist1, double VertexChamDist2, double VertexChamDist3)
        {
            // ChamferType, Angle and the vertex distances are ignored, where SolidWorks applies
            // them. Width and OtherDist are stored as the two distances.
            var edges = SelectedEdges();
            return edges == null ? null : Add("Chamfer", "Chamfer", "distance1=" + Width.ToString("R", CultureInfo.InvariantCulture) + ";distance2=" + OtherDist.ToString("R", CultureInfo.InvariantCulture) + ";edges=" + edges);
        }

        public Feature InsertCoordinateSystem(bool XFlipped, bool YFlipped, bool ZFlipped)
        {
            // The flip flags are ignored and no selection is read, unlike SolidWorks, which uses
            // them; the feature has no parameters.
            return Add("Coordinate System", "CoordSys", string.Empty);
        }

        // The body cut by the selected plane.
        public Feature InsertCutSurface(bool Flip, int KeepPieceIndex, bool Reserved1, bool Reserved2, object Reserved3, out int Errors)
        {
            // KeepPieceIndex and the reserved arguments are ignored, where SolidWorks uses
            // KeepPieceIndex; Flip is only recorded in the parameters.
            var plane = document.Selection.Items.OfType<FeatureImpl>().FirstOrDefault(f => f.TypeName == "RefPlane");
            Errors = plane == null ? 1 : 0;
            return plane == null ? null : Add("SurfaceCut", "SurfaceCut", "plane=" + plane.Name + ";flip=" + Flip);
        }

        // The selected bodies moved: the feature keeps the translation, rotation point and angles.
        public Feature InsertMoveCopyBody2(double TransX, double TransY, double TransZ, double TransDist, double RotPointX, double RotPointY, double RotPointZ, double RotAngleX, double RotAngleY, double RotAngleZ, bool BCopy, int NumCopies)
        {
            // TransDist, BCopy and NumCopies are ignored, so no copy is ever made, unlike
            // SolidWorks; the selected bodies are only named in the feature's parameters.
            var bodies = document.Selection.Items.OfType<BodyImpl>().Select(b => b.Name).ToList();
            if (bodies.Count == 0)
                return null;
            return Add("Body-Move/Copy", "MoveCopyBody", "bodies=" + string.Join(",", bodies) + ";translation=" + Vec.Format(new[] { TransX, TransY, TransZ })
                + ";rotationPoint=" + Vec.Format(new[] { RotPointX, RotPointY, RotPointZ }) + ";angles=" + Vec.Format(new[] { RotAngleX, RotAngleY, RotAngleZ }));
        }
    }

    internal sealed class SketchManagerImpl : SketchManager
    {
        private readonly ModelDocument document;

        public SketchManagerImpl(ModelDocument document)
        {
            this.document = document;
        }

        /// <summary>
        /// AddToDB and DisplayWhenAdded are only stored: sketch entities are created the same way
        /// whatever they hold, unlike SolidWorks, where they change how entities are added and
        /// shown.
        /// </summary>
        public bool AddToDB { get; set; }
        public bool DisplayWhenAdded { get; set; } = true;

        internal object Active;
        public object ActiveSketch { get { return Active; } }

        // Closes the open sketch, or opens one on the selected plane or planar face.
        public void InsertSketch(bool UpdateEditRebuild)
        {
            if (Close())
                return;
            var selected = document.Selection.Items.FirstOrDefault();
            var plane = selected as FeatureImpl;
            var face = selected as FaceImpl;
            if (plane != null && plane.TypeName == "RefPlane")
            {
                var origin = FeatureParameters.Get(plane.Parameters, "origin");
                Open(origin == null ? new double[3] : Vec.Parse(origin), Vec.Parse(FeatureParameters.Get(plane.Parameters, "normal")), false);
            }
            else if (face != null && face.PlaneNormal != null)
                Open(face.Origin, face.PlaneNormal, false);
        }

        public void Insert3DSketch(bool UpdateEditRebuild)
        {
            if (!Close())
                Open(new double[3], new[] { 0.0, 0, 1 }, true);
        }

        private void Open(double[] origin, double[] normal, bool is3D)
        {
            string typeName = is3D ? "3DProfileFeature" : "ProfileFeature";
            var sketch = new SketchImpl(document, (is3D ? "3DSketch" : "Sketch") + (document.Features.Count(f => f.TypeName == typeName) + 1), origin, normal, is3D);
            document.Features.Add(sketch);
            document.ClearSelection2(true);
            Active = sketch;
        }

        private bool Close()
        {
            var sketch = Active as SketchImpl;
            if (sketch == null)
                return false;
            sketch.Close();
            Active = null;
            return true;
        }

        private T Add<T>(T entity)
        {
            var sketch = Active as SketchImpl;
            if (sketch == null)
                return default(T);
            sketch.Entities.Add(entity);
            return entity;
        }

        private double[] Model(double x, double y, double z)
        {
            return ((SketchImpl)Active).ToModel(x, y, z);
        }

        public SketchSegment CreateCircleByRadius(double XC, double YC, double Zc, double Radius)
        {
            return Active == null ? null : Add(new SketchSegmentImpl(document) { Center = Model(XC, YC, Zc), Radius = Radius });
        }

        public SketchPoint CreatePoint(double X, double Y, double Z)
        {
            return Active == null ? null : Add(new SketchPointImpl(document, X, Y, Z, Model(X, Y, Z)));
        }

        public SketchSegment CreateLine(double X1, double Y1, double Z1, double X2, double Y2, double Z2)
        {
            return Active == null ? null : Add(new SketchSegmentImpl(document) { Start = Model(X1, Y1, Z1), End = Model(X2, Y2, Z2) });
        }

        public object CreateCornerRectangle(double X1, double Y1, double Z1, double X2, double Y2, double Z2)
        {
            if (Active == null)
                return null;
            // Z1 and Z2 are ignored, unlike SolidWorks: every corner lies at sketch z 0, and the
            // result is just the four lines.
            return new object[] { CreateLine(X1, Y1, 0, X2, Y1, 0), CreateLine(X2, Y1, 0, X2, Y2, 0), CreateLine(X2, Y2, 0, X1, Y2, 0), CreateLine(X1, Y2, 0, X1, Y1, 0) };
        }

        // Block instances are features of the document; a definition stands for the instances
        // of one block file.
        private IEnumerable<SketchBlockDefinitionImpl> Definitions()
        {
            return document.Features.Where(f => f.TypeName == SketchBlockInstanceImpl.TypeName)
                .Select(f => FeatureParameters.Get(f.Parameters, "file")).Distinct(StringComparer.OrdinalIgnoreCase)
                .Select(file => new SketchBlockDefinitionImpl(document, file));
        }

        public int GetSketchBlockDefinitionCount() { return Definitions().Count(); }

        public object GetSketchBlockDefinitions()
        {
            var definitions = Definitions().Cast<object>().ToArray();
            return definitions.Length == 0 ? null : definitions;
        }

        public SketchBlockInstance InsertSketchBlockInstance(object Definition, MathPoint InsertionPoint, double Scale, double Angle)
        {
            return ((SketchBlockDefinitionImpl)Definition).AddInstance(InsertionPoint, Scale, Angle);
        }

        public SketchBlockDefinition MakeSketchBlockFromFile(MathPoint InsertionPoint, string FileName, bool LinkToFile, double Scale, double Angle)
        {
            // LinkToFile is ignored, unlike SolidWorks: the block file is never read, only its
            // path is kept in the new instance's parameters.
            if (!System.IO.File.Exists(FileName))
                return null;
            var definition = new SketchBlockDefinitionImpl(document, FileName);
            definition.AddInstance(InsertionPoint, Scale, Angle);
            return definition;
        }
    }

    internal sealed class SketchBlockDefinitionImpl : SketchBlockDefinition
    {
        private readonly ModelDocument document;

        public SketchBlockDefinitionImpl(ModelDocument document, string fileName)
        {
            this.document = document;
            FileName = fileName;
        }

        public string FileName { get; private set; }

        private IEnumerable<FeatureImpl> Instances()
        {
            return document.Features.Where(f => f.TypeName == SketchBlockInstanceImpl.TypeName && string.Equals(FeatureParameters.Get(f.Parameters, "file"), FileName, StringComparison.OrdinalIgnoreCase));
        }

        public object GetInstances()
        {
            var instances = Instances().Select(f => (object)new SketchBlockInstanceImpl(f)).ToArray();
            return instances.Length == 0 ? null : instances;
        }

        // A new instance, named after the block and numbered on.
        internal SketchBlockInstance AddInstance(MathPoint point, double scale, double angle)
        {
            var name = System.IO.Path.GetFileNameWithoutExtension(FileName) + "-" + (Instances().Count() + 1);
            var feature = new FeatureImpl(document, name, SketchBlockInstanceImpl.TypeName, "file=" + FileName + ";point=" + Vec.Format((double[])point.ArrayData)
                + ";scale=" + scale.ToString("R", CultureInfo.InvariantCulture) + ";angle=" + angle.ToString("R", CultureInfo.InvariantCulture));
            document.Features.Add(feature);
            document.RaiseModify();
            return new SketchBlockInstanceImpl(feature);
        }
    }

    internal sealed class SketchBlockInstanceImpl : SketchBlockInstance
    {
        internal const string TypeName = "SketchBlockInst";
        private readonly FeatureImpl feature;

        public SketchBlockInstanceImpl(FeatureImpl feature)
        {
            this.feature = feature;
        }

        public string Name { get { return feature.Name; } set { feature.Name = value; } }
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
            document.RaiseModify();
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
            // UseCached is ignored and no value is evaluated: the resolved value is the stored
            // text itself, where SolidWorks evaluates linked properties and equations.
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
            // Always null here, unlike SolidWorks, which gives the first feature of the component.
            return null;
        }

        public bool Select3(bool Append, SelectData Data)
        {
            return assembly.Selection.Select(this, Append, Data == null ? -1 : Data.Mark, (int)swSelectType_e.swSelCOMPONENTS);
        }
    }
}
