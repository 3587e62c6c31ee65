/*
 * Lists path end styles: closed polygon, closed line, or open butt, square or round ends.
 */
using System;

namespace Belritro.simplebim.Developer.Core.Math
{
    public enum EndType { etClosedPolygon, etClosedLine, etOpenButt, etOpenSquare, etOpenRound }
}
