/*
 * Names three corner join styles for paths: square, round and miter.
 */
using System;

namespace Belritro.simplebim.Developer.Core.Math
{
    public enum JoinType { jtSquare, jtRound, jtMiter }
}
