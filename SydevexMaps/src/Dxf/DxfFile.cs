/*
 * Reads a DXF file through OGR. The file is first copied to a UTF-8 temp file whose $DWGCODEPAGE
 * value is replaced with UTF-8, and the layer names are recorded. GetEntities and GetTextEntities
 * walk every recorded layer and split its features with IsTextEntity. GetGeometryLayer and
 * GetLabelLayer put those entities into SharpMap providers, add attribute columns and attach
 * themes that style each row from those columns. Map supplies the scale that LabelTheme uses to
 * size text. Every Get call reads the features again from the open data source.
 */
using GeoAPI.Geometries;
using Microsoft.VisualBasic;
using OSGeo.OGR;
using SharpMap.Converters.WellKnownBinary;
using SharpMap.Data;
using SharpMap.Data.Providers;
using SharpMap.Layers;
using SharpMap.Rendering.Thematics;
using SharpMap.Styles;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;

namespace Sydevex.Maps.Dxf
{
    public class DXFFile
    {
        /// <summary>
        /// Opened in the constructor and kept open, because every Get call reads its layers again.
        /// </summary>
        private DataSource _dataSource;
        /// <summary>
        /// Layer names in index order, collected in the constructor.
        /// </summary>
        private List<string> _layers = new List<string>();
        /// <summary>
        /// LabelTheme reads MapScale from it each time a label is styled.
        /// </summary>
        public SharpMap.Map Map;
        public DXFFile(string filename, SharpMap.Map map)
        {
            try
            {
                // Registration errors are ignored; if no driver can read the copy, the check after
                // Ogr.Open throws.
                Ogr.RegisterAll();
            }
            catch
            {
            }

            string DriverName = string.Empty;

            // The ".dxf" suffix makes a separate path from the one GetTempFileName returned, and
            // the copy is written there.
            string TempFilename = Path.GetTempFileName() + ".dxf";

            // The source is read in the encoding GetEncoding detects, while StreamWriter writes
            // UTF-8 by default; this is why the code page value is rewritten below.
            StreamReader SrReader= new StreamReader(filename,GetEncoding(filename));
            StreamWriter SrWriter= new StreamWriter(TempFilename);

            while (SrReader.EndOfStream == false)
            {
                string ReaderLine=SrReader.ReadLine(); 
                // In a DXF header a variable name is followed by a group code line and a value
                // line. Both of those lines are skipped and replaced with group code 3 and UTF-8,
                // so OGR decodes the copy in the encoding it was written in. For example,
                // "$DWGCODEPAGE, 3, ANSI_1252" becomes "$DWGCODEPAGE, 3, UTF-8".
                if (ReaderLine .Trim () == "$DWGCODEPAGE")                
                {
                    SrWriter.WriteLine(ReaderLine);
                    SrReader.ReadLine();
                    SrReader .ReadLine ();
                    SrWriter.WriteLine("  3");
                    SrWriter.WriteLine("UTF-8");
                    continue;
                }                           
                SrWriter.WriteLine(ReaderLine);                                
            }

            SrReader.Close ();
            // Closing flushes the writer, so OGR opens a complete copy.
            SrWriter.Close ();

            // The 0 flag opens the copy read-only.
            _dataSource = Ogr.Open(TempFilename, 0);
            if (_dataSource != null)
                DriverName = _dataSource.GetDriver().GetName();

            // When opening fails, DriverName stays empty and the first test already throws; the
            // check also rejects a file claimed by any driver other than DXF.
            if ((DriverName.CompareTo("DXF") != 0) || _dataSource == null)
                throw new Exception("Unable to open DXF file");

            for (int i = 0; i <= _dataSource.GetLayerCount() - 1; i++)
            {
                OSGeo.OGR.Layer layer = _dataSource.GetLayerByIndex(i);
                // Null layers are skipped, so _layers can hold fewer names than the layer count.
                if (layer != null)
                {
                    FeatureDefn layerDefn = layer.GetLayerDefn();
                    _layers.Add(layerDefn.GetName());
                }
            }
            Map = map;
        }
        public List<DxfEntity> GetEntities()
        {
            List<DxfEntity> Entities = new List<DxfEntity>();
            var gf=new NetTopologySuite.Geometries.GeometryFactory();
            for (int i = 0; i <= _layers.Count -1 ; i++)
            {
                string LayerName = _layers[i];
                var Layer = _dataSource.GetLayerByName(LayerName);                
                FeatureDefn layerDefn = Layer.GetLayerDefn();
                // Rewinds the layer so that repeated calls see every feature again.
                Layer.ResetReading();
                Feature Fea = null;                
                while ((Fea = Layer.GetNextFeature()) != null)
                {                    
                    // Text features are left to GetTextEntities, so the two lists never share a
                    // feature.
                    if (IsTextEntity(Fea) == false)
                    {
                        DxfEntity Entity = new DxfEntity(Fea);
                        Entities.Add(Entity);
                    }
                    // The entity keeps only the parsed geometry and colour, so the feature is
                    // released right after the entity is built.
                    Fea.Dispose();
                }                
                Layer.Dispose();
            }
            return Entities;
        }
        public List<DxfTextEntity> GetTextEntities()
        {
            List<DxfTextEntity> Entities = new List<DxfTextEntity>();
            var gf = new NetTopologySuite.Geometries.GeometryFactory();
            for (int i = 0; i <= _layers.Count - 1; i++)
            {
                string LayerName = _layers[i];
                var Layer = _dataSource.GetLayerByName(LayerName);                
                FeatureDefn layerDefn = Layer.GetLayerDefn();
                Layer.ResetReading();
                Feature Fea = null;
                while ((Fea = Layer.GetNextFeature()) != null)
                {                    
                    if (IsTextEntity(Fea) == true)
                    {
                        DxfTextEntity Entity = new DxfTextEntity(Fea);
                        Entities.Add(Entity);
                    }
                    Fea.Dispose();
                }
                Layer.Dispose();
            }
            return Entities;
        }
        public VectorLayer GetGeometryLayer(string name)
        {            
            var Vectors = GetEntities();

            // The provider holds the geometries in the same order as Vectors.
            var Provider = new GeometryFeatureProvider(Vectors.Select(x => { return x.Geom; }));
            var Layer = new VectorLayer("DxfLayer", Provider);

            Provider.Features.Columns.Add(new DataColumn("Color", typeof(Color)));
            for (uint i = 0; i <= Provider.GetFeatureCount() - 1 ; i++)
            {
                var feature = Provider.GetFeature(i);
                if (feature.Geometry != null)
                    feature["Color"] = Vectors.FirstOrDefault(x => { return x.Geom == Provider.GetFeature(i).Geometry; }).Color;
            }
            // The theme runs for each row, so every feature is drawn with its own stored line
            // colour.
            Layer.Theme = new CustomTheme((row) => this.VectorTheme((FeatureDataRow)row));
            Layer.LayerName = name;
            return Layer;
        }
        public LabelLayer GetLabelLayer(string name)
        {            
            var Texts = GetTextEntities();
            var Provider = new GeometryFeatureProvider(Texts.Select(x => { return x.Geom; }));

            Provider.Features.Columns.Add(new DataColumn("Color", typeof(Color)));
            Provider.Features.Columns.Add(new DataColumn("Height", typeof(double)));
            Provider.Features.Columns.Add(new DataColumn("Layer", typeof(string)));
            Provider.Features.Columns.Add(new DataColumn("TextString", typeof(string)));
            Provider.Features.Columns.Add(new DataColumn("Rotation", typeof(double)));

            for (uint i = 0; i <= Provider.GetFeatureCount() - 1 ; i++)
            {
                var feature = Provider.GetFeature(i);
                if (feature.Geometry != null)
                {
                    // Each attribute is copied from the text entity whose geometry is the same
                    // object as this feature's geometry.
                    feature["Color"] = Texts.FirstOrDefault(x => { return x.Geom == Provider.GetFeature(i).Geometry; }).Color;
                    feature["Height"] = Texts.FirstOrDefault(x => { return x.Geom == Provider.GetFeature(i).Geometry; }).Height;
                    feature["Layer"] = Texts.FirstOrDefault(x => { return x.Geom == Provider.GetFeature(i).Geometry; }).Layer;
                    feature["TextString"] = Texts.FirstOrDefault(x => { return x.Geom == Provider.GetFeature(i).Geometry; }).TextString;
                    feature["Rotation"] = Texts.FirstOrDefault(x => { return x.Geom == Provider.GetFeature(i).Geometry; }).Rotation;
                }
            }
            var Layer = new LabelLayer("DxfTextLayer");
            Layer.DataSource = Provider;
            // The label shown is the stored text string with "." appended.
            Layer.LabelStringDelegate = new LabelLayer.GetLabelMethod((row) => (row["TextString"] ?.ToString() + "."));
            Layer.Theme = new CustomTheme((row) => this.LabelTheme((FeatureDataRow)row));
            Layer.LayerName = name;
            return Layer;
        }

