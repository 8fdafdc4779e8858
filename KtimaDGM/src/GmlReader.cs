/*
 * Queries a WFS service for cadastral parcels inside the bounding box of a user geometry, and
 * turns each returned GML feature member into a Result holding its Kaek text, its date and an NTS
 * polygon. ReadGml builds the GetFeature URI through CreateURI and FormatBoundingBox, downloads
 * the body with GetGmlContentFromWeb, and then reads each gml:featureMember through positional
 * helpers that assume a fixed child-node layout. Axis order is swapped in both directions: the box
 * is written Y before X, and each pos pair is read as Y then X.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.Geometry;

namespace KtimaDGM
{
	public class GmlReader
	{
		/// <summary>
		/// One parsed feature member. A member whose parsing throws is still listed, with IsError
		/// true and the other properties left at their defaults.
		/// </summary>
		public class Result
		{
			public string Kaek { get; set; }
			public Point3d TxtPosition { get; set; }
			public IPolygon Polygon { get; set; }
			public DateTime? Date { get; set; }
			public bool IsError { get; set; }
		}
		/// <summary>
		/// Expression-bodied, so it reads the active document again on every access.
		/// </summary>
		public static Document Document => Active.Document;
		public static Gssoft.Gscad.DatabaseServices.Database Database => Document.Database;
		private static string test_file = @"C: \Users\user\Desktop\testshp\gml_raw.xml";

		/// <summary>
		/// Returns null when the download throws or yields an empty body. Returns an empty or
		/// partial list when the XML itself fails. Otherwise it returns one Result per
		/// gml:featureMember, in document order.
		/// </summary>
		public List<Result> ReadGml(IGeometry geometryFromUser, string epsg)
		{
			var uri = CreateURI(geometryFromUser, epsg);
			string content = "";
			var resultsList = new List<Result>();
			try
			{
				content = GetGmlContentFromWeb(uri);
			}
			catch (Exception)
			{
				resultsList = null;
				return null;
			}
			if (content == "")
			{
				resultsList = null;
				return null;
			}
			try
			{
				XmlDocument gmlXmlDoc = new XmlDocument();
				// With a null resolver, external resources named in the response, such as DTDs,
				// are not fetched during loading.
				gmlXmlDoc.XmlResolver = null;
				gmlXmlDoc.LoadXml(content);
							
				// Matches by qualified name, so the response must use the gml prefix for these
				// elements.
				XmlNodeList featureMembers = gmlXmlDoc.GetElementsByTagName("gml:featureMember");

				foreach (XmlNode featureMember in featureMembers)
				{
					Result result = null;

					try
					{
						DateTime? date = null;
						string kaek = GetKaek(featureMember);
						string extPosList = GetExteriorPosList(featureMember);

						ILinearRing extRing = ParseExteriorRing(extPosList);
						var hole = GetInteriorPosList(featureMember);
						ILinearRing[] holes = ParseInteriors(hole);
						var polygon = new Polygon(extRing, holes);

						// A missing or unparsable date leaves Date null without marking the
						// feature as an error.
						try
						{
							date = GetDate(featureMember);
						}
						catch
						{
							date = null;
						}


						result = new Result
						{
							Kaek = kaek,
							Date = date,
							Polygon = polygon,
							IsError = false
						};
						resultsList.Add(result);
					}
					catch (Exception)
					{
						resultsList.Add(new Result { IsError = true });
					}

				}
				return resultsList;
			}
			catch (Exception)
			{
				// A failure outside the per-member catch, such as malformed XML, returns whatever
				// was gathered so far.
				return resultsList;
			}
		}

		/// <summary>
		/// Commas become dots, then the whitespace-separated numbers are paired two by two, and
		/// each pair (a, b) becomes Coordinate(b, a). For example, "10 20 30 40" gives (20, 10) and
		/// (40, 30). An odd count leaves a one-value group whose x[1] throws, which ReadGml records
		/// as an error result.
		/// </summary>
		private ILinearRing ParseExteriorRing(string stringPoint)
		{
			stringPoint = stringPoint.Replace(",", ".");
			var extRing = new NetTopologySuite.Geometries.LinearRing(
				stringPoint.Split().ToList()
				.Select((x, i) => new { Index = i, Value = double.Parse(x, CultureInfo.InvariantCulture) })
				.GroupBy(g => g.Index / 2)
				.Select(x => x.Select(y => y.Value).ToList())
				.Select(x => new Coordinate(x[1], x[0])).ToArray());
			return extRing;
		}

		/// <summary>
		/// Each interior pos list goes through the same parsing and axis swap as the exterior; an
		/// empty list yields no holes.
		/// </summary>
		private ILinearRing[] ParseInteriors(List<string> stringPoints)
		{
			var lst = new List<ILinearRing>();
			stringPoints.ForEach(x => lst.Add(ParseExteriorRing(x)));
			return lst.ToArray();
		}

		/// <summary>
		/// The Kaek is the text of the sixth child of the member's first child. The date sits at
		/// index 1 and the geometry at index 2 of that same element.
		/// </summary>
		private string GetKaek(XmlNode featureMember)
		{
			return featureMember
					.ChildNodes[0]
					.ChildNodes[5].InnerText;
		}

		/// <summary>
		/// Accepts only these two patterns, with a literal T and an optional trailing Z character.
		/// </summary>
		private DateTime GetDate(XmlNode featureMember)
		{
			var el = new CultureInfo("el-GR");
			string[] formats = new[] {
					"yyyy-MM-ddTHH:mm:ssZ",
					"yyyy-MM-ddTHH:mm:ss"
				};

			return DateTime.ParseExact(featureMember
					.ChildNodes[0]
					.ChildNodes[1].InnerText,
				formats,
				el,
				DateTimeStyles.None);
		}

		/// <summary>
		/// Walks from the polygon to its first child, then to that child's ring, then to the ring's
		/// pos list, so the exterior must come first.
		/// </summary>
		private string GetExteriorPosList(XmlNode featureMember)
		{
			var polygonNode = GetPolygonNode(featureMember);

			return polygonNode
				.ChildNodes[0]
				.ChildNodes[0]
				.ChildNodes[0].InnerText;
		}

		/// <summary>
		/// Each gml:interior child of the polygon contributes the text of its ring's first child,
		/// in document order.
		/// </summary>
		private List<string> GetInteriorPosList(XmlNode featureMember)
		{
			var polygonNode = GetPolygonNode(featureMember);

			var result = new List<string>();

			foreach (XmlNode node in polygonNode.ChildNodes)
			{
				if (node.Name == "gml:interior")
				{
					var ring = node.ChildNodes[0];

					result.Add(ring.ChildNodes[0].InnerText);
				}

			}
			
			return result;
		}

		private XmlNode GetPolygonNode(XmlNode featureMember)
		{
			return featureMember
				.ChildNodes[0]
				.ChildNodes[2]
				.ChildNodes[0];
		}
		
		/// <summary>
		/// Sends the request with gzip and deflate decompression and returns the whole body as
		/// text. A network failure or error status throws from GetResponse, which ReadGml turns
		/// into null.
		/// </summary>
		private static string GetGmlContentFromWeb(string uri)
		{
			var request = (HttpWebRequest)WebRequest.Create(uri);
			request.ContentType = "application/xml";
			request.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;

			using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
			using (Stream stream = response.GetResponseStream())
			using (StreamReader reader = new StreamReader(stream))
			{
				return reader.ReadToEnd();
			}
		}

		/// <summary>
		/// Writes minY,minX,maxY,maxX with invariant formatting, so the decimal separator is a dot
		/// whatever the machine culture. For example, an envelope from (100, 200) to (300, 400)
		/// gives "200,100,400,300".
		/// </summary>
		private string FormatBoundingBox(IGeometry geometryFromUser)
		{
			var minX = geometryFromUser.EnvelopeInternal.MinX;
			var minY = geometryFromUser.EnvelopeInternal.MinY;
			var maxX = geometryFromUser.EnvelopeInternal.MaxX;
			var maxY = geometryFromUser.EnvelopeInternal.MaxY;
			return $"{minY.ToString(CultureInfo.InvariantCulture)},{minX.ToString(CultureInfo.InvariantCulture)},{maxY.ToString(CultureInfo.InvariantCulture)},{maxX.ToString(CultureInfo.InvariantCulture)}";
		}

		/// <summary>
		/// The box ends with the same EPSG URN that names the output SRS, so the box is read in the
		/// requested system.
		/// </summary>
		private string CreateURI(IGeometry geometryFromUser, string epsg)
		{
			var boundingBox = FormatBoundingBox(geometryFromUser);
			var uri = $"{Properties.Settings.Default.KaekServiceUrl}?SERVICE=WFS&REQUEST=GetFeature&VERSION=1.1.0&TYPENAME=cp:CadastralParcel&SRSNAME=urn:ogc:def:crs:EPSG::{epsg}&BBOX={boundingBox},urn:ogc:def:crs:EPSG::{epsg}";
			return uri;
		}

		private static void SaveContentToTestFile(string content)
		{
			File.WriteAllText(test_file, content);
		}

		private static string ReadContentFromTestFile()
		{
			return File.ReadAllText(test_file);
		}
	}
}
