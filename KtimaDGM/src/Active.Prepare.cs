using System;
using Gssoft.Gscad.DatabaseServices;

namespace KtimaDGM
{
    public static partial class Active
    {
        /// <summary>
        /// Erases the proxy entities that are not on locked layers; returns (erased, on locked layers).
        /// </summary>
        public static (int, int) RemoveAllProxy()
        {
            int totalCount = 0, notDone = 0;
            using (Transaction tr = Database.TransactionManager.StartTransaction())
            {
                BlockTable acBlkTbl = tr.GetObject(Database.BlockTableId, OpenMode.ForRead) as BlockTable;
                Gssoft.Gscad.Runtime.RXClass cls = Gssoft.Gscad.Runtime.RXObject.GetClass(typeof(ProxyEntity));
                ObjectIdCollection proxies = new ObjectIdCollection();
                foreach (ObjectId item in acBlkTbl)
                {
                    foreach (ObjectId entid in (BlockTableRecord)tr.GetObject(item, OpenMode.ForRead))
                    {
                        if (entid.ObjectClass == cls)
                            proxies.Add(entid);
                    }
                }
                foreach (ObjectId item in proxies)
                {
                    if (!IsLockedLayer(item))
                    {
                        DBObject entity = tr.GetObject(item, OpenMode.ForWrite);
                        if (entity != null)
                        {
                            totalCount++;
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
        /// Explodes a block reference and the references nested in it into the space; returns (exploded, on locked layers).
        /// The visible attributes become texts; xref references are left to bind/detach.
        /// </summary>
        public static (int, int) deepExplode(Database db, Transaction tr, BlockTableRecord space, BlockReference blockReference)
        {
            int done = 0, notDone = 0;
            var block = (BlockTableRecord)tr.GetObject(blockReference.BlockTableRecord, OpenMode.ForRead);
            if (block.IsFromExternalReference)
                return (0, 0);
            if (IsLockedLayer(blockReference.ObjectId))
                return (0, 1);

            var parts = new DBObjectCollection();
            blockReference.Explode(parts);
            if (!space.IsWriteEnabled) space.UpgradeOpen();
            foreach (DBObject part in parts)
            {
                var ent = part as Entity;
                if (ent == null) continue;
                if (ent is AttributeDefinition attDef)
                {
                    // a variable attribute shows through the reference's attribute; a constant one only here
                    if (!attDef.Constant || attDef.Invisible) continue;
                    ent = ToText(attDef);
                }
                space.AppendEntity(ent);
                tr.AddNewlyCreatedDBObject(ent, true);
                if (ent is BlockReference nested)
                {
                    var r = deepExplode(db, tr, space, nested);
                    done += r.Item1;
                    notDone += r.Item2;
                }
            }
            foreach (ObjectId attId in blockReference.AttributeCollection)
            {
                var att = (AttributeReference)tr.GetObject(attId, OpenMode.ForRead);
                if (att.Invisible) continue;
                var text = ToText(att);
                space.AppendEntity(text);
                tr.AddNewlyCreatedDBObject(text, true);
            }
            if (!blockReference.IsWriteEnabled) blockReference.UpgradeOpen();
            blockReference.Erase();
            return (done + 1, notDone);
        }

        private static DBText ToText(DBText attribute)
        {
            var text = new DBText();
            MatchProperties(attribute, text);
            copyProps(text, attribute, PropsToCopy);
            return text;
        }
    }
}