        private bool IsTextEntity(Feature Fea)
        {
            // A feature counts as text only when field 1 has exactly this value.
            return Fea.GetFieldAsString(1) == "AcDbEntity:AcDbText:AcDbText";
        }
        private VectorStyle VectorTheme(FeatureDataRow row)
        {
            var Style = new VectorStyle();
            Style.Line.Color = ((Color)row["Color"]);
            return Style;
        }
        private LabelStyle LabelTheme(FeatureDataRow row)
        {
            var Style = new LabelStyle();
            // Converts the DXF text height into a font size for the current map scale. For
            // example, height 2.5 at MapScale 1000 gives 10 * 2.5 * 750 / 1000 = 18.75, and at
            // MapScale 5000 it gives 3.75.
            double Height = 10 * (double)row["Height"] * 750 / this.Map.MapScale;
            // At sizes of 7 or less, the label gets a 0.01 font in the else branch, which makes it
            // practically invisible.
            if (Height > 7)
            {
                Style.ForeColor = ((Color)row["Color"]);
                // The sign of the DXF angle is reversed for the label style.
                Style.Rotation = -(float)(double)row["Rotation"];
                Style.Halo = new Pen(Color.White, 4);
                Style.Font = new Font(FontFamily.GenericSansSerif, (float)Height);
            }
            else
            {
                Style.Font = new Font(FontFamily.GenericSerif, 0.01f);
            }
            return Style;
        }

