/*
 * Writes a DataSet as a KML 2.2 file: a Document holding the given name, then one Placemark per
 * table that has both position columns, each carrying a tessellated LineString of that table's
 * positions in row order. A table without either column is skipped, and so is a row whose latitude
 * or longitude is null.
 */
using System.Data;
using System.Globalization;
using System.Text;
using System.Xml;

namespace SyneNia.UKFSSTDriver
{
    public abstract partial class KFilterRunner
    {
        /// <summary>
        /// Export to a KML file: a document named name with one track for each table that has
        /// Latitude and Longitude columns.
        /// </summary>
        public static void ExportToKML(DataSet dataSet, string name, string fileName)
        {
            // UTF-8 without a byte order mark. Indentation only affects layout.
            XmlWriterSettings settings = new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) };
            using (XmlWriter w = XmlWriter.Create(fileName, settings))
            {
                w.WriteStartElement("kml", "http://www.opengis.net/kml/2.2");
                w.WriteStartElement("Document");
                w.WriteElementString("name", name);
                foreach (DataTable dt in dataSet.Tables)
                {
                    // A table without positions, such as one of sea surface temperatures, adds no
                    // Placemark at all.
                    if (!dt.Columns.Contains(COL_LATITUDE) || !dt.Columns.Contains(COL_LONGITUDE))
                        continue;
                    StringBuilder coordinates = new StringBuilder();
                    foreach (DataRow row in dt.Rows)
                    {
                        if (row.IsNull(COL_LATITUDE) || row.IsNull(COL_LONGITUDE))
                            continue;
                        double lon = System.Convert.ToDouble(row[COL_LONGITUDE]);
                        // Longitudes in the 0–360 form are folded into KML's -180..180 range. For
                        // example, 200 becomes -160, while 170 is left as it is.
                        if (lon > 180)
                            lon -= 360;
                        // A KML tuple is longitude,latitude,altitude. The invariant culture keeps
                        // the decimal point under a comma culture. Example: latitude 10.5 and
                        // longitude 200 give "-160,10.5,0 ". The trailing space separates tuples
                        // and is trimmed when the element is written.
                        coordinates.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},0 ", lon, System.Convert.ToDouble(row[COL_LATITUDE]));
                    }
                    // A table that has the columns but no usable rows still gets a Placemark, with
                    // empty coordinates.
                    w.WriteStartElement("Placemark");
                    w.WriteElementString("name", dt.TableName);
                    w.WriteStartElement("LineString");
                    w.WriteElementString("tessellate", "1");
                    w.WriteElementString("coordinates", coordinates.ToString().Trim());
                    w.WriteEndElement();
                    w.WriteEndElement();
                }
                // Closes Document and then the kml root, in that order.
                w.WriteEndElement();
                w.WriteEndElement();
            }
        }
    }
}
