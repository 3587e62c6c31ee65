using System;

namespace Belritro.Simplebim.Developer.Core.Math.Double
{
	//! A dynamic 4x4 matrix structure
	public class Matrix4
	{
		private double[] _m;

		//! Degree to radius conversion helper
		public static double Deg2rad(double x) { return x * System.Math.PI / 180.0; }
		//! Radius to degree conversion helper
		public static double Rad2deg(double x) { return x * 180.0 / System.Math.PI; }

		//! Constructs the identity matrix.
		/*!
		 * The output matrix is the identity matrix:
		 * |1 0 0 0|
		 * |0 1 0 0|
		 * |0 0 1 0|
		 * |0 0 0 1|
		 */
		public Matrix4()
		{
			_m = new double[16];

			_m[0] = 1; _m[1] = 0; _m[2] = 0; _m[3] = 0;
			_m[4] = 0; _m[5] = 1; _m[6] = 0; _m[7] = 0;
			_m[8] = 0; _m[9] = 0; _m[10] = 1; _m[11] = 0;
			_m[12] = 0; _m[13] = 0; _m[14] = 0; _m[15] = 1;
		}

		//! Constructs a matrix from 16 numbers.
		/*!
		 * Please note that the numbers are column major.
		 *
		 * \param m0 ... Column and row of the matrix, where
		 *    m[column-1, row-1] = m#
		 */
		public Matrix4(double m0, double m1, double m2,  double m3,
				double m4, double m5, double m6,  double m7,
				double m8, double m9, double m10, double m11,
				double m12, double m13, double m14, double m15)
		{
			_m = new double[16];

			_m[0]  = m0;  _m[1]  = m1;  _m[2]  = m2;  _m[3]  = m3;
			_m[4]  = m4;  _m[5]  = m5;  _m[6]  = m6;  _m[7]  = m7;
			_m[8]  = m8;  _m[9]  = m9;  _m[10] = m10; _m[11] = m11;
			_m[12] = m12; _m[13] = m13; _m[14] = m14; _m[15] = m15;
		}

		//! Constructs a 4x4 matrix from a 16 number array.
		/*!
		 * Constructs a 4x4 matrix from a given array of 16 values. The numbers are
		 * expected to be column-major numbers.
		 */
		public Matrix4(double[] mat)
		{
			_m = new double[16];

			// Only the first 16 entries are read, so a shorter array throws. The values are
			// copied, so the caller's array is not shared.
			for (int i = 0; i < 16; i++)
				_m[i] = mat[i];
		}

		//! Sets the matrix to identity.
		/*!
		 * This will reset the matric to the identity matrix.
		 */
		public void Identity()
		{
			// Every entry is overwritten, including translation and row 3.
			_m[1] = _m[2] = _m[3] = _m[4] = _m[6] = _m[7] = _m[8] = _m[9] = _m[11] = _m[12] = _m[13] = _m[14] = 0;
			_m[0] = _m[5] = _m[10] = _m[15] = 1;
		}

		//! Sets the matrix to a 16 number array.
		/*!
		 * Set the matrix components to values given by the array. The numbers are
		 * expected to be column-major.
		 */
		public void Set(double[] param)
		{
			// Values are copied into the existing array, so references obtained earlier through
			// Get see the new values.
			for (int i = 0; i < 16; i++)
				_m[i] = param[i];
		}

		//! Get matrix component as a 16 number array
		public double[] Get()
		{
			// The internal array is returned, not a copy. Writes through it change this matrix,
			// and later changes to the matrix show up in any array already returned.
			return _m;
		}

		// Another name callers use for Get().
		public double[] ToArray() { return Get(); }

		// The 16 entries (column-major) by index, as part 010's geometry helpers read and set them.
		public double[] Values { get { return _m; } }

		//! Get a column of the matrix.
		public Vector3 Col(int ncol)
		{
			// C# keeps the sign of the dividend, so a negative ncol such as -1 stays negative and
			// reaches the default zero vector.
			ncol %= 4;
			switch(ncol)
			{
				case 0:
					return new Vector3(_m[0], _m[1], _m[2]);
				case 1:
					return new Vector3(_m[4], _m[5], _m[6]);
				case 2:
					return new Vector3(_m[8], _m[9], _m[10]);
				case 3:
					return new Vector3(_m[12], _m[13], _m[14]);
				default:
					return new Vector3(0, 0, 0);
			}
		}

