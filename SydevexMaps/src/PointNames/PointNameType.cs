/*
 * Builds point labels from a prefix, a running number or Greek letter, and a suffix. Counters live
 * in one static dictionary keyed by naming settings, so instances with equal settings share a
 * counter. ComposeName reads the counter but never advances it, so callers store the next value
 * with SetCurrentIndex. InitIndexes resets all counters.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.Union;
using NetTopologySuite.Triangulate;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Sydevex.Maps.PointNames
{
    public class PointNameType
    {
        private static readonly string[] Upper = new[] { "Α", "Β", "Γ", "Δ", "Ε", "Ζ", "Η", "Θ", "Ι", "Κ", "Λ", "Μ", "Ν", "Ξ", "Ο", "Π", "Ρ", "Σ", "Τ", "Υ", "Φ", "Χ", "Ψ", "Ω" };
        private static readonly string[] Lower = new[] { "α", "β", "γ", "δ", "ε", "ζ", "η", "θ", "ι", "κ", "λ", "μ", "ν", "ξ", "ο", "π", "ρ", "σ", "τ", "υ", "φ", "χ", "ψ", "ω" };
        /// <summary>
        /// Keyed through Equals and GetHashCode below; a key's Type and Prefix must not change once
        /// stored, because the hash depends on them.
        /// </summary>
        private static Dictionary<PointNameType, int> indexes = new Dictionary<PointNameType, int>();

        public PointNameTypeEnum Type { get; set; } = PointNameTypeEnum.Number;

        public PointNameType() { }

        public int SkipIndex { get; set; } = 0;
        public string Prefix { get; set; }
        public string Suffix { get; set; }
        public double TextHeight { get; set; } = 0;
        public string Layer { get; set; } = "0";
        public string TextStyle { get; set; } = "STANDARD";

        public object UserData { get; set; }

        /// <summary>
        /// SkipIndex and UserData are left out, so types that differ only there share one counter.
        /// </summary>
        public override bool Equals(object obj)
        {
            return obj is PointNameType type &&
                   Type == type.Type &&
                   Prefix == type.Prefix &&
                   Suffix == type.Suffix &&
                   TextHeight == type.TextHeight &&
                   Layer == type.Layer &&
                   TextStyle == type.TextStyle;
        }

        public override int GetHashCode()
        {
            int hashCode = 1249406046;
            hashCode = hashCode * -1521134295 + Type.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Prefix);
            return hashCode;
        }

        public static void InitIndexes()
        {
            indexes = new Dictionary<PointNameType, int>();
        }

        public override string ToString()
        {
            return String.Join(", ", new[] { Prefix, Type.ToString() });
        }

        public int GetCurrentIndex()
        {
            // A configuration seen for the first time starts at 0 and is recorded.
            if (indexes.ContainsKey(this))
                return indexes[this];
            else
            {
                indexes.Add(this, 0);
                return 0;
            }
        }
        public void SetCurrentIndex(int index)
        {
            indexes[this] = index;
        }

        public string ComposeName()
        {
            var i = GetCurrentIndex();

            // SkipIndex offsets the name, not the stored counter.
            i += SkipIndex;

            string s;
            if (Type == PointNameTypeEnum.Number)
            {
                // E.g. counter 0 with SkipIndex 2 gives "3".
                s = (i + 1).ToString();
            }
            else if (Type == PointNameTypeEnum.Alpha)
            {
                // The letters run in rounds of 24: i = 23 gives "Ω", i = 24 gives "Α1" and i = 25
                // gives "Β1".
                var rest = i % Upper.Length;
                s = (i / Upper.Length) == 0 ? Upper[rest] : (Upper[rest] + Convert.ToString(i / Upper.Length));
            }
            else if (Type == PointNameTypeEnum.alpha)
            {
                var rest = i % Lower.Length;
                s = i / Lower.Length == 0 ? Lower[rest] : Lower[rest] + Convert.ToString(i / Lower.Length);
            }
            else
                throw new NotSupportedException(Type.ToString());

            // A null Prefix or Suffix adds nothing.
            return Prefix + s + Suffix;
        }
    }
}
