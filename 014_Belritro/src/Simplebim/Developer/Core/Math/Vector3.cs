/*
 * Represents a mutable three-component float vector with dot and cross products, length,
 * normalization and component-wise arithmetic. Cross, Norm and the operators return new instances;
 * only the mX, mY and mZ setters change one, and as a class that change is visible through every
 * reference.
 */
using System;

namespace Belritro.Simplebim.Developer.Core.Math
{
    [CLSCompliant(true)]
    public class Vector3
    {
        private float __x;
        private float __y;
        private float __z;

        #region Constructors
        /// <summary>
        /// Uses only the first three elements; a shorter array throws, and extra ones are ignored.
        /// </summary>
        public Vector3(float[] v)
        {
            __x = v[0];
            __y = v[1];
            __z = v[2];
        }

        public Vector3()
        {
            __x = 0.0f;
            __y = 0.0f;
            __z = 0.0f;
        }

        public Vector3(float x, float y, float z)
        {
            __x = x;
            __y = y;
            __z = z;
        }
        #endregion Constructors

        #region Params as Properties
        public float mX
        {
            get { return __x; }
            set { __x = value; }
        }

        public float mY
        {
            get { return __y; }
            set { __y = value; }
        }

        public float mZ
        {
            get { return __z; }
            set { __z = value; }
        }
        #endregion

        #region Vector operations

        public float Dot(Vector3 v)
        {
            return __x * v.__x + __y * v.__y + __z * v.__z;
        }

        public Vector3 Cross(Vector3 v)
        {
            // The negated middle term equals z*v.x - x*v.z; (1,0,0) cross (0,1,0) gives (0,0,1).
            return new Vector3(__y * v.__z - __z * v.__y, -(__x * v.__z - __z * v.__x), __x * v.__y - __y * v.__x);
        }

        public float Length()
        {
            return (float)System.Math.Sqrt(__x * __x + __y * __y + __z * __z);
        }

        public Vector3 Norm()
        {
            float length = Length();
            // Returning the zero vector avoids dividing by zero; (3,0,4) has length 5 and becomes
            // (0.6,0,0.8).
            if (length != 0.0f)
                return new Vector3(__x / length, __y / length, __z / length);
            else
                return new Vector3(0.0f, 0.0f, 0.0f);
        }
        #endregion

        #region Operators
        /// <summary>
        /// Only vector times scalar is defined, so the float must come on the right.
        /// </summary>
        public static Vector3 operator *(Vector3 v, float f)
        {
            return new Vector3(f * v.__x, f * v.__y, f * v.__z);
        }

        public static Vector3 operator +(Vector3 l, Vector3 r)
        {
            return new Vector3(l.__x + r.__x, l.__y + r.__y, l.__z + r.__z);
        }

        public static Vector3 operator -(Vector3 l, Vector3 r)
        {
            return new Vector3(l.__x - r.__x, l.__y - r.__y, l.__z - r.__z);
        }

        public static Vector3 operator -(Vector3 l)
        {
            return new Vector3(-l.__x, -l.__y, -l.__z);
        }
        #endregion
    }
}
