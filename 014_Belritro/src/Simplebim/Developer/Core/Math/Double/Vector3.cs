/*
 * Holds a mutable three-component double vector and the arithmetic done on it. Cross, Norm and the
 * arithmetic operators build new Vector3 instances and leave their operands unchanged; only the
 * property setters change an instance. The alias methods and static helpers delegate to a small
 * core of Dot, Cross, Length, Norm and the operators. For example, DistanceSquared goes through
 * subtraction and Dot, and AngleInRadians goes through Cross, Length and Dot. Equality compares
 * components exactly, and Equals and == share that rule.
 */
using System;
using Belritro.Simplebim.Developer.Core.Math.Double;

namespace Belritro.Simplebim.Developer.Core.Math.Double
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1724")]

    [CLSCompliant(true)]
    public class Vector3
    {
        /// <summary>
        /// These fields are the only storage; mX and X, mY and Y, mZ and Z read and write the same
        /// field.
        /// </summary>
        double _x;
        double _y;
        double _z;
        /// <summary>
        /// Reads only elements 0 to 2, so a shorter array throws and any extra elements are
        /// ignored.
        /// </summary>
        public Vector3(double[] v)
        {
            this._x = v[0];
            this._y = v[1];
            this._z = v[2];
        }
        // A copy, as part 010's geometry helpers construct one from another vector.
        public Vector3(Vector3 v) : this(v.mX, v.mY, v.mZ)
        {
        }
        public Vector3()
        {
            _x = 0;
            _y = 0;
            _z = 0;
        }
        public Vector3(double x, double y, double z)
        {
            this._x = x;
            this._y = y;
            this._z = z;
        }
        public double mX
        {
            get { return _x; }
            set { _x = value; }
        }
        public double mY
        {
            get { return _y; }
            set { _y = value; }
        }
        public double mZ
        {
            get { return _z; }
            set { _z = value; }
        }
        // Other names callers use for mX/mY/mZ, Length(), Norm() and v * m.
        public double X { get { return _x; } set { _x = value; } }
        public double Y { get { return _y; } set { _y = value; } }
        public double Z { get { return _z; } set { _z = value; } }
        public double GetLength() { return Length(); }
        public Vector3 Normalize() { return Norm(); }
        public Vector3 Normalized() { return Norm(); }
        public Vector3 Transform(Matrix4 m) { return this * m; }
        /// <summary>
        /// XOR of the component hashes, so vectors that compare equal get the same hash; changing a
        /// component after using the vector as a dictionary key breaks lookup.
        /// </summary>
        public override int GetHashCode()
        {
            return _x.GetHashCode() ^ _y.GetHashCode() ^ _z.GetHashCode();
        }
        /// <summary>
        /// Requires the exact same runtime type, so a derived instance never equals a plain
        /// Vector3, then defers to the exact comparison in ==.
        /// </summary>
        public override bool Equals(Object obj)
        {
            if (obj == null || GetType() != obj.GetType()) return false;
            Vector3 o = (Vector3)obj;
            return this == o;
        }
        public double Dot(Vector3 v)// Dot product
        {
            return mX * v.mX + mY * v.mY + mZ * v.mZ;
        }
        /// <summary>
        /// The middle component is written negated; for example (1,0,0) x (0,1,0) gives (0,0,1).
        /// </summary>
        public Vector3 Cross(Vector3 v)// Cross Product
        {
            return new Vector3(this.mY * v.mZ - this.mZ * v.mY,
                               -(this.mX * v.mZ - this.mZ * v.mX),
                               this.mX * v.mY - this.mY * v.mX);
        }
        public double Length()// Magnitude
        {
            return System.Math.Sqrt(this.mX * this.mX + this.mY * this.mY + this.mZ * this.mZ);
        }
        /// <summary>
        /// A zero vector returns a new zero vector instead of dividing by zero; otherwise (3,4,0)
        /// becomes (0.6,0.8,0).
        /// </summary>
        public Vector3 Norm()// Length = 1
        {
            double length = Length();
            if (length != 0)
            {
                return new Vector3(mX / length, mY / length, mZ / length);
            }
            else
            {
                return new Vector3();
            }
        }
        public static Vector3 Normalize(Vector3 v)
        {
            return v.Norm();
        }
        public static Vector3 Cross(Vector3 l, Vector3 r)
        {
            return l.Cross(r);
        }
        public static Vector3 CrossProduct(Vector3 l, Vector3 r)
        {
            return l.Cross(r);
        }
        public double DistanceSquared(Vector3 v)
        {
            return DistanceSquared(this, v);
        }
        /// <summary>
        /// Skips the square root; for example (1,2,3) and (4,6,3) give 9 + 16 = 25.
        /// </summary>
        public static double DistanceSquared(Vector3 l, Vector3 r)
        {
            Vector3 d = l - r;
            return d.Dot(d);
        }
        /// <summary>
        /// t is not clamped, so values outside 0 to 1 extrapolate past l or r.
        /// </summary>
        public static Vector3 Lerp(Vector3 l, Vector3 r, double t)// t = 0 gives l, t = 1 gives r
        {
            return l + (r - l) * t;
        }
        /// <summary>
        /// Atan2 of |l x r| and l·r stays accurate near 0 and pi; if either vector is zero, both
        /// arguments are 0 and the result is 0.
        /// </summary>
        public static double AngleInRadians(Vector3 l, Vector3 r)// 0 to pi
        {
            return System.Math.Atan2(l.Cross(r).Length(), l.Dot(r));
        }
        public static double AngleBetween(Vector3 l, Vector3 r)// radians
        {
            return AngleInRadians(l, r);
        }
        public static double SquaredPerpendicularDistance(Vector3 lineStart, Vector3 lineEnd, Vector3 p)
        {
            // Distance to the infinite line through lineStart and lineEnd; to lineStart when both
            // are the same point.
            Vector3 line = lineEnd - lineStart;
            double lengthSquared = line.Dot(line);
            if (lengthSquared == 0) return DistanceSquared(p, lineStart);
            // |(p - start) x line|² / |line|²; for start (0,0,0), end (2,0,0), p (1,3,0): the
            // cross is (0,0,-6), 36 / 4 = 9, a distance of 3.
            Vector3 c = (p - lineStart).Cross(line);
            return c.Dot(c) / lengthSquared;
        }
        /// <summary>
        /// Only vector-times-scalar is declared, with the vector on the left.
        /// </summary>
        public static Vector3 operator *(Vector3 v, double f)
        {
            return new Vector3(f * v.mX, f * v.mY, f * v.mZ);
        }
        // The dot product, as part 010's geometry helpers multiply two vectors.
        public static double operator *(Vector3 l, Vector3 r)
        {
            return l.Dot(r);
        }
        // The length, as part 010's geometry helpers convert a vector to a number (CDbl).
        public static explicit operator double(Vector3 v)
        {
            return v.Length();
        }
        public static Vector3 operator +(Vector3 l, Vector3 r)
        {
            return new Vector3(l.mX + r.mX, l.mY + r.mY, l.mZ + r.mZ);
        }
        public static Vector3 operator -(Vector3 l, Vector3 r)
        {
            return new Vector3(l.mX - r.mX, l.mY - r.mY, l.mZ - r.mZ);
        }
        public static Vector3 operator -(Vector3 l)
        {
            return new Vector3(-l.mX, -l.mY, -l.mZ);
        }
        /// <summary>
        /// Checks reference identity first so two nulls are equal, then compares components with no
        /// tolerance.
        /// </summary>
        public static bool operator ==(Vector3 l, Vector3 r)
        {
            if (ReferenceEquals(l, r)) return true;
            if (ReferenceEquals(l, null) || ReferenceEquals(r, null)) return false;
            return l.mX == r.mX && l.mY == r.mY && l.mZ == r.mZ;
        }
        public static bool operator !=(Vector3 l, Vector3 r)
        {
            return !(l == r);
        }
    }
}
