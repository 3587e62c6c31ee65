// Stand-in for the Clipper polygon classes (Clipper, ClipperOffset, IntPoint, PolyTree, PolyNode)
// that part 010's ActorHelper calls. The library itself is not in the repository and no registry
// serves it under this API, so these classes keep its names and hand the work to the Clipper2
// package. Compiled into part 014, whose MathConstants.cs names IntPoint and whose enums these use.
using System.Collections.Generic;
using C2 = Clipper2Lib;

namespace Belritro.simplebim.Developer.Core.Math
{
    using Path = List<IntPoint>;
    using Paths = List<List<IntPoint>>;

    public struct IntPoint
    {
        public long X;
        public long Y;

        public IntPoint(long x, long y) { X = x; Y = y; }

        // Fractions are cut off, as Clipper did.
        public IntPoint(double x, double y) { X = (long)x; Y = (long)y; }
    }

    public class PolyNode
    {
        private readonly Path _contour = new Path();
        private readonly List<PolyNode> _childs = new List<PolyNode>();

        public Path Contour { get { return _contour; } }
        public List<PolyNode> Childs { get { return _childs; } }

        // Copies a Clipper2 result tree below this node.
        internal void Fill(C2.PolyPath64 source)
        {
            _childs.Clear();
            for (int i = 0; i < source.Count; i++)
            {
                var node = new PolyNode();
                node._contour.AddRange(Clipper.ToPath(source[i].Polygon));
                node.Fill(source[i]);
                _childs.Add(node);
            }
        }

        internal void AddTo(Paths paths)
        {
            foreach (var child in _childs)
            {
                paths.Add(child._contour);
                child.AddTo(paths);
            }
        }

        internal int CountDescendants()
        {
            int count = _childs.Count;
            foreach (var child in _childs) count += child.CountDescendants();
            return count;
        }
    }

    public class PolyTree : PolyNode
    {
        // Every node of the tree, holes included.
        public int Total { get { return CountDescendants(); } }
    }

    public class Clipper
    {
        private readonly C2.Clipper64 _clipper = new C2.Clipper64();

        // Clipper's init options: 1 reverses the output orientation, 2 asks for strictly simple
        // output (Clipper2's output already is), 4 keeps collinear points.
        public Clipper(int initOptions = 0)
        {
            _clipper.ReverseSolution = (initOptions & 1) != 0;
            _clipper.PreserveCollinear = (initOptions & 4) != 0;
        }

        public void AddPaths(Paths paths, PolyType polyType, bool closed)
        {
            var paths64 = ToPaths64(paths);
            if (!closed) _clipper.AddOpenSubject(paths64);
            else if (polyType == PolyType.ptSubject) _clipper.AddSubject(paths64);
            else _clipper.AddClip(paths64);
        }

        // Clipper2 takes one fill rule for both sides: the subject's is used.
        public bool Execute(ClipType clipType, PolyTree solution, PolyFillType subjFillType, PolyFillType clipFillType)
        {
            var tree = new C2.PolyTree64();
            bool done = _clipper.Execute(ToClipType(clipType), (C2.FillRule)subjFillType, tree);
            solution.Fill(tree);
            return done;
        }

        public bool Execute(ClipType clipType, Paths solution, PolyFillType subjFillType, PolyFillType clipFillType)
        {
            var result = new C2.Paths64();
            bool done = _clipper.Execute(ToClipType(clipType), (C2.FillRule)subjFillType, result);
            solution.Clear();
            foreach (var path in result) solution.Add(ToPath(path));
            return done;
        }

        // True for a counter-clockwise path (positive area, Y axis up).
        public static bool Orientation(Path poly)
        {
            return C2.Clipper.IsPositive(ToPath64(poly));
        }

        public static Paths PolyTreeToPaths(PolyTree polytree)
        {
            var result = new Paths();
            polytree.AddTo(result);
            return result;
        }

        // Removes self-intersections by a union of the polygon with itself.
        public static Paths SimplifyPolygon(Path poly, PolyFillType fillType = PolyFillType.pftEvenOdd)
        {
            var result = new Paths();
            foreach (var path in C2.Clipper.Union(new C2.Paths64 { ToPath64(poly) }, (C2.FillRule)fillType))
                result.Add(ToPath(path));
            return result;
        }

        private static C2.ClipType ToClipType(ClipType clipType)
        {
            switch (clipType)
            {
                case ClipType.ctUnion: return C2.ClipType.Union;
                case ClipType.ctDifference: return C2.ClipType.Difference;
                case ClipType.ctXor: return C2.ClipType.Xor;
                default: return C2.ClipType.Intersection;
            }
        }

        internal static C2.Path64 ToPath64(Path path)
        {
            var result = new C2.Path64(path.Count);
            foreach (var p in path) result.Add(new C2.Point64(p.X, p.Y));
            return result;
        }

        internal static C2.Paths64 ToPaths64(Paths paths)
        {
            var result = new C2.Paths64(paths.Count);
            foreach (var path in paths) result.Add(ToPath64(path));
            return result;
        }

        internal static Path ToPath(C2.Path64 path)
        {
            var result = new Path(path.Count);
            foreach (var p in path) result.Add(new IntPoint(p.X, p.Y));
            return result;
        }
    }

    public class ClipperOffset
    {
        private readonly C2.ClipperOffset _offset;

        public ClipperOffset(double miterLimit = 2.0, double arcTolerance = 0.25)
        {
            _offset = new C2.ClipperOffset(miterLimit, arcTolerance);
        }

        public void AddPaths(Paths paths, JoinType joinType, EndType endType)
        {
            _offset.AddPaths(Clipper.ToPaths64(paths), ToJoinType(joinType), ToEndType(endType));
        }

        public void Execute(PolyTree solution, double delta)
        {
            var tree = new C2.PolyTree64();
            _offset.Execute(delta, tree);
            solution.Fill(tree);
        }

        private static C2.JoinType ToJoinType(JoinType joinType)
        {
            switch (joinType)
            {
                case JoinType.jtRound: return C2.JoinType.Round;
                case JoinType.jtMiter: return C2.JoinType.Miter;
                default: return C2.JoinType.Square;
            }
        }

        private static C2.EndType ToEndType(EndType endType)
        {
            switch (endType)
            {
                case EndType.etClosedLine: return C2.EndType.Joined;
                case EndType.etOpenButt: return C2.EndType.Butt;
                case EndType.etOpenSquare: return C2.EndType.Square;
                case EndType.etOpenRound: return C2.EndType.Round;
                default: return C2.EndType.Polygon;
            }
        }
    }
}
