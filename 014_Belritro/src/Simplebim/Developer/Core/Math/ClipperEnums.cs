/*
 * Declares the option sets for polygon clipping and offsetting: boolean operation, path end style,
 * corner join, fill rule and input role.
 */
using System;

namespace Belritro.Simplebim.Developer.Core.Math
{
    public enum ClipType { ctIntersection, ctUnion, ctDifference, ctXor };
    public enum EndType { etClosedPolygon, etClosedLine, etOpenButt, etOpenSquare, etOpenRound };
    public enum JoinType { jtSquare, jtRound, jtMiter };
    public enum PolyFillType { pftEvenOdd, pftNonZero, pftPositive, pftNegative };
    public enum PolyType { ptSubject, ptClip };
}
