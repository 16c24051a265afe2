// Stand-in for Managed DirectX (Microsoft.DirectX.dll, namespace Microsoft.DirectX): the Matrix and Vector3
// members 001_SelteVo's sMatrix and sVector3 call. Row vectors (v * M), single precision, as DirectX does.
using System;

namespace Microsoft.DirectX
{
    /// <summary>
    /// Unlike the Managed DirectX structs, neither Vector3 nor Matrix here defines operators such
    /// as + or *, so only the named static methods are available.
    /// </summary>
    public struct Vector3
    {
        public float X, Y, Z;

        public Vector3(float x, float y, float z) { X = x; Y = y; Z = z; }

        public static Vector3 Add(Vector3 a, Vector3 b) { return new Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z); }
        public static Vector3 Subtract(Vector3 a, Vector3 b) { return new Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z); }
        public static Vector3 Multiply(Vector3 a, float f) { return new Vector3(a.X * f, a.Y * f, a.Z * f); }
        public static float Dot(Vector3 a, Vector3 b) { return a.X * b.X + a.Y * b.Y + a.Z * b.Z; }

        public static Vector3 Cross(Vector3 a, Vector3 b)
        {
            return new Vector3(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        }

        public float Length() { return (float)Math.Sqrt(X * X + Y * Y + Z * Z); }

        public void Normalize()
        {
            float l = Length();
            if (l == 0f) return;
            X /= l; Y /= l; Z /= l;
        }
    }

    public struct Matrix
    {
        public float M11, M12, M13, M14;
        public float M21, M22, M23, M24;
        public float M31, M32, M33, M34;
        public float M41, M42, M43, M44;

        /// <summary>
        /// Identity is a method here, while in Managed DirectX it is a static property that callers
        /// use as Matrix.Identity without parentheses.
        /// </summary>
        public static Matrix Identity()
        {
            Matrix m = new Matrix();
            m.M11 = 1f; m.M22 = 1f; m.M33 = 1f; m.M44 = 1f;
            return m;
        }

        public static Matrix Translation(float x, float y, float z)
        {
            Matrix m = Identity();
            m.M41 = x; m.M42 = y; m.M43 = z;
            return m;
        }

        public static Matrix Scaling(float x, float y, float z)
        {
            Matrix m = Identity();
            m.M11 = x; m.M22 = y; m.M33 = z;
            return m;
        }

        // Rotations turn counter-clockwise looking down the axis towards the origin (row-vector form).
        public static Matrix RotationX(float a)
        {
            Matrix m = Identity();
            float c = (float)Math.Cos(a), s = (float)Math.Sin(a);
            m.M22 = c; m.M23 = s; m.M32 = -s; m.M33 = c;
            return m;
        }

        public static Matrix RotationY(float a)
        {
            Matrix m = Identity();
            float c = (float)Math.Cos(a), s = (float)Math.Sin(a);
            m.M11 = c; m.M13 = -s; m.M31 = s; m.M33 = c;
            return m;
        }

        public static Matrix RotationZ(float a)
        {
            Matrix m = Identity();
            float c = (float)Math.Cos(a), s = (float)Math.Sin(a);
            m.M11 = c; m.M12 = s; m.M21 = -s; m.M22 = c;
            return m;
        }

        // The instance forms replace the matrix with the one transform.
        public void Scale(float x, float y, float z) { this = Scaling(x, y, z); }
        public void RotateX(float a) { this = RotationX(a); }
        public void RotateY(float a) { this = RotationY(a); }
        public void RotateZ(float a) { this = RotationZ(a); }
        public void Translate(float x, float y, float z) { this = Translation(x, y, z); }

        private float[] ToArray()
        {
            return new[] { M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44 };
        }

        private static Matrix FromArray(float[] a)
        {
            return new Matrix
            {
                M11 = a[0], M12 = a[1], M13 = a[2], M14 = a[3],
                M21 = a[4], M22 = a[5], M23 = a[6], M24 = a[7],
                M31 = a[8], M32 = a[9], M33 = a[10], M34 = a[11],
                M41 = a[12], M42 = a[13], M43 = a[14], M44 = a[15]
            };
        }

        public static Matrix Add(Matrix a, Matrix b)
        {
            float[] x = a.ToArray(), y = b.ToArray();
            for (int i = 0; i < 16; i++) x[i] += y[i];
            return FromArray(x);
        }

        public static Matrix Subtract(Matrix a, Matrix b)
        {
            float[] x = a.ToArray(), y = b.ToArray();
            for (int i = 0; i < 16; i++) x[i] -= y[i];
            return FromArray(x);
        }

        public static Matrix Multiply(Matrix a, Matrix b)
        {
            float[] x = a.ToArray(), y = b.ToArray(), r = new float[16];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                {
                    float s = 0f;
                    for (int k = 0; k < 4; k++) s += x[i * 4 + k] * y[k * 4 + j];
                    r[i * 4 + j] = s;
                }
            return FromArray(r);
        }

        public static Matrix TransposeMatrix(Matrix a)
        {
            float[] x = a.ToArray(), r = new float[16];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++) r[j * 4 + i] = x[i * 4 + j];
            return FromArray(r);
        }
    }
}
