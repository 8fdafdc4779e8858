/*
 * Holds a validation message together with the drawing entities it refers to, and can draw those
 * entities once into a red "Marks" layer. Points are not drawn themselves. Each point that
 * coincides with a text found for "PST_KAEK" gets a circle sized by that text's width. Other
 * entities are moved to the layer and appended. A second marking call throws.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using KtimaDGM.Classes;
using System;
using System.Collections.Generic;
using System.Linq;
using Gssoft.Gscad.DatabaseServices;

namespace KtimaDGM
{
    public class Error
    {
        public string Message { get; internal set; }

        public List<Entity> MarkEntities { get; internal set; }

        /// <summary>
        /// Starts with an empty entity list, so marking such an error only creates the layer and
        /// sets the flag.
        /// </summary>
        public Error(string message)
        {
            Message = message;
            MarkEntities = new List<Entity>();
        }

        public Error(string message, List<Entity> entities)
        {
            Message = message;
            MarkEntities = entities;
        }

        public bool IsMarked { get; private set; }
        private const string markedLayer = "Marks";

        public void ToMarkLayer()
        {
            // Prevents the same entities from being appended to the drawing a second time.
            if (IsMarked) throw new Exception("Already Marked");
            using (Active.Document.LockDocument())
            {
                Active.CreateLayer(markedLayer, Gssoft.Gscad.Colors.Color.FromColorIndex(Gssoft.Gscad.Colors.ColorMethod.ByAci, 1), LineWeight.LineWeight100);
                foreach (var poly in MarkEntities)
                {
                    Circle c = new Circle();
                    if (poly.Drawable.GetRXClass().Name == "AcDbPoint")
                    {
                        List<DBText> txNearToAkinita = new List<DBText>();
                        using (var t = Active.Database.TransactionManager.StartTransaction())
                        {
                            foreach (var n in HelpingTools.GetTxtEntities("PST_KAEK"))
                            {
                                txNearToAkinita.Add((DBText)n.GetObject(OpenMode.ForRead));
                            }

                            // A text matches when its position lies within 0.001 of the point in
                            // both X and Y. A point with no matching text gets no circle at all.
                            if (txNearToAkinita.Any
                                (x => new Coordinate(x.Position.X, x.Position.Y).Equals2D(new Coordinate(((DBPoint)poly).Position.X, ((DBPoint)poly).Position.Y), 0.001)))
                            {
                                var kaekText = txNearToAkinita.Where(x => new Coordinate(x.Position.X, x.Position.Y).Equals2D(new Coordinate(((DBPoint)poly).Position.X, ((DBPoint)poly).Position.Y), 0.001)).ToList().FirstOrDefault();

                                c.SetDatabaseDefaults();
                                c.Center = ((DBPoint)poly).Position;
                                // The radius is the text's horizontal extent. For example, a text
                                // spanning X 100.0 to 102.5 gives a circle of radius 2.5 around
                                // the point.
                                c.Radius = kaekText.GeometricExtents.MaxPoint.X - kaekText.GeometricExtents.MinPoint.X;
                                c.Layer = markedLayer;
                                Active.AppendEntity(c);
                            }

                            t.Commit();
                        }
                        // Skips the append below, so the point itself never lands on the marks
                        // layer.
                        continue;
                    }

                    poly.Layer = markedLayer;
                    Active.AppendEntity(poly);
                }
                // Set only after the loop finishes, so an exception partway through leaves the
                // error unmarked.
                IsMarked = true;
                Active.Editor.UpdateScreen();
            }
        }
    }
}
