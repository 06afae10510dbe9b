// Stand-in for the ArcGIS map document (.mxd) file: here a plain XML file, read into a Map.
//   <MapDocument>
//     <Map extent="xmin ymin xmax ymax">                 (extent optional: all features)
//       <GroupLayer name="…" visible="true">…layers…</GroupLayer>
//       <FeatureLayer name="…" visible="true" selectable="true" dataset="…" alias="…">  (dataset: the layer name)
//         <Field name="MHID" type="String|Integer|Double|Date" alias="…" domain="code=description;…"/>
//         <Feature MHID="…" shape="x y, x y; x y, …"/>   (';' separates parts or rings)
//       </FeatureLayer>
//     </Map>
//   </MapDocument>
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    internal static class MapDocumentFile
    {
        internal static Map Read(string path)
        {
            XElement mapElement = XDocument.Load(path).Root.Element("Map");
            if (mapElement == null) throw new FormatException(path + " holds no map.");
            var map = new Map();
            map.TopLayers.AddRange(mapElement.Elements().Select(ReadLayer));
            double[] extent = Numbers((string)mapElement.Attribute("extent"));
            if (extent.Length == 4)
                map.Extent = new Envelope(extent[0], extent[1], extent[2], extent[3]);
            else if (map.FullExtent() != null)
                map.Extent = map.FullExtent();
            return map;
        }

        private static ILayer ReadLayer(XElement e)
        {
            bool visible = (bool?)e.Attribute("visible") ?? true;
            if (e.Name == "GroupLayer")
            {
                var group = new GroupLayer { Name = (string)e.Attribute("name"), Visible = visible };
                group.Layers.AddRange(e.Elements().Select(ReadLayer));
                return group;
            }
            if (e.Name != "FeatureLayer") throw new FormatException("Unknown layer " + e.Name);
            var layer = new FeatureLayer
            {
                Name = (string)e.Attribute("name"),
                Visible = visible,
                Selectable = (bool?)e.Attribute("selectable") ?? true
            };
            layer.Data.Name = (string)e.Attribute("dataset") ?? layer.Name;
            layer.Data.Alias = (string)e.Attribute("alias");
            foreach (XElement field in e.Elements("Field"))
            {
                var column = layer.Data.Table.Columns.Add((string)field.Attribute("name"), FieldType((string)field.Attribute("type")));
                column.Caption = (string)field.Attribute("alias") ?? column.ColumnName;
                if (field.Attribute("domain") != null) column.ExtendedProperties[Field.DomainKey] = Domain((string)field.Attribute("domain"), column.DataType);
            }
            foreach (XElement feature in e.Elements("Feature"))
            {
                var values = feature.Attributes().Where(a => a.Name != "shape")
                                    .ToDictionary(a => a.Name.LocalName, a => a.Value);
                layer.Data.Add(values, Shape((string)feature.Attribute("shape")));
            }
            return layer;
        }

        private static CodedValueDomain Domain(string text, Type type)
        {
            var domain = new CodedValueDomain();
            foreach (string[] code in text.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(c => c.Split(new[] { '=' }, 2)))
                domain.Add(Convert.ChangeType(code[0].Trim(), type, CultureInfo.InvariantCulture), code.Length > 1 ? code[1].Trim() : code[0].Trim());
            return domain;
        }

        private static Type FieldType(string name)
        {
            switch (name)
            {
                case "Integer": return typeof(int);
                case "Double": return typeof(double);
                case "Date": return typeof(DateTime);
                default: return typeof(string);
            }
        }

        /// <summary>One point: a Point; one part that closes on its start: a Polygon; else a Polyline.</summary>
        private static IGeometry Shape(string text)
        {
            var parts = (text ?? "").Split(';').Select(part => part.Split(',').Select(Numbers)
                                    .Select(xy => new Point(xy[0], xy[1])).ToList()).ToList();
            if (parts.Count == 1 && parts[0].Count == 1) return parts[0][0];
            List<Point> first = parts[0];
            // Whether a shape is a polygon depends only on its first part. ArcGIS takes one
            // geometry type for a whole feature class, but a layer here can mix points, lines and
            // polygons.
            bool closed = first.Count > 3 && first[0].X == first[first.Count - 1].X && first[0].Y == first[first.Count - 1].Y;
            PartsGeometry shape = closed ? (PartsGeometry)new Polygon() : new Polyline();
            shape.Parts.AddRange(parts);
            return shape;
        }

        private static double[] Numbers(string text)
        {
            return (text ?? "").Split((char[])null, StringSplitOptions.RemoveEmptyEntries)
                               .Select(s => double.Parse(s, CultureInfo.InvariantCulture)).ToArray();
        }
    }
}
