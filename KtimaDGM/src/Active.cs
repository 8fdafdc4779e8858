/*
 * Static helpers that act on whichever drawing is active when each call is made. They expose its
 * document, database and editor, build low-precision geometry converters, and run whole-drawing
 * operations: creating layers, appending entities, erasing raster images and OLE frames, binding
 * or detaching xrefs, bursting block references and building hatches. Every property is re-read on
 * each access, so a helper called after the user switches drawings works on the new drawing. Most
 * operations open their own transaction on Database and commit it, and AppendEntity and
 * AppendEntities also lock the document. The bulk operations return a pair of counts.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.Colors;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.EditorInput;
using Gssoft.Gscad.Geometry;

namespace KtimaDGM
{
    public static partial class Active
    {
        /// <summary>
        /// Scale of the fixed precision model used by LowGeometryFactory. Coordinates snap to
        /// multiples of 1/LowPrecision, so with 100000000 the value 1.234567891 becomes
        /// 123456789.1, rounds to 123456789 and ends as 1.23456789. Because this is a mutable
        /// public field, changing it affects every factory and converter created afterwards.
        /// </summary>
        public static double LowPrecision = 100000000;

        /// <summary>
        /// The <see cref="Gssoft.Gscad.ApplicationServices.Document"/> in the current object space that is in process of execution or was the last to request execution.
        /// </summary>
        public static Document Document => Application.DocumentManager.MdiActiveDocument;

        /// <summary>
        /// The drawing database in the active document
        /// </summary>
        public static Database Database => Active.Document.Database;

        /// <summary>
        /// A geometry factory with the lower precision
        /// </summary>
        public static NetTopologySuite.Geometries.GeometryFactory LowGeometryFactory => new NetTopologySuite.Geometries.GeometryFactory(new NetTopologySuite.Geometries.PrecisionModel(LowPrecision));

        /// <summary>
        /// A converter from Dwg entities to conventional geometries without a transformation but with a low precision.
        /// </summary>
        public static Sydevex.Maps.Dwg.DwgToGeom LowConverter => new Sydevex.Maps.Dwg.DwgToGeom(LowGeometryFactory);

        /// <summary>
        /// A reverse converter from conventional geometries to Dwg entities without a transformation but with a low precision.
        /// </summary>
        public static Sydevex.Maps.Dwg.GeomToDwg LowReverseConverter => new Sydevex.Maps.Dwg.GeomToDwg(LowGeometryFactory);

        /// <summary>
        /// Resolved through Document on each access, like Database, so it follows the active
        /// drawing.
        /// </summary>
        public static Editor Editor => Active.Document.Editor;

        /// <summary>
        /// Creates a new layer with options. If the layer with the name is found the method continues quietly.
        /// </summary>
        /// <param name="layerName"></param>
        /// <param name="color"></param>
        /// <param name="lineWeight"></param>
        public static void CreateLayer(string layerName,
            Color color = null, 
            LineWeight lineWeight = LineWeight.ByLineWeightDefault)
        {
            using (Transaction t = Database.TransactionManager.StartTransaction())
            {
                LayerTable lyrTab = (LayerTable)t.GetObject(Database.LayerTableId, OpenMode.ForRead);

                // When the layer already exists, nothing is created and the transaction only
                // commits the read-opened table unchanged.
                if (!lyrTab.Has(layerName))
                {
                    LayerTableRecord lyrTblRec = new LayerTableRecord();

                    // Assign the layer a name
                    lyrTblRec.Name = layerName;
                    // A null color falls back to color index 7 with ColorMethod.ByLayer, and the
                    // lineweight defaults to ByLineWeightDefault.
                    if(color == null)
                    {
                        lyrTblRec.Color = Color.FromColorIndex(ColorMethod.ByLayer, 7);
                    } else
                    {
                        lyrTblRec.Color = color;
                    }
                    lyrTblRec.LineWeight = lineWeight;
                    lyrTblRec.IsFrozen = false;
                    
                    // Upgrade the Layer table for write
                    lyrTab.UpgradeOpen();

                    // Append the new layer to the Layer table and the transaction
                    lyrTab.Add(lyrTblRec);
                    // Registering the new record lets the transaction manage it. Commit then
                    // writes it to the drawing, and disposing without Commit would discard the
                    // layer.
                    t.AddNewlyCreatedDBObject(lyrTblRec, true);
                }

                t.Commit();
            }
        }
        /// <summary>
        /// Appends an entity to the modelspace and returns the ObjectId.
        /// </summary>
        /// <param name="entity"></param>
        /// <returns></returns>
        public static ObjectId AppendEntity(Entity entity)
        {
            // The lock is taken outside the transaction, so the transaction is disposed first and
            // the lock released afterwards. This lets the append work from callers that do not
            // already hold a lock.
            using (Document.LockDocument())
            {
                using (Transaction t = Database.TransactionManager.StartTransaction())
                {
                    BlockTable bt = (BlockTable)t.GetObject(Database.BlockTableId, OpenMode.ForRead);
                    // Model space is opened for write because appending changes its record.
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                    ObjectId ont = btr.AppendEntity(entity);
                    t.AddNewlyCreatedDBObject(entity, true);
                    t.Commit();
                    // Returning inside both using blocks still disposes the transaction, after the
                    // commit, and then the lock.
                    return ont;
                }
            }
        }

        /// <summary>
        /// Appends a collection of entities to the modelspace and returns the ObjectIds as a List of ObjectId.
        /// </summary>
        /// <param name="entities"></param>
        /// <returns></returns>
        public static List<ObjectId> AppendEntities(IEnumerable<Entity> entities, string layerName = "")
        {
            List<ObjectId> ids = new List<ObjectId>();

            using (Document.LockDocument())
            {
                using (Transaction t = Database.TransactionManager.StartTransaction())
                {
                    BlockTable bt = (BlockTable)t.GetObject(Database.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                    foreach (Entity ent in entities)
                    {
                        // An empty layerName, the default, keeps each entity's own layer. Any
                        // other value overrides the layer of every entity in the batch.
                        if(layerName != "")
                        {
                            ent.Layer = layerName;
                        }
                        
                        ids.Add(btr.AppendEntity(ent));
                        t.AddNewlyCreatedDBObject(ent, true);
                    }

                    // The whole batch shares one commit. If any entity throws first, the
                    // transaction is disposed without committing and none of the entities are
                    // kept. An empty collection commits nothing and returns an empty list.
                    t.Commit();
                    return ids;
                }
            }
        }

        /// <summary>
        /// Returns a list of all the layers in the <see cref="Database"/>
        /// </summary>
        /// <returns></returns>
        public static List<string> ListofAllLayers()
        {
            List<string> lst_layers = new List<string>();

            using (Transaction trans = Database.TransactionManager.StartTransaction())
            {
                LayerTable lt = trans.GetObject(Database.LayerTableId, OpenMode.ForRead) as LayerTable;
                foreach (ObjectId item in lt)
                {
                    LayerTableRecord layerItem = trans.GetObject(item, OpenMode.ForRead) as LayerTableRecord;
                    if (item.IsValid)
                    {
                        lst_layers.Add(layerItem.Name);
                    }
                }
            }
            // Names come back in layer-table iteration order, and the read-only transaction is
            // disposed without a commit.
            return lst_layers;
        }

        /// <summary>
        /// Changes the layer, color, linetype etc to match the ones on a source entity
        /// </summary>
        /// <param name="sourceEnt"></param>
        /// <param name="newEnt"></param>
        public static void MatchProperties(Entity sourceEnt, Entity newEnt)
        {
            // Only these four properties are copied, and lineweight, transparency and the rest
            // stay as they were. If newEnt already belongs to a database, it must be open for
            // write.
            newEnt.Layer = sourceEnt.Layer;
            newEnt.Color = sourceEnt.Color;
            newEnt.Linetype = sourceEnt.Linetype;
            newEnt.LinetypeScale = sourceEnt.LinetypeScale;
        }

        /// <summary>
        /// Compares the entity's Layer name against every layer record and returns that record's
        /// IsLocked value. If no name matches, the result is false. It opens its own transaction,
        /// which nests inside the caller's transaction.
        /// </summary>
        private static bool IsLockedLayer(ObjectId entityId)
        {
            bool ret = false;
            using (var tr = Database.TransactionManager.StartTransaction())
            {
                LayerTable lts = (LayerTable)tr.GetObject(Database.LayerTableId, OpenMode.ForRead);
                Entity ent = (Entity)entityId.GetObject(OpenMode.ForRead);
                foreach (ObjectId layerId in lts)
                {
                    LayerTableRecord ltr = (LayerTableRecord)tr.GetObject(layerId, OpenMode.ForRead);
                    if (ltr.Name == ent.Layer)
                        ret = ltr.IsLocked;
                }
                tr.Commit();
            }
            return ret;
        }

        /// <summary>
        /// Erases every raster image entity, found in any block table record (model space, paper
        /// spaces and block definitions), whose definition is listed in the image dictionary. It
        /// returns (erased, skipped because on a locked layer), and the image definitions
        /// themselves stay in the dictionary.
        /// </summary>
        public static (int, int) DetachAllImages()
        {
            int totalCount = 0, notDone = 0;
            ObjectId dictId = RasterImageDef.GetImageDictionary(Database);
            // With no image dictionary there is nothing to look for, so (0, 0) is returned before
            // any transaction starts.
            if (dictId.IsNull)
                return (0, 0);
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                DBDictionary imgDict = (DBDictionary)tr.GetObject(dictId, OpenMode.ForRead);
                ObjectIdCollection imgDefIds = new ObjectIdCollection();
                // Gathers every definition id first, so each image reference can be matched
                // against the set in a single pass.
                foreach (DBDictionaryEntry entry in imgDict)
                {
                    RasterImageDef rd = (RasterImageDef)tr.GetObject(entry.Value, OpenMode.ForRead);
                    imgDefIds.Add(entry.Value);
                }

                BlockTable bt = (BlockTable)tr.GetObject(Database.BlockTableId, OpenMode.ForRead);
                Gssoft.Gscad.Runtime.RXClass cls = Gssoft.Gscad.Runtime.RXObject.GetClass(typeof(RasterImage));
                ObjectIdCollection imgIds = new ObjectIdCollection();
                foreach (ObjectId btrId in bt)
                {
                    BlockTableRecord btr = (BlockTableRecord)tr.GetObject(btrId, OpenMode.ForRead);
                    foreach (ObjectId entId in btr)
                    {
                        // The exact class is compared, so only entities whose class is RasterImage
                        // itself are collected.
                        if (entId.ObjectClass == cls)
                        {
                            RasterImage ri = (RasterImage)tr.GetObject(entId, OpenMode.ForRead);
                            if (imgDefIds.Contains(ri.ImageDefId))
                                imgIds.Add(entId);
                        }
                    }
                }

                // Erasing happens in a second pass over the collected ids, after all block records
                // have been iterated.
                foreach (ObjectId x in imgIds)
                {
                    if (!IsLockedLayer(x))
                    {
                        DBObject entity = tr.GetObject(x, OpenMode.ForRead);
                        if (entity != null)
                        {
                            totalCount++;
                            // The entity was opened for read, so it must be upgraded to write
                            // before Erase.
                            entity.UpgradeOpen();
                            entity.Erase();
                        }
                    }
                    else
                        notDone++;
                }

                tr.Commit();
            }
            return (totalCount, notDone);
        }

        /// <summary>
        /// Uses the same two-pass collect-then-erase pattern as DetachAllImages, applied to
        /// Ole2Frame entities in every block table record and with no dictionary lookup. It returns
        /// (erased, skipped on a locked layer).
        /// </summary>
        public static (int, int) DetachAllOle()
        {
            int totalCount = 0, notDone = 0;
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                BlockTable acBlkTbl;
                acBlkTbl = tr.GetObject(Database.BlockTableId,
                    OpenMode.ForRead) as BlockTable;
                Gssoft.Gscad.Runtime.RXClass cls = Gssoft.Gscad.Runtime.RXObject.GetClass(typeof(Ole2Frame));
                ObjectIdCollection oleGots = new ObjectIdCollection();
                foreach (ObjectId item in acBlkTbl)
                {
                    foreach (ObjectId entid in (BlockTableRecord)tr.GetObject(item, OpenMode.ForRead))
                    {
                        if (entid.ObjectClass == cls)
                        {
                            oleGots.Add(entid);
                        }
                    }
                }
                foreach (ObjectId item in oleGots)
                {
                    if (!IsLockedLayer(item))
                    {
                        DBObject entity = tr.GetObject(item, OpenMode.ForRead);
                        if (entity != null)
                        {
                            totalCount++;
                            entity.UpgradeOpen();
                            entity.Erase();
                        }
                    }
                    else
                        notDone++;
                }
                tr.Commit();
            }
            return (totalCount, notDone);
        }

        /// <summary>
        /// Δένει όλα τα DWG XREFS (external databases) για τα οποία μπορεί να fetch ένα block record (δηλ αποκλείονται τα unresolved)
        /// </summary>
        public static (int, int) BindAllXrefs()
        {
            // totalCount counts the resolved xrefs handed to BindXrefs, and the second element
            // stays zero.
            int totalCount = 0, notDone = 0;
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                ObjectIdCollection bindIds = new ObjectIdCollection();
                // Objects are opened through ObjectId.GetObject, which uses the top transaction.
                // Xrefs whose status is anything other than Resolved are left as they are.
                foreach (ObjectId objId in Database.BlockTableId.GetObject(OpenMode.ForRead) as BlockTable)
                    if ((objId.GetObject(OpenMode.ForRead) as BlockTableRecord).XrefStatus == XrefStatus.Resolved)
                    {
                        bindIds.Add(objId);
                        totalCount++;
                    }
                // With no resolved xrefs, BindXrefs is not called and (0, 0) is returned.
                if (bindIds.Count > 0)
                    try
                    {
                        Database.BindXrefs(bindIds, true);
                    }
                    catch (Exception ex)
                    {
                        // The exception propagates, so the transaction is disposed without Commit.
                        throw ex;
                    }
                tr.Commit();
                return (totalCount, notDone);
            }
        }

        /// <summary>
        /// Αποσυνδέει όλα τα DWG XREFS (external databases) 
        /// </summary>
        public static (int, int) DetachAllXrefs()
        {
            // Detaches every block record that is an xref of any status, resolved or not, and
            // returns (number detached, 0).
            int totalCount = 0, notDone = 0;
            var db = Database;
            {
                using (Transaction tr = Database.TransactionManager.StartTransaction())
                {
                    foreach (ObjectId objId in Database.BlockTableId.GetObject(OpenMode.ForRead) as BlockTable)
                        if ((objId.GetObject(OpenMode.ForRead) as BlockTableRecord).XrefStatus != XrefStatus.NotAnXref)
                        {
                            db.DetachXref(objId);
                            totalCount++;
                        }
                    tr.Commit();
                }
            }
            return (totalCount, notDone);
        }

        /// <summary>
        /// Copies one property by reflection. Any failure is swallowed, so the copy is best effort:
        /// the property may be missing on either type (GetProperty returns null), read-only on the
        /// target, or of a mismatched type.
        /// </summary>
        private static void tryCopyProp(object target, object source, string p)
        {
            try
            {
                var val = source.GetType().GetProperty(p).GetValue(source, null);
                target.GetType().GetProperty(p).SetValue(target, val, null);
            }
            catch { }
        }

        /// <summary>
        /// Names are copied in array order, and each runs in its own try, so one failing name does
        /// not stop the rest.
        /// </summary>
        private static void copyProps(object target, object source, string[] names)
        {
            foreach (var s in names)
                tryCopyProp(target, source, s);
        }

        /// <summary>
        /// Text-related property names meant for copyProps. A name that a given object's type lacks
        /// is silently skipped by tryCopyProp.
        /// </summary>
        private static string[] PropsToCopy = new string[]
            {
                "VerticalMode",
                "HorizontalMode",
                "Position",
                "Normal",
                "Rotation",
                "Height",
                "WidthFactor",
                "Thickness",
                "TextStyle",
                "TextStyleId",
                "TextString",
                "Oblique",
                "AlignmentPoint"
            };

        /// <summary>
        /// Εξερράγη όλα τα block που υπάρχουν στο τρέχον σχέδιο
        /// </summary>
        public static (int, int) BurstAllBlocks()
        {
            // Walks every layout in the layout dictionary and collects the block references placed
            // directly in each layout's block record. It bursts them through superBurst into that
            // same record and sums the two counts across all layouts.
            int done = 0, notdone = 0;
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                Gssoft.Gscad.Runtime.RXClass cls = Gssoft.Gscad.Runtime.RXObject.GetClass(typeof(BlockReference));
                foreach (DBDictionaryEntry item in (DBDictionary)tr.GetObject(Database.LayoutDictionaryId, OpenMode.ForRead))
                {
                    List<ObjectId> l1 = new List<ObjectId>();
                    Layout ll = (Layout)tr.GetObject(item.Value, OpenMode.ForRead);
                    // The layout's record is opened for write because superBurst passes it to
                    // deepExplode as the target space.
                    BlockTableRecord btrec = (BlockTableRecord)tr.GetObject(ll.BlockTableRecordId, OpenMode.ForWrite);
                    foreach (ObjectId id in btrec)
                    {
                        // The class is matched exactly, so objects of classes derived from
                        // BlockReference are not collected.
                        if (id.ObjectClass == cls)
                        {
                            l1.Add(id);
                        }
                    }
                    var r = superBurst(l1, btrec);
                    done += r.Item1;
                    notdone += r.Item2;
                }
                tr.Commit();
            }
            return (done, notdone);
        }

        /// <summary>
        /// Opens a transaction nested in the caller's and opens each reference for read. openErased
        /// is false, so an erased id is not opened. Each reference goes to deepExplode with the
        /// database, the transaction and the target record cspace, and the two counts it returns
        /// are added up. An empty list yields (0, 0).
        /// </summary>
        public static (int, int) superBurst(List<ObjectId> sset, BlockTableRecord cspace)
        {
            int done = 0, notdone = 0;
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                if (sset.Count > 0)
                {
                    foreach (var item in sset)
                    {
                        var breff = (BlockReference)tr.GetObject(item, OpenMode.ForRead, false);
                        var result = deepExplode(Database, tr, cspace, breff);
                        done += result.Item1;
                        notdone += result.Item2;
                    }
                }
                tr.Commit();
            }
            return (done, notdone);
        }

        /// <summary>
        /// Δημιουργεί ένα hatch με ένα συγκεκριμένο όνομα, layer και scale. Αν τα loops δεν είναι από ένα θα μειωθεί η ταχύτητα της συνάρτησης
        /// </summary>
        /// <param name="layer"></param>
        /// <param name="pattern"></param>
        /// <param name="scale"></param>
        /// <param name="OuterAndInner"></param>
        public static void CreateHatch(string layer,
            string pattern,
            double scale,
            List<Polyline> OuterAndInner)
        {
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                BlockTable bt = (BlockTable)Database.BlockTableId.GetObject(OpenMode.ForRead);
                BlockTableRecord btr = (BlockTableRecord)bt[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);

                // The pattern scale is the requested scale divided by 200, so a scale of 1000
                // gives 5.0 and a scale of 200 gives 1.0.
                Hatch hatch = new Hatch()
                {
                    Normal = new Vector3d(0.0, 0.0, 1.0),
                    Elevation = 0.0,
                    PatternScale = scale / 200.0,
                    Layer = layer
                };

                hatch.SetHatchPattern(HatchPatternType.PreDefined, pattern);
                // The hatch is appended and committed through AppendEntity's own locked
                // transaction, so it is already in the database before associative loops are
                // added.
                Active.AppendEntity(hatch);

                // Sorting by descending area puts the largest polyline first. For example, an area
                // of 500 is appended as a loop before an area of 20.
                OuterAndInner = OuterAndInner.OrderByDescending(x => x.Area).ToList();

                foreach (Polyline p in OuterAndInner)
                {
                    ObjectIdCollection objIdCollection = new ObjectIdCollection();
                    // Each polyline is added to model space first, because the loop refers to it
                    // by ObjectId. The polyline keeps its own layer.
                    Active.AppendEntity(p);
                    objIdCollection.Add(p.ObjectId);
                    hatch.Associative = true;
                    hatch.AppendLoop(HatchLoopTypes.Default, objIdCollection);
                    // The hatch is re-evaluated after every loop, so the total cost grows with the
                    // number of loops.
                    hatch.EvaluateHatch(true);
                }

                tr.Commit();
            }

        }

    }
}