		//! Normalizes the matrix.
		public void Normalize()
		{
			// Gram-Schmidt keeps the direction of column 0 and removes its part from column 1.
			// Column 2 is rebuilt as their cross product, so the result is always right-handed.
			// Translation and row 3 are left unchanged.
			var s = Col(0).Norm();
			var u = Col(1);
			var f = (u - s * u.Dot(s)).Norm();
			var ov = s.Cross(f).Norm();

			_m[0] = s.mX;
			_m[1] = s.mY;
			_m[2] = s.mZ;

			_m[4] = f.mX;
			_m[5] = f.mY;
			_m[6] = f.mZ;

			_m[8] = ov.mX;
			_m[9] = ov.mY;
			_m[10] = ov.mZ;
		}

		//! Translates the matrix by x, y, z.
		public void Translate(Vector3 v)
		{
			Translate(v.mX, v.mY, v.mZ);
		}

		//! Translates the matrix by x, y, z.
		public void Translate(double x, double y, double z)
		{
			Matrix4 t = new Matrix4();
			t._m[0] = 1; t._m[1] = 0; t._m[2] = 0; t._m[3] = 0;
			t._m[4] = 0; t._m[5] = 1; t._m[6] = 0; t._m[7] = 0;
			t._m[8] = 0; t._m[9] = 0; t._m[10] = 1; t._m[11] = 0;
			t._m[12] = x; t._m[13] = y; t._m[14] = z; t._m[15] = 1;

			// Post-multiplying applies the offset in the matrix's local frame. For example,
			// identity translated by (1,2,3) ends with _m[12..14] = 1,2,3. A rotated matrix moves
			// along its rotated axes instead.
			Set((this * t).Get());
		}

		//! Multiplies two column major matrices.
		public static Matrix4 operator*(Matrix4 l, Matrix4 r)
		{
			Matrix4 m = new Matrix4();

			// Element (row r, column c) is stored at c*4+r, so m[c*4+r] is the sum over k of
			// l[k*4+r]*r[c*4+k].
			m._m[0] = l._m[ 0]*r._m[0] + l._m[ 4]*r._m[1] + l._m[ 8]*r._m[2] + l._m[12]*r._m[3];
			m._m[1] = l._m[ 1]*r._m[0] + l._m[ 5]*r._m[1] + l._m[ 9]*r._m[2] + l._m[13]*r._m[3];
			m._m[2] = l._m[ 2]*r._m[0] + l._m[ 6]*r._m[1] + l._m[10]*r._m[2] + l._m[14]*r._m[3];
			m._m[3] = l._m[ 3]*r._m[0] + l._m[ 7]*r._m[1] + l._m[11]*r._m[2] + l._m[15]*r._m[3];

			m._m[4] = l._m[ 0]*r._m[4] + l._m[ 4]*r._m[5] + l._m[ 8]*r._m[6] + l._m[12]*r._m[7];
			m._m[5] = l._m[ 1]*r._m[4] + l._m[ 5]*r._m[5] + l._m[ 9]*r._m[6] + l._m[13]*r._m[7];
			m._m[6] = l._m[ 2]*r._m[4] + l._m[ 6]*r._m[5] + l._m[10]*r._m[6] + l._m[14]*r._m[7];
			m._m[7] = l._m[ 3]*r._m[4] + l._m[ 7]*r._m[5] + l._m[11]*r._m[6] + l._m[15]*r._m[7];

			m._m[8] = l._m[ 0]*r._m[8] + l._m[ 4]*r._m[9] + l._m[ 8]*r._m[10] + l._m[12]*r._m[11];
			m._m[9] = l._m[ 1]*r._m[8] + l._m[ 5]*r._m[9] + l._m[ 9]*r._m[10] + l._m[13]*r._m[11];
			m._m[10] = l._m[ 2]*r._m[8] + l._m[ 6]*r._m[9] + l._m[10]*r._m[10] + l._m[14]*r._m[11];
			m._m[11] = l._m[ 3]*r._m[8] + l._m[ 7]*r._m[9] + l._m[11]*r._m[10] + l._m[15]*r._m[11];

			m._m[12] = l._m[ 0]*r._m[12] + l._m[ 4]*r._m[13] + l._m[ 8]*r._m[14] + l._m[12]*r._m[15];
			m._m[13] = l._m[ 1]*r._m[12] + l._m[ 5]*r._m[13] + l._m[ 9]*r._m[14] + l._m[13]*r._m[15];
			m._m[14] = l._m[ 2]*r._m[12] + l._m[ 6]*r._m[13] + l._m[10]*r._m[14] + l._m[14]*r._m[15];
			m._m[15] = l._m[ 3]*r._m[12] + l._m[ 7]*r._m[13] + l._m[11]*r._m[14] + l._m[15]*r._m[15];

			return m;
		}

