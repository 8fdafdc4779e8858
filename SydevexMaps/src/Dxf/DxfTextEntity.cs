/*
 * Extends DxfEntity for DXF text features. The base constructor runs first and sets the 2D
 * geometry. This constructor then reads rotation, size, colour and text from the OGR LABEL style
 * string, overwriting Color. Finally the text is re-encoded byte by byte into UTF-16 code units.
 */
using OSGeo.OGR;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Sydevex.Maps.Dxf
{
    public class DxfTextEntity : DxfEntity
    {
        /// <summary>
        /// In degrees from the a: entry of the style string; stays 0 if that entry is missing.
        /// </summary>
        public double Rotation { get; set; }
        public string TextString { get; set; }
        public Double Height { get; set; }
        public DxfTextEntity(Feature fea):base (fea)
        {   
            string StyleString = fea.GetStyleString();
            var gf = new NetTopologySuite.Geometries.GeometryFactory();
            // Only features with exactly this field 1 value are parsed; the others keep the
            // default text properties.
            if ((fea.GetFieldAsString(1) == "AcDbEntity:AcDbText:AcDbText"))
            {
                if (StyleString.StartsWith("LABEL(") == true)
                {
                    //split at the commas outside the quoted values, as the text may hold commas
                    var lst = Regex.Split(StyleString, @",(?=(?:(?:[^""\\]|\\.)*""(?:[^""\\]|\\.)*"")*(?:[^""\\]|\\.)*$)").ToList();
                    // Rotation is optional, but the s:, c: and t: entries must be present, because
                    // they are used without a null check.
                    if (lst.Any(x => x.StartsWith("a:")) == true)
                    {
                        Rotation = Convert.ToDouble(lst.FirstOrDefault(x => x.StartsWith("a:")).Substring(2), CultureInfo.InvariantCulture);
                    }
                    //the size ends with its unit, g (ground units)
                    this.Height = Convert.ToDouble(lst.FirstOrDefault(x => x.StartsWith("s:")).Substring(2).TrimEnd('g'), CultureInfo.InvariantCulture);
                    // Keeps "#" plus six hex digits; any digits after those seven characters are
                    // dropped.
                    this.Color = ColorTranslator.FromHtml(lst.FirstOrDefault(x => x.StartsWith("c:")).Substring(2, 7));
                    this.TextString = lst.FirstOrDefault(x => x.StartsWith("t:")).Substring(2);
                    // Removes the enclosing double quotes, so t:"abc" gives abc.
                    this.TextString = this.TextString.Substring(1, this.TextString.Length - 2);
                    
                    // The text is turned back into bytes in the system default code page, and each
                    // group of bytes becomes one UTF-16LE code unit. A byte 0xC3 followed by 142
                    // and 194 takes its low byte from the fourth byte. Any other 0xC3 takes it
                    // from the next byte, and both forms use 3 as the high byte. Every other byte
                    // b becomes 0x00b.
                    byte[] defBytes = System.Text.Encoding.Default.GetBytes(this.TextString);
                    List<byte> NewBytes = new List<byte>();
                    int i = 0;
                    while (i < defBytes.Length)
                    {
                        // At least two bytes must remain for a 0xC3 sequence; a lone final byte is
                        // copied with high byte 0.
                        if (i <= defBytes.Length - 2)
                        {
                            if (defBytes[i] == 0xc3)
                            {
                                // The four-byte form is tested only when four bytes remain;
                                // otherwise the two-byte form is used.
                                if (i <= defBytes.Length - 4)
                                {
                                    if (defBytes[i + 1] == 142 & defBytes[i + 2] == 194)
                                    {
                                        NewBytes.Add(defBytes[i + 3]);
                                        NewBytes.Add(3);
                                        i += 4;
                                    }
                                    else
                                    {
                                        NewBytes.Add(defBytes[i + 1]);
                                        NewBytes.Add(3);
                                        // For example, bytes C3 B1 become the code unit 0x03B1.
                                        i += 2;
                                    }
                                }
                                else
                                {
                                    NewBytes.Add(defBytes[i + 1]);
                                    NewBytes.Add(3);
                                    i += 2;
                                }
                            }
                            else
                            {
                                NewBytes.Add(defBytes[i]);
                                NewBytes.Add(0);
                                i += 1;
                            }
                        }
                        else
                        {
                            NewBytes.Add(defBytes[i]);
                            NewBytes.Add(0);
                            i += 1;
                        }
                    }

                    // Encoding.Unicode is UTF-16LE, so each pair of low byte and high byte decodes
                    // to one char.
                    Char[] chars = System.Text.Encoding.Unicode.GetChars(NewBytes.ToArray());
                    this.TextString = new String(chars);
                }
            }
        }
    }
}
