// Stand-in for SolidWorks' geometry: sketches on planes and planar faces, reference planes, and the
// bodies of extruded profiles (a polygon or a circle) with their faces, edges and vertices. Cuts,
// surface cuts, fillets and chamfers are kept as features with their parameters; they leave the
// body as it is. A feature's parameters are "key=value" pairs separated by ';', and a part's body
// comes from its "Extrusion" features, so a part file describes its body the same way.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SolidWorks.Interop.swconst;

namespace SolidWorks.Interop.sldworks
{
    /// <summary>
    /// Models sketches and solids with plain three-element double arrays. Vec supplies the vector
    /// arithmetic and a sketch frame whose x axis is perpendicular to world y, or world x when the
    /// normal lies within about 25 degrees of ±y; transforms built from that frame carry sketch
    /// coordinates into model space. A sketch gathers segments in Entities. Profiles joins line
    /// segments end to end into closed polygons and takes each circle as it is, and Close stores
    /// the results in Parameters as Profile strings joined by '/'. BodyImpl turns one profile and a
    /// direction into caps first, then side faces with outward normals (one unnormalled side for a
    /// circle). Each face, edge, segment, point and body selects itself through the document's
    /// Selection under its SolidWorks selection type.
    /// </summary>
    internal static class Vec
    {
        public static double[] Add(double[] a, double[] b) { return new[] { a[0] + b[0], a[1] + b[1], a[2] + b[2] }; }
        public static double[] Sub(double[] a, double[] b) { return new[] { a[0] - b[0], a[1] - b[1], a[2] - b[2] }; }
        public static double[] Scale(double[] a, double s) { return new[] { a[0] * s, a[1] * s, a[2] * s }; }
        public static double Dot(double[] a, double[] b) { return a[0] * b[0] + a[1] * b[1] + a[2] * b[2]; }
        public static double[] Cross(double[] a, double[] b) { return new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] }; }
        public static double Length(double[] a) { return Math.Sqrt(Dot(a, a)); }
        public static double[] Unit(double[] a) { return Scale(a, 1 / Length(a)); }
        public static bool Same(double[] a, double[] b) { return Length(Sub(a, b)) < 1e-9; }
        public static string Format(double[] a) { return string.Join(",", a.Take(3).Select(v => v.ToString("R", CultureInfo.InvariantCulture))); }
        public static double[] Parse(string text) { return text.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray(); }

        // A frame on a plane: x and y in the plane, z its normal. Standard planes get SolidWorks'
        // sketch axes (Front: x, y; Top: x, -z; Right: -z, y).
        public static double[][] Frame(double[] normal)
        {
            var z = Unit(normal);
            var x = Math.Abs(z[1]) < 0.9 ? Unit(Cross(new[] { 0.0, 1, 0 }, z)) : new[] { 1.0, 0, 0 };
            return new[] { x, Cross(z, x), z };
        }

        // The transform from a frame at origin to model space.
        public static MathTransformImpl Transform(double[] origin, double[][] frame)
        {
            var data = new double[16];
            for (int row = 0; row < 3; row++)
                Array.Copy(frame[row], 0, data, row * 3, 3);
            Array.Copy(origin, 0, data, 9, 3);
            data[12] = 1;
            return new MathTransformImpl(data);
        }
    }

    internal static class FeatureParameters
    {
        public static string Get(string parameters, string key)
        {
            var pair = (parameters ?? string.Empty).Split(';').FirstOrDefault(p => p.StartsWith(key + "=", StringComparison.Ordinal));
            return pair == null ? null : pair.Substring(key.Length + 1);
        }
    }

    // A closed profile in model space: a polygon, or a circle when Radius is set.
    internal sealed class Profile
    {
        public List<double[]> Points = new List<double[]>();
        public double[] Center;
        public double Radius;

        public override string ToString()
        {
            return Center != null
                ? "circle " + Vec.Format(Center) + "," + Radius.ToString("R", CultureInfo.InvariantCulture)
                : "polygon " + string.Join(" ", Points.Select(Vec.Format));
        }

        public static Profile Parse(string text)
        {
            var parts = text.Split(' ');
            if (parts[0] == "circle")
            {
                var values = Vec.Parse(parts[1]);
                return new Profile { Center = values.Take(3).ToArray(), Radius = values[3] };
            }
            return new Profile { Points = parts.Skip(1).Select(Vec.Parse).ToList() };
        }
    }

    internal sealed class SketchImpl : FeatureImpl, Sketch
    {
        private readonly double[] origin;
        private readonly double[][] frame;
        public readonly bool Is3D;
        public readonly List<object> Entities = new List<object>();

        public SketchImpl(ModelDocument document, string name, double[] origin, double[] normal, bool is3D)
            : base(document, name, is3D ? "3DProfileFeature" : "ProfileFeature", string.Empty)
        {
            this.origin = origin;
            frame = Vec.Frame(normal);
            Is3D = is3D;
        }

        public double[] Normal { get { return frame[2]; } }

        public MathTransform ModelToSketchTransform
        {
            get { return (MathTransform)(Is3D ? Vec.Transform(new double[3], Vec.Frame(new[] { 0.0, 0, 1 })) : Vec.Transform(origin, frame)).Inverse(); }
        }

        public double[] ToModel(double x, double y, double z)
        {
            return Is3D ? new[] { x, y, z } : Vec.Transform(origin, frame).Apply(new[] { x, y, z }, true);
        }

        // Each circle, and each chain of lines that comes back to its start.
        public List<Profile> Profiles()
        {
            var result = Entities.OfType<SketchSegmentImpl>().Where(s => s.Center != null)
                .Select(s => new Profile { Center = s.Center, Radius = s.Radius }).ToList();
            var lines = Entities.OfType<SketchSegmentImpl>().Where(s => s.Center == null).ToList();
            while (lines.Count > 0)
            {
                var profile = new Profile();
                var current = lines[0];
                lines.RemoveAt(0);
                profile.Points.Add(current.Start);
                var end = current.End;
                while (!Vec.Same(end, profile.Points[0]))
                {
                    var next = lines.FirstOrDefault(l => Vec.Same(l.Start, end) || Vec.Same(l.End, end));
                    if (next == null)
                        break;
                    lines.Remove(next);
                    profile.Points.Add(end);
                    end = Vec.Same(next.Start, end) ? next.End : next.Start;
                }
                if (Vec.Same(end, profile.Points[0]) && profile.Points.Count > 2)
                    result.Add(profile);
            }
            return result;
        }

        internal void Close()
        {
            Parameters = "profiles=" + string.Join("/", Profiles());
        }
    }

    internal sealed class SketchSegmentImpl : SketchSegment
    {
        private readonly ModelDocument document;
        public double[] Start, End, Center;
        public double Radius;

        public SketchSegmentImpl(ModelDocument document)
        {
            this.document = document;
        }

        public bool Select4(bool Append, SelectData Data)
        {
            return document.Selection.Select(this, Append, Data == null ? 0 : Data.Mark, (int)swSelectType_e.swSelSKETCHSEGS);
        }
    }

    internal sealed class SketchPointImpl : SketchPoint
    {
        private readonly ModelDocument document;
        public readonly double[] Point;

        public SketchPointImpl(ModelDocument document, double x, double y, double z, double[] point)
        {
            this.document = document;
            X = x;
            Y = y;
            Z = z;
            Point = point;
        }

        public int Color { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public bool Select4(bool Append, SelectData Data)
        {
            return document.Selection.Select(this, Append, Data == null ? 0 : Data.Mark, (int)swSelectType_e.swSelSKETCHPOINTS);
        }
    }

    internal sealed class RefPlaneImpl : RefPlane
    {
        private readonly double[] origin;
        private readonly double[][] frame;

        public RefPlaneImpl(double[] origin, double[] normal)
        {
            this.origin = origin;
            frame = Vec.Frame(normal);
        }

        public MathTransform Transform { get { return Vec.Transform(origin, frame); } }

        public object CornerPoints
        {
            get
            {
                // The corners sit at a fixed ±0.1 along the plane's axes around its origin, a
                // square 0.2 across, whereas SolidWorks gives the corners of the plane at the size
                // it is displayed, which can change.
                return new[] { new[] { 1, 1 }, new[] { -1, 1 }, new[] { -1, -1 }, new[] { 1, -1 } }
                    .Select(c => (object)new MathPointImpl(Vec.Add(origin, Vec.Add(Vec.Scale(frame[0], 0.1 * c[0]), Vec.Scale(frame[1], 0.1 * c[1])))))
                    .ToArray();
            }
        }
    }

    internal sealed class VertexImpl : Vertex
    {
        private readonly double[] point;

        public VertexImpl(double[] point)
        {
            this.point = point;
        }

        public object GetPoint() { return point.Clone(); }
    }

    internal sealed class EdgeImpl : Edge, Entity
    {
        private readonly ModelDocument document;
        public readonly double[] Start, End;

        // A closed edge (a circle) has no vertices.
        public EdgeImpl(ModelDocument document, double[] start, double[] end)
        {
            this.document = document;
            Start = start;
            End = end;
        }

        public object GetStartVertex() { return Start == null ? null : new VertexImpl(Start); }
        public object GetEndVertex() { return End == null ? null : new VertexImpl(End); }

        public bool Select4(bool Append, SelectData Data)
        {
            return document.Selection.Select(this, Append, Data == null ? 0 : Data.Mark, (int)swSelectType_e.swSelEDGES);
        }

        public override string ToString()
        {
            return Start == null ? "closed" : Vec.Format(Start) + ">" + Vec.Format(End);
        }
    }

    // A planar face bounded by a polygon or a circle, or the side of a cylinder (no normal).
    internal sealed class FaceImpl : Face2, Entity
    {
        private readonly ModelDocument document;
        private readonly BodyImpl body;
        public readonly double[] PlaneNormal;
        public readonly Profile Boundary;

        public FaceImpl(ModelDocument document, BodyImpl body, Profile boundary, double[] normal)
        {
            this.document = document;
            this.body = body;
            Boundary = boundary;
            PlaneNormal = normal;
        }

        public object Normal { get { return PlaneNormal == null ? new double[3] : (double[])PlaneNormal.Clone(); } }

        public object GetNextFace()
        {
            int index = body.Faces.IndexOf(this);
            return index + 1 < body.Faces.Count ? body.Faces[index + 1] : null;
        }

        public double[] Origin { get { return Boundary.Center ?? Boundary.Points[0]; } }

        // The nearest point of a planar face.
        public object GetClosestPointOn(double X, double Y, double Z)
        {
            // On the side of a cylinder PlaneNormal is null, so this line throws a
            // NullReferenceException; SolidWorks also returns the nearest point on curved faces.
            var point = new[] { X, Y, Z };
            var projected = Vec.Sub(point, Vec.Scale(PlaneNormal, Vec.Dot(Vec.Sub(point, Origin), PlaneNormal)));
            if (Boundary.Center != null)
            {
                var offset = Vec.Sub(projected, Boundary.Center);
                return Vec.Length(offset) <= Boundary.Radius ? projected : Vec.Add(Boundary.Center, Vec.Scale(Vec.Unit(offset), Boundary.Radius));
            }
            if (Inside(projected))
                return projected;
            return Enumerable.Range(0, Boundary.Points.Count)
                .Select(i => ClosestOnSegment(projected, Boundary.Points[i], Boundary.Points[(i + 1) % Boundary.Points.Count]))
                .OrderBy(p => Vec.Length(Vec.Sub(p, projected))).First();
        }

        private static double[] ClosestOnSegment(double[] p, double[] a, double[] b)
        {
            var ab = Vec.Sub(b, a);
            var t = Math.Max(0, Math.Min(1, Vec.Dot(Vec.Sub(p, a), ab) / Vec.Dot(ab, ab)));
            return Vec.Add(a, Vec.Scale(ab, t));
        }

        // Whether a point of the plane lies in the polygon: the angles it sees the edges under add
        // up to a full turn.
        private bool Inside(double[] p)
        {
            double sum = 0;
            for (int i = 0; i < Boundary.Points.Count; i++)
            {
                var a = Vec.Sub(Boundary.Points[i], p);
                var b = Vec.Sub(Boundary.Points[(i + 1) % Boundary.Points.Count], p);
                if (Vec.Length(a) < 1e-12 || Vec.Length(b) < 1e-12)
                    return true;
                sum += Math.Atan2(Vec.Dot(Vec.Cross(a, b), PlaneNormal), Vec.Dot(a, b));
            }
            return Math.Abs(sum) > Math.PI;
        }

        public object GetTessTriangles(bool NoConversion)
        {
            // SolidWorks returns the coordinates of the face's triangles here; this stub throws on
            // every call, so code that tessellates faces cannot run against it.
            throw new NotSupportedException("Tessellation is not in the stand-in.");
        }

        public bool Select4(bool Append, SelectData Data)
        {
            return document.Selection.Select(this, Append, Data == null ? 0 : Data.Mark, (int)swSelectType_e.swSelFACES);
        }
    }

    // The solid of a profile extruded along a direction.
    internal sealed class BodyImpl : Body2
    {
        private readonly ModelDocument document;
        public readonly List<FaceImpl> Faces = new List<FaceImpl>();
        public readonly List<EdgeImpl> Edges = new List<EdgeImpl>();

        public BodyImpl(ModelDocument document, string name, Profile profile, double[] direction, double depth)
        {
            this.document = document;
            Name = name;
            var offset = Vec.Scale(direction, depth);
            if (profile.Center != null)
            {
                var top = new Profile { Center = Vec.Add(profile.Center, offset), Radius = profile.Radius };
                Faces.Add(new FaceImpl(document, this, profile, Vec.Scale(direction, -1)));
                Faces.Add(new FaceImpl(document, this, top, direction));
                Faces.Add(new FaceImpl(document, this, profile, null));
                Edges.Add(new EdgeImpl(document, null, null));
                Edges.Add(new EdgeImpl(document, null, null));
                return;
            }
            var bottom = profile.Points;
            var topPoints = bottom.Select(p => Vec.Add(p, offset)).ToList();
            var center = Vec.Scale(bottom.Aggregate(new double[3], Vec.Add), 1.0 / bottom.Count);
            Faces.Add(new FaceImpl(document, this, profile, Vec.Scale(direction, -1)));
            Faces.Add(new FaceImpl(document, this, new Profile { Points = topPoints }, direction));
            for (int i = 0; i < bottom.Count; i++)
            {
                int j = (i + 1) % bottom.Count;
                var normal = Vec.Unit(Vec.Cross(Vec.Sub(bottom[j], bottom[i]), direction));
                if (Vec.Dot(normal, Vec.Sub(bottom[i], center)) < 0)
                    normal = Vec.Scale(normal, -1);
                Faces.Add(new FaceImpl(document, this, new Profile { Points = new List<double[]> { bottom[i], bottom[j], topPoints[j], topPoints[i] } }, normal));
                Edges.Add(new EdgeImpl(document, bottom[i], bottom[j]));
                Edges.Add(new EdgeImpl(document, topPoints[i], topPoints[j]));
                Edges.Add(new EdgeImpl(document, bottom[i], topPoints[i]));
            }
        }

        public string Name { get; private set; }
        public object GetFirstFace() { return Faces.FirstOrDefault(); }
        public object GetEdges() { return Edges.Cast<object>().ToArray(); }

        public bool Select2(bool Append, SelectData Data)
        {
            return document.Selection.Select(this, Append, Data == null ? 0 : Data.Mark, (int)swSelectType_e.swSelSOLIDBODIES);
        }

    }
}
