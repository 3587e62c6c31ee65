/*
 * Stores a 3D offset vector as text under one metadata key and reads it back. The setter writes
 * the three components as invariant-culture fixed-point numbers joined by " , ". The reader splits
 * that text on commas and parses each part with Application.TryGetDoubleFromString. It builds a
 * Vector3 only when all three parts parse. Any failure is reported through Application.ReportError
 * and returns false, leaving the caller's value as it was passed in.
 */
using System;
using System.Globalization;
using Belritro.simplebim.Developer.Core.DataCube.Identification;
using Belritro.simplebim.Developer.Core.Math.Double;

namespace Belritro.simplebim.Developer.Core.Libraries.DC
{
    public class MetadataKeys
    {
        /// <summary>
        /// Same text as the literal key that both methods pass to the collection.
        /// </summary>
        public const string KEY_GEOMETRY3D_OFFSET = "GEOMETRY3D_OFFSET";

        private MetadataKeys()
        {
        }

        public static void SetGeometry3DOffsetValue(MetadataCollection items, Vector3 value)
        {
            // With a null collection the call does nothing and raises no error.
            if (items != null)
            {
                // "F8" adds no group separators (1234.5 becomes "1234.50000000"), so values of
                // 1000 or more yield no extra commas and the stored text splits into
                // exactly three parts.
                string offsetText = string.Format("{0} , {1} , {2}", value.mX.ToString("F8", CultureInfo.InvariantCulture), value.mY.ToString("F8", CultureInfo.InvariantCulture), value.mZ.ToString("F8", CultureInfo.InvariantCulture));
                items.SetItem("GEOMETRY3D_OFFSET", offsetText);
            }
        }

        public static bool TryGetGeometry3DOffsetValue(MetadataCollection items, ref Vector3 value)
        {
            bool result;
            try
            {
                if (items == null)
                {
                    result = false;
                }
                else
                {
                    string offsetText = string.Empty;
                    // A missing key returns false without reporting an error, unlike the parse
                    // failures below.
                    if (!items.TryGetValue("GEOMETRY3D_OFFSET", ref offsetText))
                    {
                        result = false;
                    }
                    else
                    {
                        // Each part keeps the spaces from the stored " , " separator. Parts after
                        // the third are ignored. Text with fewer than three parts makes the
                        // indexing below throw, which the catch turns into a report and false.
                        string[] offsetParts = offsetText.Split(',');
                        double offsetX = 0.0;
                        if (!Application.TryGetDoubleFromString(offsetParts[0], ref offsetX))
                        {
                            Application.ReportError(string.Format("WrongFormat in GeometryOffsetMapping in textfile \"{0}\". ", offsetText));
                            result = false;
                        }
                        else
                        {
                            double offsetY = 0.0;
                            if (!Application.TryGetDoubleFromString(offsetParts[1], ref offsetY))
                            {
                                Application.ReportError(string.Format("WrongFormat in GeometryOffsetMapping in textfile \"{0}\". ", offsetText));
                                result = false;
                            }
                            else
                            {
                                double offsetZ = 0.0;
                                if (!Application.TryGetDoubleFromString(offsetParts[2], ref offsetZ))
                                {
                                    Application.ReportError(string.Format("WrongFormat in GeometryOffsetMapping in textfile \"{0}\". ", offsetText));
                                    result = false;
                                }
                                else
                                {
                                    // Value is assigned only here, after all three components have
                                    // parsed.
                                    value = new Vector3(offsetX, offsetY, offsetZ);
                                    result = true;
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // This report carries the exception message rather than the stored text.
                Application.ReportError(string.Format("WrongFormat in GeometryOffsetMapping in textfile \"{0}\". ", ex.Message));
                result = false;
            }
            return result;
        }
    }
}
