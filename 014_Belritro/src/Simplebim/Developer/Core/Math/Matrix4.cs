/*
 * A 4x4 float matrix for 3D transforms, kept as 16 values in column-major order, so index
 * col*4+row holds each entry and m[12..14] hold the translation. Translate and Rotate build a
 * helper matrix, post-multiply it onto this one with the * operator, and copy the product back
 * with Set, so each step acts in the matrix's current local frame. The Vector3 * Matrix4 operator
 * applies the matrix to a point. GetRotationMatrixFromEulerAngles and GetEulerAngles convert in
 * opposite directions between angles in radians and the rotation block. Get exposes the live
 * array, so writes through it change the matrix.
 */
using System;
using System.Runtime.CompilerServices;

namespace Belritro.Simplebim.Developer.Core.Math
{
    public class Matrix4
    {
        // to convert degrees to radians
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float Deg2rad(float x)
        {
            // Multiplies before dividing, so 180 maps to Pi and 90 to Pi/2.
            return x * Constants.MathConstants.Pi / 180f;
        }

        // to convert radians to degrees
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float Rad2deg(float x)
        {
            return x * 180f / Constants.MathConstants.Pi;
        }

        #region Constructors
        // Column-major Default constructor - identity matrix
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Matrix4()
        {
            // The diagonal indices 0, 5, 10 and 15 are the same in row- and column-major order, so
            // this identity needs no layout care.
            m = new float[16];
            m[0] = 1;
            m[1] = 0;
            m[2] = 0;
            m[3] = 0;
            m[4] = 0;
            m[5] = 1;
            m[6] = 0;
            m[7] = 0;
            m[8] = 0;
            m[9] = 0;
            m[10] = 1;
            m[11] = 0;
            m[12] = 0;
            m[13] = 0;
            m[14] = 0;
            m[15] = 1;
        }

        /// matrix coefficients are Column Major
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Matrix4(float m0, float m1, float m2, float m3, float m4, float m5, float m6, float m7, float m8, float m9, float m10, float m11, float m12, float m13, float m14, float m15)
        {
            // m0..m3 form the first column, m12..m14 the translation and m15 the bottom-right
            // corner.
            m = new float[16];
            m[0] = m0;
            m[1] = m1;
            m[2] = m2;
            m[3] = m3;
            m[4] = m4;
            m[5] = m5;
            m[6] = m6;
            m[7] = m7;
            m[8] = m8;
            m[9] = m9;
            m[10] = m10;
            m[11] = m11;
            m[12] = m12;
            m[13] = m13;
            m[14] = m14;
            m[15] = m15;
        }

        /// <summary>
        /// Copies the first 16 entries into a fresh array, so later edits to mat do not reach this
        /// matrix. A shorter array throws IndexOutOfRangeException and extra entries are ignored.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public Matrix4(float[] mat)
        {
            m = new float[16];
            for (int i = 0; i < 16; i++)
                m[i] = mat[i];
        }
        #endregion


