using System;
using System.Collections.Generic;
using System.Linq;
using GeoAPI.Geometries;
using Gssoft.Gscad.DatabaseServices;
using KtimaDGM.Classes;

namespace KtimaDGM
{
    /// <summary>
    /// A diagram of one type: its layer classes, the parcels (Obdevik) read from them and the check of its rules.
    /// </summary>
    public class DwgType
    {
        public TopoTypeEnum Type { get; }

        public List<KthmClass> Classes { get; }

        /// <summary>The layer class of PST_KAEK.</summary>
        public KthmClass pst;

        public List<Obdevik> GeotemsPst = new List<Obdevik>();
        public List<Obdevik> GeotemsFinal = new List<Obdevik>();
        public List<Obdevik> GeotemsLineXm = new List<Obdevik>();
        public List<Obdevik> GeotemsLineXmVst = new List<Obdevik>();
        public List<Obdevik> GeotemsTopoProp = new List<Obdevik>();
        public List<Obdevik> GeotemsTopoPropNew = new List<Obdevik>();
        public List<Obdevik> GeotemsBld = new List<Obdevik>();
        public List<Obdevik> GeotemsVst = new List<Obdevik>();
        public List<Obdevik> GeotemsVstFinal = new List<Obdevik>();
        public List<Obdevik> GeotemsEas = new List<Obdevik>();
        public List<Obdevik> GeotemsEasFinal = new List<Obdevik>();
        public List<Obdevik> GeotemsAreaA = new List<Obdevik>();
        public List<Obdevik> GeotemsAreaD = new List<Obdevik>();

        public DwgType(TopoTypeEnum type, List<KthmClass> classes)
        {
            Type = type;
            Classes = classes;
            pst = classes.FirstOrDefault(x => x.Layers.Count == 1 && x.Layers[0] == "PST_KAEK");
        }

        /// <summary>
        /// Checks the diagram's rules for its type at a tolerance; returns the errors found.
        /// </summary>
        public List<Error> Check(bool isAtKtima, double toler)
        {
            throw new NotImplementedException("KTM_CheckKtimaDwg");
        }

        /// <summary>
        /// The text behind a text geometry (its UserData is the text's ObjectId).
        /// </summary>
        public static string ReadText(IGeometry text)
        {
            var objectId = (ObjectId)text.UserData;
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                string result = null;
                var dbObject = tr.GetObject(objectId, OpenMode.ForRead);
                if (dbObject is DBText dbText)
                    result = dbText.TextString;
                else if (dbObject is MText mText)
                    result = mText.Contents;
                tr.Commit();
                return result;
            }
        }
    }
}