		//! Multiplies a column major vector with a column major matrix.
		public static Vector3 operator*(Vector3 l, Matrix4 r)
		{
			Vector3 v = new Vector3();

			// The point is treated as having w = 1, so translation is added. Row 3 is ignored and
			// there is no perspective divide.
			v.mX = r._m[ 0]*l.mX + r._m[ 4]*l.mY + r._m[ 8]*l.mZ + r._m[12];
			v.mY = r._m[ 1]*l.mX + r._m[ 5]*l.mY + r._m[ 9]*l.mZ + r._m[13];
			v.mZ = r._m[ 2]*l.mX + r._m[ 6]*l.mY + r._m[10]*l.mZ + r._m[14];

			return v;
		}

		//! Returns the column major matrix in an euler angle representation.
		public void GetEulerAngles(ref double ax, ref double ay, ref double az)
		{
			// The inverse of GetRotationMatrixFromEulerAngles: _m[2] holds -sin(ay). At exactly ±1
			// the X and Z rotations share one axis, so az is fixed at 0 and the whole turn goes
			// into ax.
			if (_m[2] > -1 && _m[2] < 1)
			{
				ay = System.Math.Asin(-_m[2]);
				ax = System.Math.Atan2(_m[6], _m[10]);
				az = System.Math.Atan2(_m[1], _m[0]);
			}
			else if (_m[2] >= 1)
			{
				ay = -System.Math.PI / 2.0;
				ax = System.Math.Atan2(-_m[4], _m[5]);
				az = 0;
			}
			else
			{
				ay = System.Math.PI / 2.0;
				ax = System.Math.Atan2(_m[4], _m[5]);
				az = 0;
			}
		}

		//! Returns a column major rotation matrix built from euler angles.
		public static double[] GetRotationMatrixFromEulerAngles(double ax, double ay, double az)
		{
			double[] m = new double[16];

			// The columns hold the axes of the rotation; translation stays zero and _m[15] is 1.
			m[0] = System.Math.Cos(ay) * System.Math.Cos(az);
			m[1] = System.Math.Cos(ay) * System.Math.Sin(az);
			m[2] = -System.Math.Sin(ay);
			m[3] = 0;
			m[4] = -System.Math.Cos(ax) * System.Math.Sin(az) + System.Math.Sin(ax) * System.Math.Sin(ay) * System.Math.Cos(az);
			m[5] = System.Math.Cos(ax) * System.Math.Cos(az) + System.Math.Sin(ax) * System.Math.Sin(ay) * System.Math.Sin(az);
			m[6] = System.Math.Sin(ax) * System.Math.Cos(ay);
			m[7] = 0;
			m[8] = System.Math.Sin(ax) * System.Math.Sin(az) + System.Math.Cos(ax) * System.Math.Sin(ay) * System.Math.Cos(az);
			m[9] = -System.Math.Sin(ax) * System.Math.Cos(az) + System.Math.Cos(ax) * System.Math.Sin(ay) * System.Math.Sin(az);
			m[10] = System.Math.Cos(ax) * System.Math.Cos(ay);
			m[11] = 0;
			m[12] = 0;
			m[13] = 0;
			m[14] = 0;
			m[15] = 1;

			return m;
		}

