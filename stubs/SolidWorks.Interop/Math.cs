// Stand-in for SolidWorks' math objects: points, vectors and transforms computed for real.
// A transform's ArrayData has 16 values: a 3x3 rotation (rows are the images of the x, y and z
// axes), the translation, the scale and three unused values; a point p goes to (p * R) * s + T.
using System;

namespace SolidWorks.Interop.sldworks
{
    /// <summary>
    /// Computes points, vectors and transforms with real arithmetic on double arrays.
    /// MathUtilityImpl builds each object from ArrayData, copying only the first 3 or 16 values and
    /// throwing ArgumentException when the input is not a double array or has fewer values. Points
    /// and vectors pass their values to MathTransformImpl.Apply to move through a transform, and
    /// vectors skip the translation. Every operation returns a new object, and the ArrayData
    /// getters and setters copy, so an array a caller reads or passes in stays separate from the
    /// object's own values.
    /// </summary>
    internal sealed class MathUtilityImpl : MathUtility
    {
        public object CreatePoint(object ArrayDataIn)
        {
            return new MathPointImpl(Values(ArrayDataIn, 3));
        }

        public object CreateVector(object ArrayDataIn)
        {
            return new MathVectorImpl(Values(ArrayDataIn, 3));
        }

        public object CreateTransform(object ArrayDataIn)
        {
            return new MathTransformImpl(Values(ArrayDataIn, 16));
        }

        // Rotation by Angle (radians, right-handed) about the axis through the point along the vector.
        public object CreateTransformRotateAxis(object PointObjIn, object VectorObjIn, double Angle)
        {
            var p = (double[])((IMathPoint)PointObjIn).ArrayData;
            var v = (double[])((IMathVector)VectorObjIn).ArrayData;
            double length = Math.Sqrt(v[0] * v[0] + v[1] * v[1] + v[2] * v[2]);
            double x = v[0] / length, y = v[1] / length, z = v[2] / length;
            double c = Math.Cos(Angle), s = Math.Sin(Angle), t = 1 - c;
            // Column-vector rotation matrix M (Rodrigues); rows of R are its columns.
            var m = new[,]
            {
                { t * x * x + c, t * x * y - s * z, t * x * z + s * y },
                { t * x * y + s * z, t * y * y + c, t * y * z - s * x },
                { t * x * z - s * y, t * y * z + s * x, t * z * z + c },
            };
            var data = new double[16];
            for (int row = 0; row < 3; row++)
                for (int col = 0; col < 3; col++)
                    data[row * 3 + col] = m[col, row];
            // The axis point stays where it is: T = p - p * R.
            for (int col = 0; col < 3; col++)
                data[9 + col] = p[col] - (p[0] * data[col] + p[1] * data[3 + col] + p[2] * data[6 + col]);
            data[12] = 1;
            return new MathTransformImpl(data);
        }

        internal static double[] Values(object arrayData, int count)
        {
            var values = arrayData as double[];
            if (values == null || values.Length < count)
                throw new ArgumentException("Expected " + count + " values.", "ArrayDataIn");
            var copy = new double[count];
            Array.Copy(values, copy, count);
            return copy;
        }
    }

    internal sealed class MathPointImpl : MathPoint
    {
        private double[] values;

        public MathPointImpl(double[] values)
        {
            this.values = values;
        }

        public object ArrayData
        {
            get { return (double[])values.Clone(); }
            set { values = MathUtilityImpl.Values(value, 3); }
        }

        public object Scale(double Scale)
        {
            return new MathPointImpl(new[] { values[0] * Scale, values[1] * Scale, values[2] * Scale });
        }

        public object MultiplyTransform(object TransformObjIn)
        {
            return new MathPointImpl(((MathTransformImpl)TransformObjIn).Apply(values, true));
        }

        public object AddVector(object VectorObjIn)
        {
            var v = (double[])((IMathVector)VectorObjIn).ArrayData;
            return new MathPointImpl(new[] { values[0] + v[0], values[1] + v[1], values[2] + v[2] });
        }