        /// <summary>
        /// A byte order mark found in the first four bytes decides the encoding. Without one, the
        /// file is decoded as strict UTF-8: a decoding failure gives the system default code page,
        /// and a successful decode gives UTF-8 only if some character is above 127.
        /// </summary>
        private Encoding GetEncoding(string filename)
        {
            // Read the BOM
            var bom = new byte[4];
            using (var file = new FileStream(filename, FileMode.Open, FileAccess.Read))
            {
                // A file shorter than four bytes leaves the remaining entries at 0.
                file.Read(bom, 0, 4);
            }

            // Analyze the BOM
            if (bom[0] == 0x2b && bom[1] == 0x2f && bom[2] == 0x76) return Encoding.UTF7;
            if (bom[0] == 0xef && bom[1] == 0xbb && bom[2] == 0xbf) return Encoding.UTF8;
            if (bom[0] == 0xff && bom[1] == 0xfe) return Encoding.Unicode; //UTF-16LE
            if (bom[0] == 0xfe && bom[1] == 0xff) return Encoding.BigEndianUnicode; //UTF-16BE
            if (bom[0] == 0 && bom[1] == 0 && bom[2] == 0xfe && bom[3] == 0xff) return Encoding.UTF32;

            //read strictly as UTF-8: a file in a single-byte code page fails and is read in that code page
            using (StreamReader sr = new StreamReader(filename, new UTF8Encoding(false, true)))
            {
                string Text;
                try { Text = sr.ReadToEnd(); }
                catch (DecoderFallbackException) { return Encoding.Default; }
                // Pure ASCII reads the same in both encodings; for example, a valid UTF-8 file
                // containing "é" returns UTF8.
                bool Include = Text.Any(x => x > 127);
                if (Include)
                    return Encoding.UTF8;
                else
                    return Encoding.Default;
            }
        }
    }
}