		//! Returns the inverse of the matrix.
		public Matrix4 Inverse()
		{
			// Gauss-Jordan elimination with partial pivoting on a copy. Working on the stored order
			// inverts the transpose, whose inverse is the transpose of the wanted one, so the result
			// comes out column major too. A singular matrix gives non-finite entries.
			double[] a = (double[])_m.Clone();
			Matrix4 inv = new Matrix4();
			double[] b = inv._m;
			for (int c = 0; c < 4; c++)
			{
				int p = c;
				for (int r = c + 1; r < 4; r++)
					if (System.Math.Abs(a[r * 4 + c]) > System.Math.Abs(a[p * 4 + c])) p = r;
				for (int k = 0; k < 4; k++)
				{
					double t = a[c * 4 + k]; a[c * 4 + k] = a[p * 4 + k]; a[p * 4 + k] = t;
					t = b[c * 4 + k]; b[c * 4 + k] = b[p * 4 + k]; b[p * 4 + k] = t;
				}
				double d = a[c * 4 + c];
				for (int k = 0; k < 4; k++) { a[c * 4 + k] /= d; b[c * 4 + k] /= d; }
				for (int r = 0; r < 4; r++)
				{
					if (r == c) continue;
					double f = a[r * 4 + c];
					for (int k = 0; k < 4; k++) { a[r * 4 + k] -= f * a[c * 4 + k]; b[r * 4 + k] -= f * b[c * 4 + k]; }
				}
			}
			return inv;
		}

		//! Gets a rotation matrix (discarding translation)
		public Matrix4 GetRotationMatrix()
		{
			var m = new Matrix4();
			m.Set(_m);
			// Get returns the live backing array, so these writes change m itself. Only the
			// translation column is cleared; row 3 is kept.
			m.Get()[12] = 0;
			m.Get()[13] = 0;
			m.Get()[14] = 0;
			return m;
		}

		//! Rotates the matrix around the given axis.
		/*!
		 * The axis is normalized before use. The angle is given in radians when
		 * radians is true, otherwise in degrees.
		 */
		public void Rotate(double angle, Vector3 axis, bool radians)
		{
			Rotate(angle, axis.mX, axis.mY, axis.mZ, radians);
		}

		//! Rotates the matrix around the axis x, y, z.
		/*!
		 * The axis is normalized before use. The angle is given in radians when
		 * radians is true, otherwise in degrees.
		 */
		public void Rotate(double angle, double x, double y, double z, bool radians)
		{
			// The axis is divided only when its length is non-zero, so a zero axis never divides
			// by zero.
			double a = System.Math.Sqrt(x * x + y * y + z * z);

			if (a != 0)
			{
				x /= a;
				y /= a;
				z /= a;
			}

			if (!radians)
			{
				angle = Deg2rad(angle);
			}

			double c = System.Math.Cos(angle);
			double s = System.Math.Sin(angle);
			double l = 1 - c;

			Matrix4 m = new Matrix4();
			// Axis-angle (Rodrigues) rotation in column-major order. For axis (0,0,1) at 90°,
			// column 0 becomes (0,1,0), which maps X onto Y.
			m._m[0]  = l * x * x + c;		m._m[1]  = l * x * y + s * z;	m._m[2]  = l * x * z - s * y;	m._m[3]  = 0;
			m._m[4]  = l * x * y - s * z;	m._m[5]  = l * y * y + c;		m._m[6]  = l * y * z + s * x;	m._m[7]  = 0;
			m._m[8]  = l * x * z + s * y;	m._m[9]  = l * y * z - s * x;	m._m[10] = l * z * z + c;		m._m[11] = 0;
			m._m[12] = 0;					m._m[13] = 0;					m._m[14] = 0;					m._m[15] = 1;

			// This strips the drift from floating-point rounding so the rotation block stays
			// orthonormal before it is applied.
			m.Normalize();

			// Post-multiplying makes the rotation act in local space, before the existing
			// transform.
			Set((this * m).Get());
		}
	}
}