        #region Public methods

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Identity()
        {
            // Resets in place rather than allocating, so an array obtained earlier from Get stays
            // tied to this matrix.
            m[1] = m[2] = m[3] = m[4] = m[6] = m[7] = m[8] = m[9] = m[11] = m[12] = m[13] = m[14] = 0.0f;
            m[0] = m[5] = m[10] = m[15] = 1.0f;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Set(float[] param)
        {
            // Copies values into the existing array. The same rules on length apply as in the
            // array constructor.
            for (int i = 0; i < 16; i++)
                m[i] = param[i];
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public float[] Get()
        {
            // Returns the internal array itself, not a copy; GetRotationMatrix relies on this to
            // clear the translation through Get.
            return m;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Vector3 Col(int ncol)
        {
            // Wraps column indices, so 5 reads column 1. A negative index stays negative under C#
            // %, for example -1 % 4 is -1, and falls to the zero vector. Each case skips the
            // bottom row.
            ncol %= 4;
            switch (ncol)
            {
                case 0:
                    return new Vector3(m[0], m[1], m[2]);
                case 1:
                    return new Vector3(m[4], m[5], m[6]);
                case 2:
                    return new Vector3(m[8], m[9], m[10]);
                case 3:
                    return new Vector3(m[12], m[13], m[14]);
                default:
                    {
                        return new Vector3(0, 0, 0);
                    }
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Normalize()
        {
            // Gram-Schmidt on the first two columns, with the third rebuilt as their cross
            // product. This yields an orthonormal basis, drops any scale, and leaves translation
            // and the bottom row alone. Example: col0 (2,0,0) and col1 (1,1,0) give (1,0,0),
            // (0,1,0) and (0,0,1).
            Vector3 col0 = Col(0).Norm();
            Vector3 col1 = Col(1);

            Vector3 o = (col1 - col0 * col1.Dot(col0)).Norm();
            Vector3 n = col0.Cross(o).Norm();

            m[0] = col0.mX;
            m[1] = col0.mY;
            m[2] = col0.mZ;
            m[4] = o.mX;
            m[5] = o.mY;
            m[6] = o.mZ;
            m[8] = n.mX;
            m[9] = n.mY;
            m[10] = n.mZ;
        }

        /// Translate matrix by vector
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Translate(Vector3 v)
        {
            Translate(v.mX, v.mY, v.mZ);
        }

        /// Translate matrix by vector with coords
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Translate(float x, float y, float z)
        {
            Matrix4 mat = new Matrix4();

            mat.m[1] =
                mat.m[2] =
                    mat.m[3] =
                        mat.m[4] =
                            mat.m[6] =
                                mat.m[7] =
                                    mat.m[8] =
                                        mat.m[9] =
                                            mat.m[11] = 0.0f;

            mat.m[0] =
                mat.m[5] =
                    mat.m[10] = 1.0f;
            mat.m[15] = 1;

            // The translation sits in column 3, entries 12 to 14.
            mat.m[12] = x;
            mat.m[13] = y;
            mat.m[14] = z;

            // Post-multiplying passes the offset through the current rotation and scale before it
            // is added. If this is a 90 degree turn about Z, Translate(1,0,0) moves the position
            // by (0,1,0).
            Set((this * mat).Get());
        }

        /// multiply with other matrix - static function
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Matrix4 operator *(Matrix4 l, Matrix4 r)
        {
            Matrix4 mat = new Matrix4();
            // Each entry is the dot product of row (i%4) of l with column (i/4) of r. The result
            // goes into a new matrix, so l and r may be the same object.
            mat.m[0] = l.m[0] * r.m[0] + l.m[4] * r.m[1] + l.m[8] * r.m[2] + l.m[12] * r.m[3];
            mat.m[1] = l.m[1] * r.m[0] + l.m[5] * r.m[1] + l.m[9] * r.m[2] + l.m[13] * r.m[3];
            mat.m[2] = l.m[2] * r.m[0] + l.m[6] * r.m[1] + l.m[10] * r.m[2] + l.m[14] * r.m[3];
            mat.m[3] = l.m[3] * r.m[0] + l.m[7] * r.m[1] + l.m[11] * r.m[2] + l.m[15] * r.m[3];

            mat.m[4] = l.m[0] * r.m[4] + l.m[4] * r.m[5] + l.m[8] * r.m[6] + l.m[12] * r.m[7];
            mat.m[5] = l.m[1] * r.m[4] + l.m[5] * r.m[5] + l.m[9] * r.m[6] + l.m[13] * r.m[7];
            mat.m[6] = l.m[2] * r.m[4] + l.m[6] * r.m[5] + l.m[10] * r.m[6] + l.m[14] * r.m[7];
            mat.m[7] = l.m[3] * r.m[4] + l.m[7] * r.m[5] + l.m[11] * r.m[6] + l.m[15] * r.m[7];

            mat.m[8] = l.m[0] * r.m[8] + l.m[4] * r.m[9] + l.m[8] * r.m[10] + l.m[12] * r.m[11];
            mat.m[9] = l.m[1] * r.m[8] + l.m[5] * r.m[9] + l.m[9] * r.m[10] + l.m[13] * r.m[11];
            mat.m[10] = l.m[2] * r.m[8] + l.m[6] * r.m[9] + l.m[10] * r.m[10] + l.m[14] * r.m[11];
            mat.m[11] = l.m[3] * r.m[8] + l.m[7] * r.m[9] + l.m[11] * r.m[10] + l.m[15] * r.m[11];

            mat.m[12] = l.m[0] * r.m[12] + l.m[4] * r.m[13] + l.m[8] * r.m[14] + l.m[12] * r.m[15];
            mat.m[13] = l.m[1] * r.m[12] + l.m[5] * r.m[13] + l.m[9] * r.m[14] + l.m[13] * r.m[15];
            mat.m[14] = l.m[2] * r.m[12] + l.m[6] * r.m[13] + l.m[10] * r.m[14] + l.m[14] * r.m[15];
            mat.m[15] = l.m[3] * r.m[12] + l.m[7] * r.m[13] + l.m[11] * r.m[14] + l.m[15] * r.m[15];
            return mat;
        }

        /// transform vector - static function
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Vector3 operator *(Vector3 l, Matrix4 r)
        {
            Vector3 result = new Vector3();
            // Treats l as a point with w = 1, so translation is added. The bottom row is ignored
            // and there is no perspective divide. With translation (5,0,0) and no rotation,
            // (1,2,3) maps to (6,2,3).
            result.mX = r.m[0] * l.mX + r.m[4] * l.mY + r.m[8] * l.mZ + r.m[12];
            result.mY = r.m[1] * l.mX + r.m[5] * l.mY + r.m[9] * l.mZ + r.m[13];
            result.mZ = r.m[2] * l.mX + r.m[6] * l.mY + r.m[10] * l.mZ + r.m[14];
            return result;
        }

        // Get rotation values in euler angles. ax,ay,az (around X,Y,Z)
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void GetEulerAngles(ref float ax, ref float ay, ref float az)
        {
            if (m[2] > -1)
            {
                if (m[2] < 1)
                {
                    // The inverse of GetRotationMatrixFromEulerAngles: m[2] holds -sin(ay). Inside
                    // (-1, 1) Asin is defined and cos(ay) is nonzero, so the two Atan2 pairs give
                    // ax and az uniquely.
                    ay = (float)(System.Math.Asin(-m[2]));
                    ax = (float)(System.Math.Atan2(m[6], m[10]));
                    az = (float)(System.Math.Atan2(m[1], m[0]));
                }
                else // r20 = +1
                {
                    // At ay = -90 degrees x and z rotate about the same axis (gimbal lock), so az
                    // is fixed at 0 and ax carries the combined angle. The >= 1 case also catches
                    // values pushed just past 1 by float drift, where Asin would return NaN.
                    ay = (float)(-System.Math.PI / 2.0);
                    // With m[2] = 1, m[4] = -sin(ax+az) and m[5] = cos(ax+az), so this Atan2
                    // returns ax+az.
                    ax = (float)(System.Math.Atan2(-m[4], m[5]));
                    az = 0.0f;
                }
            }
            else // r20 = -1
            {
                // Same lock at ay = +90 degrees.
                ay = (float)(System.Math.PI / 2.0);
                // With m[2] = -1, m[4] = sin(ax-az) and m[5] = cos(ax-az), so this Atan2 gives
                // ax-az, which equals ax once az is 0.
                ax = (float)(System.Math.Atan2(m[4], m[5]));
                az = 0.0f;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static float[] GetRotationMatrixFromEulerAngles(float ax, float ay, float az)
        {
            // Builds Rz*Ry*Rx in column-major order from angles in radians, so a column vector is
            // turned about X first, then Y, then Z. The trig runs in double and each entry is cast
            // to float. Translation is zero.
            float[] m = new float[16];
            
            double sinX = System.Math.Sin(ax);
            double cosX = System.Math.Cos(ax);
            double sinY = System.Math.Sin(ay);
            double cosY = System.Math.Cos(ay);
            double sinZ = System.Math.Sin(az);
            double cosZ = System.Math.Cos(az);

            m[0] = (float)(cosY * cosZ);
            m[1] = (float)(cosY * sinZ);
            m[2] = (float)(-sinY);
            m[3] = 0;

            m[4] = (float)(-cosX * sinZ + sinX * sinY * cosZ);
            m[5] = (float)(cosX * cosZ + sinX * sinY * sinZ);
            m[6] = (float)(sinX * cosY);
            m[7] = 0;

            m[8] = (float)(sinX * sinZ + cosX * sinY * cosZ);
            m[9] = (float)(-sinX * cosZ + cosX * sinY * sinZ);
            m[10] = (float)(cosX * cosY);
            m[11] = 0;

            m[12] = 0;
            m[13] = 0;
            m[14] = 0;
            m[15] = 1;

            return m;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Matrix4 GetRotationMatrix()
        {
            // The copy keeps any scale in the upper 3x3; only the translation column is cleared.
            Matrix4 rotMatrix = new Matrix4();

            // Set matrix and overwrite position
            rotMatrix.Set(m);
            rotMatrix.Get()[12] = 0;
            rotMatrix.Get()[13] = 0;
            rotMatrix.Get()[14] = 0;

            return rotMatrix;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Rotate(float angle, Vector3 axis, bool radians)
        {
            Rotate(angle, axis.mX, axis.mY, axis.mZ, radians);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Rotate(float angle, float x, float y, float z, bool radians)
        {
            // The angle is taken as degrees unless radians is true.
            if (!radians)
                angle = Deg2rad(angle);

            // length of param to get unit vector
            float length = (float)System.Math.Sqrt(x * x + y * y + z * z);

            // cache some values for performance:
            float ct = (float)System.Math.Cos(angle);
            // These are the terms of the axis-angle (Rodrigues) rotation formula.
            float num = 1.0f - ct;
            float st = (float)System.Math.Sin(angle);

            // set unit vector (axis)
            if (length != 0)
            {
                // A zero-length axis skips the division and stays at zero.
                x /= length;
                y /= length;
                z /= length;
            }

            Matrix4 mat = new Matrix4();

            // Stored in column-major order. Example: axis (0,0,1) at 90 degrees gives ct 0, st 1
            // and num 1, so m[1] = 1 and m[4] = -1, which turns the x-axis onto the y-axis.
            mat.m[0] = num * x * x + ct;
            mat.m[1] = num * x * y + st * z;
            mat.m[2] = num * x * z - st * y;
            mat.m[3] = 0.0f;

            mat.m[4] = num * x * y - st * z;
            mat.m[5] = num * y * y + ct;
            mat.m[6] = num * y * z + st * x;
            mat.m[7] = 0.0f;

            mat.m[8] = num * x * z + st * y;
            mat.m[9] = num * y * z - st * x;
            mat.m[10] = num * z * z + ct;
            mat.m[11] = 0.0f;

            mat.m[12] = 0.0f;
            mat.m[13] = 0.0f;
            mat.m[14] = 0.0f;
            mat.m[15] = 1.0f;

            // Re-orthogonalizes the rotation to remove the rounding left by the float trig above.
            mat.Normalize();

            // Post-multiplied like Translate, so the turn happens about the matrix's own origin
            // and axes, and the order of Translate and Rotate calls changes the result.
            Set((this * mat).Get());
        }
        #endregion

        #region Private members
        /// <summary>
        /// Each constructor allocates this array, and afterwards it is only written in place, never
        /// replaced.
        /// </summary>
        private float[] m;
        #endregion
    }
}
