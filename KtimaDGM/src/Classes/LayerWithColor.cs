/*
 * Builds a list of layer names with AutoCAD Color Index codes from an embedded text resource, one
 * "name;code" per line, and turns each code into a CAD color.
 */
using System.Collections.Generic;
using System.IO;
using Gssoft.Gscad.Colors;

namespace KtimaDGM.Classes
{
    public class LayerWithColor
    {
        public string LayerName { get; set; }

        public short LayerColor { get; set; }

        /// <summary>
        /// A new Color is built from the ACI index on every read.
        /// </summary>
        public Color CadColor => Color.FromColorIndex(ColorMethod.ByAci, this.LayerColor);

        private static LayerWithColor ReadFromString(string str)
        {
            var splited = str.Split(';');
            var name = splited[0];
            // A code that is not a valid short becomes 0; a line without ';' throws here.
            short.TryParse(splited[1], out short code);
            return new LayerWithColor { LayerName = name, LayerColor = code };
        }

        public static List<LayerWithColor> GetLayerWithColors()
        {
            var reader = new StringReader(Properties.Resources.LayerColors);
            var result = new List<LayerWithColor>();
            while (true)
            {
                var line = reader.ReadLine();
                if (line == null) break;
                // Lines starting with '/' are skipped as comments.
                if (line.StartsWith("/")) continue;
                var layerWC = ReadFromString(line);
                result.Add(layerWC);
            }

            return result;
        }
    }
}
