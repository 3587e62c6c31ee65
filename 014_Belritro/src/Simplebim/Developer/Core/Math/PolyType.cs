/*
 * Marks a polygon as either a subject input or a clip input.
 */
using System;

namespace Belritro.simplebim.Developer.Core.Math
{
    public enum PolyType { ptSubject, ptClip }
}
