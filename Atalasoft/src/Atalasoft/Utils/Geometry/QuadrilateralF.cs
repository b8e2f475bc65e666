/*
 * Holds four corner points exactly as passed to the constructor, read back through Point1 to
 * Point4 with no setters; nothing reorders or checks them, so any winding or crossing comes from
 * the caller.
 */
using System.Drawing;

namespace Atalasoft.Utils.Geometry {
	/// <summary>
	/// Four corner points, in the order they were given.
	/// </summary>
	public struct QuadrilateralF {
		/// <summary>
		/// A default value has all four points at (0, 0).
		/// </summary>
		PointF point1, point2, point3, point4;

		public QuadrilateralF(PointF point1, PointF point2, PointF point3, PointF point4) {
			this.point1 = point1;
			this.point2 = point2;
			this.point3 = point3;
			this.point4 = point4;
		}

		public PointF Point1 {
			get { return point1; }
		}
		public PointF Point2 {
			get { return point2; }
		}
		public PointF Point3 {
			get { return point3; }
		}
		public PointF Point4 {
			get { return point4; }
		}
	}
}
