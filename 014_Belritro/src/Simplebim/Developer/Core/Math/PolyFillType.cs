/*
 * Lists four fill rules: even-odd, nonzero, positive and negative.
 */
using System;

namespace Belritro.simplebim.Developer.Core.Math
{
    public enum PolyFillType { pftEvenOdd, pftNonZero, pftPositive, pftNegative }
}
