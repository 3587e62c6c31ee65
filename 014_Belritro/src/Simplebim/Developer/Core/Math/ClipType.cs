/*
 * Names four Boolean set operations: intersection, union, difference and exclusive or.
 */
using System;

namespace Belritro.simplebim.Developer.Core.Math
{
    public enum ClipType { ctIntersection, ctUnion, ctDifference, ctXor }
}