        public object ConvertToVector()
        {
            return new MathVectorImpl((double[])values.Clone());
        }
    }

    internal sealed class MathVectorImpl : MathVector
    {
        private double[] values;

        public MathVectorImpl(double[] values)
        {
            this.values = values;
        }

        public object ArrayData
        {
            get { return (double[])values.Clone(); }
            set { values = MathUtilityImpl.Values(value, 3); }
        }

        public object MultiplyTransform(object TransformObjIn)
        {
            return new MathVectorImpl(((MathTransformImpl)TransformObjIn).Apply(values, false));
        }

        private static double[] Of(object vector)
        {
            return (double[])((IMathVector)vector).ArrayData;
        }

        public object Cross(object VectorObjIn)
        {
            var o = Of(VectorObjIn);
            return new MathVectorImpl(new[] { values[1] * o[2] - values[2] * o[1], values[2] * o[0] - values[0] * o[2], values[0] * o[1] - values[1] * o[0] });
        }

        public double Dot(object VectorObjIn)
        {
            var o = Of(VectorObjIn);
            return values[0] * o[0] + values[1] * o[1] + values[2] * o[2];
        }

        public double GetLength()
        {
            return Math.Sqrt(Dot(this));
        }

        public object Normalise()
        {
            double length = GetLength();
            return length == 0 ? new MathVectorImpl((double[])values.Clone()) : (object)Scale(1 / length);
        }

        public object Scale(double Scale)
        {
            return new MathVectorImpl(new[] { values[0] * Scale, values[1] * Scale, values[2] * Scale });
        }

        public object Subtract(object VectorObjIn)
        {
            var o = Of(VectorObjIn);
            return new MathVectorImpl(new[] { values[0] - o[0], values[1] - o[1], values[2] - o[2] });
        }
    }

    internal sealed class MathTransformImpl : MathTransform
    {
        private double[] data;

        public MathTransformImpl(double[] data)
        {
            this.data = data;
        }

        public object ArrayData
        {
            get { return (double[])data.Clone(); }
            set { data = MathUtilityImpl.Values(value, 16); }
        }

        // p * R * s (+ T for a point).
        internal double[] Apply(double[] p, bool translate)
        {
            var result = new double[3];
            for (int col = 0; col < 3; col++)
            {
                result[col] = (p[0] * data[col] + p[1] * data[3 + col] + p[2] * data[6 + col]) * data[12];
                if (translate)
                    result[col] += data[9 + col];
            }
            return result;
        }

        // This transform first, then the other.
        public object Multiply(object TransformObjIn)
        {
            var other = (double[])((IMathTransform)TransformObjIn).ArrayData;
            var result = new double[16];
            for (int row = 0; row < 3; row++)
                for (int col = 0; col < 3; col++)
                    for (int k = 0; k < 3; k++)
                        result[row * 3 + col] += data[row * 3 + k] * other[k * 3 + col];
            var second = new MathTransformImpl(other);
            var translation = second.Apply(new[] { data[9], data[10], data[11] }, true);
            Array.Copy(translation, 0, result, 9, 3);
            // The combined matrix carries the first scale inside its rows.
            for (int i = 0; i < 9; i++)
                result[i] *= data[12];
            result[12] = other[12];
            return new MathTransformImpl(result);
        }

        public object Inverse()
        {
            var result = new double[16];
            double scale = data[12];
            for (int row = 0; row < 3; row++)
                for (int col = 0; col < 3; col++)
                    result[row * 3 + col] = data[col * 3 + row];
            result[12] = 1 / scale;
            // -T applied through the inverse rotation and scale.
            for (int col = 0; col < 3; col++)
                result[9 + col] = -(data[9] * result[col] + data[10] * result[3 + col] + data[11] * result[6 + col]) / scale;
            return new MathTransformImpl(result);
        }
    }
}
