// Stand-in for ArcGIS ESRI.ArcGIS.Geodatabase: feature classes, fields, coded-value domains, features,
// query filters, cursors and selection sets. A layer's features sit in a System.Data.DataTable, which
// evaluates the where clauses.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum esriFieldType
    {
        esriFieldTypeSmallInteger,
        esriFieldTypeInteger,
        esriFieldTypeSingle,
        esriFieldTypeDouble,
        esriFieldTypeString,
        esriFieldTypeDate,
        esriFieldTypeOID,
        esriFieldTypeGeometry,
        esriFieldTypeBlob,
        esriFieldTypeRaster,
        esriFieldTypeGUID,
        esriFieldTypeGlobalID,
        esriFieldTypeXML
    }

    public enum esriSQLSpecialCharacters
    {
        esriSQL_WildcardManyMatch,
        esriSQL_WildcardSingleMatch
    }

    [Guid("aeb814c3-d751-43ad-bb99-4ec3e391dcc4")]
    public interface IQueryFilter
    {
        string WhereClause { get; set; }
        /// <summary>Kept, not applied: features always carry all their fields.</summary>
        string SubFields { get; set; }
    }

    public class QueryFilter : IQueryFilter
    {
        public string WhereClause { get; set; }
        public string SubFields { get; set; } = "*";
    }

    [Guid("4fc1e5e5-9d3e-4a7b-8a53-47ccb5e1c2f0")]
    public interface IDomain { }

    [Guid("b3c3f1a1-0f5f-4a60-9a4f-1f0b0b8b5e21")]
    public interface ICodedValueNames
    {
        /// <summary>The description of the index-th code.</summary>
        [IndexerName("Name")] string this[int index] { get; }
    }

    [Guid("a0e4c8d2-6f0c-4b8a-8d41-3f8f9e6b1c42")]
    public interface ICodedValueDomain : IDomain, ICodedValueNames
    {
        int CodeCount { get; }
        /// <summary>The index-th code, of the field's type.</summary>
        [IndexerName("Value")] object this[int index] { get; }
    }

    /// <summary>Codes with their descriptions; a map document writes them "code=description;…".</summary>
    public class CodedValueDomain : ICodedValueDomain
    {
        private readonly List<KeyValuePair<object, string>> codes = new List<KeyValuePair<object, string>>();
        internal void Add(object code, string name) { codes.Add(new KeyValuePair<object, string>(code, name)); }
        public int CodeCount { get { return codes.Count; } }
        public object this[int index] { get { return codes[index].Key; } }
        string ICodedValueNames.this[int index] { get { return codes[index].Value; } }
    }

    [Guid("c3b8e1a9-2b43-4f5e-9d61-7a4f0c2d8e13")]
    public interface IField
    {
        string Name { get; }
        string AliasName { get; }
        esriFieldType Type { get; }
        /// <summary>null when the field has none.</summary>
        IDomain Domain { get; }
    }

    [Guid("5e7a2c4b-8d1f-4c3a-b6e9-0f2d4a6c8e19")]
    public interface IFields
    {
        int FieldCount { get; }
        [IndexerName("Field")] IField this[int index] { get; }
    }

    /// <summary>A column of the feature table: the caption is the alias, the domain an extended property.</summary>
    internal sealed class Field : IField
    {
        internal const string DomainKey = "Domain";
        private readonly DataColumn column;
        internal Field(DataColumn column) { this.column = column; }
        public string Name { get { return column.ColumnName; } }
        public string AliasName { get { return column.Caption; } }
        public IDomain Domain { get { return column.ExtendedProperties[DomainKey] as IDomain; } }

        /// <summary>
        /// The type is inferred from the column: OID by position, geometry by name, and otherwise
        /// Integer, Double, Date or String. A SmallInteger, Single, GUID, Blob or other type is
        /// never reported, unlike a geodatabase field, which keeps its declared type.
        /// </summary>
        public esriFieldType Type
        {
            get
            {
                if (column.Ordinal == 0) return esriFieldType.esriFieldTypeOID;
                if (column.ColumnName == FeatureTable.ShapeFieldName) return esriFieldType.esriFieldTypeGeometry;
                if (column.DataType == typeof(int)) return esriFieldType.esriFieldTypeInteger;
                if (column.DataType == typeof(double)) return esriFieldType.esriFieldTypeDouble;
                if (column.DataType == typeof(DateTime)) return esriFieldType.esriFieldTypeDate;
                return esriFieldType.esriFieldTypeString;
            }
        }
    }

    internal sealed class Fields : IFields
    {
        private readonly DataTable table;
        internal Fields(DataTable table) { this.table = table; }
        public int FieldCount { get { return table.Columns.Count; } }
        public IField this[int index] { get { return new Field(table.Columns[index]); } }
    }

    [Guid("8a9f2e61-3c4d-4b7a-a5e8-1d0c9b7f6e24")]
    public interface IObjectClass
    {
        string AliasName { get; }
    }

    [Guid("2f6b1d8c-7e3a-4c9d-b0a5-6e8f4d2c1a37")]
    public interface ITable
    {
        string OIDFieldName { get; }
        IFields Fields { get; }
        IFeatureCursor Search(IQueryFilter filter, bool recycling);
    }

    [Guid("d4e7c2b9-1a8f-4e3d-9c6b-5f0a7e2d8b41")]
    public interface IFeatureClass : IObjectClass, ITable { }

    [Guid("7b3e9d1f-4a6c-4f2e-8d5b-0c9e1a7f3d52")]
    public interface IWorkspace { }

    [Guid("e1c8a4f6-2d9b-4b7e-a3f0-8d6c5b2e9f63")]
    public interface ISQLSyntax
    {
        string GetSpecialCharacter(esriSQLSpecialCharacters character);
    }

    [Guid("9c2d7f4e-6b1a-4d8c-b5e3-2f0a9d6c1e74")]
    public interface IDataset
    {
        string Name { get; }
        IWorkspace Workspace { get; }
    }

    /// <summary>The workspace of the map document's feature classes; its SQL is a DataTable's.</summary>
    public class Workspace : IWorkspace, ISQLSyntax
    {
        /// <summary>
        /// Gives the same characters whatever the data source. ArcGIS gives the wildcards of the
        /// workspace's SQL dialect, for example * and ? for a personal geodatabase.
        /// </summary>
        public string GetSpecialCharacter(esriSQLSpecialCharacters character)
        {
            return character == esriSQLSpecialCharacters.esriSQL_WildcardManyMatch ? "%" : "_";
        }
    }

    [Guid("17f782a8-c95e-4132-8582-4f92a1f35434")]
    public interface IFeature
    {
        IGeometry Shape { get; }
        IFields Fields { get; }
        IObjectClass Class { get; }
        [IndexerName("Value")] object this[int index] { get; }
    }

    public class Feature : IFeature
    {
        internal Feature(DataRow row, IGeometry shape, FeatureTable table) { Row = row; Shape = shape; Table = table; }
        internal DataRow Row { get; }
        internal FeatureTable Table { get; }
        internal int OID { get { return (int)Row[0]; } }
        public IGeometry Shape { get; }
        public IFields Fields { get { return Table.Fields; } }
        public IObjectClass Class { get { return Table; } }
        public object this[int index] { get { return Row[index]; } }
    }

    [Guid("c53ebde6-778a-4a67-9b21-c78f35776d15")]
    public interface IEnumFeature
    {
        void Reset();
        IFeature Next();
    }

    [Guid("3a8d6f2c-9e1b-4c7a-b4d5-7f2e0c8a9b85")]
    public interface IFeatureCursor
    {
        /// <summary>null after the last feature.</summary>
        IFeature NextFeature();
    }

    internal sealed class FeatureCursor : IFeatureCursor
    {
        private readonly IEnumerator<Feature> features;
        internal FeatureCursor(IEnumerable<Feature> features) { this.features = features.GetEnumerator(); }
        public IFeature NextFeature() { return features.MoveNext() ? features.Current : null; }
    }

    [Guid("6d1f8b3e-2c7a-4e9d-a0b6-4c8e2f9d1a96")]
    public interface IEnumIDs
    {
        void Reset();
        /// <summary>-1 after the last ID.</summary>
        int Next();
    }

    internal sealed class EnumIDs : IEnumIDs
    {
        private readonly List<int> ids;
        private int next;
        internal EnumIDs(IEnumerable<int> ids) { this.ids = ids.ToList(); }
        public void Reset() { next = 0; }
        public int Next() { return next < ids.Count ? ids[next++] : -1; }
    }

    [Guid("e0d00ed0-8b10-4db0-84c2-273f681804b8")]
    public interface ISelectionSet
    {
        int Count { get; }
        IEnumIDs IDs { get; }
        ITable Target { get; }
    }

    public class SelectionSet : ISelectionSet
    {
        internal SelectionSet(FeatureTable table, IEnumerable<Feature> features) { Target = table; Features = features.ToList(); }
        internal List<Feature> Features { get; }
        public int Count { get { return Features.Count; } }
        public IEnumIDs IDs { get { return new EnumIDs(Features.Select(f => f.OID)); } }
        public ITable Target { get; }
    }

    /// <summary>A feature class: OBJECTID, SHAPE and the attribute fields, a feature per row.</summary>
    internal sealed class FeatureTable : IFeatureClass, IDataset
    {
        internal const string OIDField = "OBJECTID";
        internal const string ShapeFieldName = "SHAPE";
        private static readonly Workspace MapWorkspace = new Workspace();
        internal readonly DataTable Table = new DataTable();
        private readonly Dictionary<DataRow, Feature> features = new Dictionary<DataRow, Feature>();

        internal FeatureTable()
        {
            Table.Columns.Add(OIDField, typeof(int));
            Table.Columns.Add(ShapeFieldName, typeof(object));
        }

        /// <summary>The dataset name; AliasName falls back to it.</summary>
        public string Name { get; set; }
        internal string Alias { get; set; }
        public string AliasName { get { return string.IsNullOrEmpty(Alias) ? Name : Alias; } }
        public IWorkspace Workspace { get { return MapWorkspace; } }
        public string OIDFieldName { get { return OIDField; } }
        public IFields Fields { get { return new Fields(Table); } }

        internal IEnumerable<Feature> Features { get { return Table.Rows.Cast<DataRow>().Select(r => features[r]); } }

        internal void Add(IDictionary<string, string> values, IGeometry shape)
        {
            DataRow row = Table.NewRow();
            row[OIDField] = Table.Rows.Count + 1;
            row[ShapeFieldName] = shape;
            foreach (var v in values)
                row[v.Key] = Convert.ChangeType(v.Value, Table.Columns[v.Key].DataType, System.Globalization.CultureInfo.InvariantCulture);
            Table.Rows.Add(row);
            features[row] = new Feature(row, shape, this);
        }

        /// <summary>
        /// The recycling argument is ignored. Every cursor returns the single Feature object kept
        /// for each row. In ArcGIS, a recycling cursor reuses one feature object for every row, and
        /// a non-recycling cursor gives a new object for each row.
        /// </summary>
        public IFeatureCursor Search(IQueryFilter filter, bool recycling)
        {
            return new FeatureCursor(Search(filter == null ? null : filter.WhereClause));
        }

        /// <summary>The features meeting an SQL where clause ("FIELD", [FIELD] or Dataset.FIELD names, 'text',
        /// LIKE, IN, AND/OR/NOT); an empty clause gives all. A clause the table can't evaluate throws.</summary>
        internal IEnumerable<Feature> Search(string whereClause)
        {
            if (string.IsNullOrWhiteSpace(whereClause)) return Features.ToList();
            string expression = Regex.Replace(whereClause, "\"([^\"]*)\"", "[$1]");
            if (!string.IsNullOrEmpty(Name))
                expression = Regex.Replace(expression, "'(?:[^']|'')*'|(?<![\\w.\\[])" + Regex.Escape(Name) + "\\.(?=[A-Za-z_\\[])",
                                           m => m.Value.StartsWith("'") ? m.Value : "", RegexOptions.IgnoreCase);
            // Where clauses run through DataTable expression syntax, not the SQL of a real data
            // source, so clauses that a geodatabase accepts may throw here or match differently.
            return Table.Select(expression).Select(r => features[r]).ToList();
        }
    }
}
