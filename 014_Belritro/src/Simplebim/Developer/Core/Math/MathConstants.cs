/*
 * Declares a float Pi constant in a static class of the Constants namespace.
 */
using System;
using System.Collections.Generic;

namespace Belritro.simplebim.Developer.Core.Math
{
    using Path = List<IntPoint>;
    using Paths = List<List<IntPoint>>;
}

namespace Constants
{
    static class MathConstants
    {
        /// <summary>
        /// Pi rounded to single precision.
        /// </summary>
        public const float Pi = 3.1415927f;
    }
}
