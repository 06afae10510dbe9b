// Stand-in for ArcGIS ESRI.ArcGIS.Geodatabase: features, query filters and selection sets. A layer's
// features sit in a System.Data.DataTable, which evaluates the where clauses.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    [Guid("aeb814c3-d751-43ad-bb99-4ec3e391dcc4")]
    public interface IQueryFilter
    {
        string WhereClause { get; set; }
    }

    public class QueryFilter : IQueryFilter
    {
        public string WhereClause { get; set; }
    }

    [Guid("17f782a8-c95e-4132-8582-4f92a1f35434")]
    public interface IFeature
    {
        IGeometry Shape { get; }
    }

    public class Feature : IFeature
    {
        internal Feature(DataRow row, IGeometry shape) { Row = row; Shape = shape; }
        internal DataRow Row { get; }
        public IGeometry Shape { get; }
    }

    [Guid("c53ebde6-778a-4a67-9b21-c78f35776d15")]
    public interface IEnumFeature
    {
        void Reset();
        IFeature Next();
    }

    [Guid("e0d00ed0-8b10-4db0-84c2-273f681804b8")]
    public interface ISelectionSet
    {
        int Count { get; }
    }

    public class SelectionSet : ISelectionSet
    {
        internal SelectionSet(IEnumerable<Feature> features) { Features = features.ToList(); }
        internal List<Feature> Features { get; }
        public int Count { get { return Features.Count; } }
    }

    /// <summary>The rows of a feature class: OBJECTID, the attribute fields, and a shape per row.</summary>
    internal sealed class FeatureTable
    {
        internal const string OIDFieldName = "OBJECTID";
        internal readonly DataTable Table = new DataTable();
        private readonly Dictionary<DataRow, Feature> features = new Dictionary<DataRow, Feature>();

        internal FeatureTable()
        {
            Table.Columns.Add(OIDFieldName, typeof(int));
        }

        internal IEnumerable<Feature> Features { get { return Table.Rows.Cast<DataRow>().Select(r => features[r]); } }

        internal void Add(IDictionary<string, string> values, IGeometry shape)
        {
            DataRow row = Table.NewRow();
            row[OIDFieldName] = Table.Rows.Count + 1;
            foreach (var v in values)
                row[v.Key] = Convert.ChangeType(v.Value, Table.Columns[v.Key].DataType, System.Globalization.CultureInfo.InvariantCulture);
            Table.Rows.Add(row);
            features[row] = new Feature(row, shape);
        }

        /// <summary>The features meeting an SQL where clause ("FIELD" or [FIELD] names, 'text', LIKE, IN,
        /// AND/OR/NOT); an empty clause gives all. A clause the table can't evaluate throws.</summary>
        internal IEnumerable<Feature> Search(string whereClause)
        {
            if (string.IsNullOrWhiteSpace(whereClause)) return Features.ToList();
            string expression = Regex.Replace(whereClause, "\"([^\"]*)\"", "[$1]");
            return Table.Select(expression).Select(r => features[r]).ToList();
        }
    }
}
