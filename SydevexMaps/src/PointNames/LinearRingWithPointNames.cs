/*
 * Places the label of each ring vertex so that its box avoids other geometry, and builds names for
 * the ring from its vertex labels. CalculateLabelCenters puts each unplaced label outside its
 * corner, along the bisector of the corner's two edges. If the box collides, it rotates the label
 * and then moves it farther out, until the box touches neither the indexed geometries nor labels
 * placed earlier in the same call. ComposeName lists labels in ring order, while ComposeZippedName
 * shortens runs of consecutively numbered labels. The casts in the accessors require every
 * coordinate to be a CoordinateWithLabel.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using Sydevex.Maps.Extensions;
using NetTopologySuite.Operation.Distance;
using NetTopologySuite.Triangulate;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Sydevex.Maps.PointNames
{
    public partial class LinearRingWithPointNames : NetTopologySuite.Geometries.LinearRing
    {
        public LinearRingWithPointNames(CoordinateWithLabel[] coordinates) : base(coordinates) { }

        public new CoordinateWithLabel[] Coordinates => base.Coordinates.Cast<CoordinateWithLabel>().ToArray();
        public new CoordinateWithLabel Coordinate => (CoordinateWithLabel)base.Coordinate;

        public new CoordinateWithLabel GetCoordinateN(int n) => (CoordinateWithLabel)base.GetCoordinateN(n);

        /// <summary>
        /// Works on a copy of geoms, so the caller's list is left unchanged. The ring itself is
        /// added so that labels avoid its own edges.
        /// </summary>
        public void CalculateLabelCenters(double labelheight, int distancescale = 1, List<IGeometry> geoms = null)
        {
            var all = geoms?.ToList();
            if (all is null)
                all = new List<IGeometry>() { this };
            else
                all.Add(this);

            // The boxes of all labels already placed in these geometries are added to the
            // obstacles.
            var existingnamedgeometries = all.SelectMany(x => x.Coordinates)
                .Where(x => x.GetType() == typeof(CoordinateWithLabel)).Select(x => ((CoordinateWithLabel)x).Envelope).Where(x => x != null).ToList();

            all.AddRange(existingnamedgeometries);

            // The index is built once, before placement, so the boxes placed during this call are
            // tracked separately in newgeoms.
            var rtree = all.GetRTree();

            var newgeoms = new List<IGeometry>();

            // Gives ±22.5°, ±45° and so on up to -180°, nearest offsets first, so rotations try
            // positions close to the bisector before far ones.
            var angles = GetAngles(16);//in radians

            for (int i = 0; i < Coordinates.Length; i++)
            {
                var coo = Coordinates[i];

                // Vertices that already have a center, such as ones shared with a ring placed
                // earlier, keep it.
                if (coo.LabelCenter is null)
                {
                    coo.Height = labelheight;
                    var sequence = GetSequence(i);

                    var distance = 1;
                    Coordinate defaultcenter;

                    bool collides;
                    // The outer loop pushes the label farther out, from distance 1 up to
                    // distancescale. Each step adds one label width along X and one label height
                    // along Y.
                    do
                    {
                        var distancexBase = distance * Coordinates[i].Width;
                        var distanceyBase = distance * Coordinates[i].Height;
                        defaultcenter = GetDefaultCenter(sequence, distancexBase, distanceyBase);

                        coo.LabelCenter = new Coordinate(defaultcenter);
                        coo.Collides = false;


                        var bis = GetBisectrix(sequence).Value;
                        var k = 0;
                        do
                        {
                            // The coarse envelope query narrows the candidates before the exact
                            // polygon intersection test.
                            collides = rtree.Query(coo.EnvelopeInternal).Any(g => g.Intersects(coo.Envelope));

                            collides = collides || newgeoms.Any(x => x.Intersects(coo.Envelope));

                            // Sixteen positions are tested at each distance: the default one, then
                            // fifteen rotations for k from 0 to 14. The rotated offset uses the
                            // width along X and the height along Y, while the default uses the
                            // larger of the two for both.
                            if (collides && k < 15)
                            {
                                var cos = Math.Cos(bis + angles[k]);
                                var sin = Math.Sin(bis + angles[k]);

                                coo.LabelCenter = new Coordinate()
                                {
                                    X = sin * distancexBase + sequence[1].X,
                                    Y = cos * distanceyBase + sequence[1].Y
                                };
                            }

                            k++;
                        } while (collides && k <= 15); //the position set with the last angle is tested too

                        distance++;

                    } while (collides && distance <= distancescale);
                    

                    // When every position collides, the label falls back to the default center of
                    // the last distance tried and is flagged. It is still recorded below, so later
                    // labels avoid it.
                    if (collides)
                    {
                        coo.LabelCenter = defaultcenter;
                        coo.Collides = true;
                    }

                    newgeoms.Add(coo.Envelope);


                }
            }
        }

        /// <summary>
        /// Skips any label equal to the one just before it, so labels A, B, B, C, A give "A-B-C-A".
        /// For a closed ring the first label appears again at the end.
        /// </summary>
        public string ComposeName(string separator = "-")
        {
            CoordinateWithLabel current = null;
            var partial = new List<CoordinateWithLabel>();
            foreach (var coo in Coordinates)
            {
                if (current is null || current.Label != coo.Label)
                    partial.Add(coo);
                current = coo;
            }

            return string.Join(separator, partial.Select(x => x.Label));
        }

        /// <summary>
        /// Walks the coordinates in pairs and extends a run while both share the same PointNameType
        /// and their Index values differ by exactly one, in either direction. Each run becomes one
        /// part through FormPart. With A to D indexed 1 to 4 and a closing A at index 1, the run
        /// A..D gives "A-...-D" and the lone closing A gives "A", joined as "A-...-D-A". An empty
        /// ring gives an empty string.
        /// </summary>
        public string ComposeZippedName(string partsseparator = "-")
        {

            var parts = new List<string>();

            var orderedCoordinates = Coordinates.ToList();
            if (orderedCoordinates.Any())
            {
                var sequentialCoordinates = orderedCoordinates;
                parts = new List<string>();
                int i = 0;


                CoordinateWithLabel sequenceStart = orderedCoordinates.First();
                CoordinateWithLabel sequenceEnd = null;
                int elementsInSequence = 1;

                while (i < sequentialCoordinates.Count - 1)
                {

                    var coordinateCurrent = sequentialCoordinates[i];
                    // i is advanced before the read, so the loop compares pairs (0,1), (1,2) and
                    // so on up to the last two elements.
                    var coordinateNext = sequentialCoordinates[++i];

                    if (coordinateCurrent.PointNameType == coordinateNext.PointNameType &&
                        (coordinateNext.Index - coordinateCurrent.Index == 1 || (coordinateCurrent.Index - coordinateNext.Index == 1)))
                    {
                        sequenceEnd = coordinateNext;
                        elementsInSequence++;
                    }
                    else
                    {
                        parts.Add(FormPart(sequenceStart?.Label, sequenceEnd?.Label, partsseparator, elementsInSequence));

                        sequenceStart = coordinateNext;
                        sequenceEnd = null;
                        elementsInSequence = 1;
                    }
                }

                parts.Add(FormPart(sequenceStart?.Label, sequenceEnd?.Label, partsseparator, elementsInSequence));

                return string.Join(partsseparator, parts);
            }

            return string.Join(partsseparator, parts);

        }

        /// <summary>
        /// Produces alternating negative and positive multiples of one part of a full circle. For
        /// 16 parts that is 16 values ending in -π and +π, and the final +π is dropped because it
        /// matches -π.
        /// </summary>
        private double[] GetAngles(int parts)
        {
            if (parts % 2 != 0)
                throw new Exception("only even parts accepted");

            var fullCircle = Math.PI * 2;

            var angles = new List<double>();
            for (int i = 0; i < parts / 2; i++)
            {
                angles.Add(-1 * ((i + 1) * 1d / parts) * fullCircle); angles.Add(((i + 1) * 1d / parts) * fullCircle);
            }

            return angles.Take(parts - 1).ToArray();
        }

        /// <summary>
        /// Offsets the vertex along the bisector by the larger of the two distances. X uses the
        /// sine and Y the cosine, so angles are measured from the positive Y axis.
        /// </summary>
        Coordinate GetDefaultCenter(List<Coordinate> sequence, double distancex, double distancey)
        {
            var bis = GetBisectrix(sequence);

            var dist = Math.Max(distancex, distancey);

            return new Coordinate(sequence[1].X + Math.Sin(bis.RadValue) * dist, sequence[1].Y + Math.Cos(bis.RadValue) * dist);
        }

        /// <summary>
        /// Builds one angle from the previous vertex to the current one and another from the
        /// current vertex to the next one, turned by π, and returns the angle halfway between them.
        /// </summary>
        private static Angle GetBisectrix(List<Coordinate> sequence)
        {
            var left = new Angle(sequence[0], sequence[1]);

            var right = new Angle(sequence[1], sequence[2]) + Math.PI;
            return right + (left - right) / 2;
        }

        /// <summary>
        /// Returns the previous, current and next vertex, wrapping around the closing point. In a
        /// ring of five coordinates whose fifth repeats the first, i = 0 gives coordinates 3, 0, 1
        /// and i = 4 gives 3, 4, 1.
        /// </summary>
        private List<Coordinate> GetSequence(int i)
        {
            var sequence = new List<Coordinate>();

            if (i == 0)
            {
                sequence.Add(Coordinates[Coordinates.Length - 2]); //the last coordinate repeats the first
            }
            else
            {
                sequence.Add(Coordinates[i - 1]);
            }

            sequence.Add(Coordinates[i]);

            if (i == Coordinates.Length - 1)
            {
                sequence.Add(Coordinates[1]);
            }
            else
            {
                sequence.Add(Coordinates[i + 1]);
            }

            return sequence;
        }

        /// <summary>
        /// One element gives the first label alone, two give first, separator, last, and more than
        /// two put "..." between separators. An empty first label drops the separators.
        /// elementsInSequence starts at 1 and only grows, so this class's calls never reach the
        /// throw.
        /// </summary>
        private string FormPart(string first, string last, string partsseparator, int elementsInSequence)
        {
            string separators;
            if (elementsInSequence == 1 || string.IsNullOrEmpty(first))
                separators = string.Empty;
            else if (elementsInSequence == 2)
                separators = partsseparator;
            else if (elementsInSequence > 2)
                separators = partsseparator + "..." + partsseparator;
            else
                throw new ArgumentException("Number of elements in string sequence is invalid");

            return first + separators + last;
        }
    }
}
