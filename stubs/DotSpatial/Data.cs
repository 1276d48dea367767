// Stand-in for DotSpatial.Data (DotSpatial is not served by any registry): feature sets that read
// and write real shapefiles (.shp, .shx, .dbf and .prj) through NetTopologySuite.IO.Esri.Shapefile.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using DotSpatial.Topology;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using Nts = NetTopologySuite.Geometries;

namespace DotSpatial.Data
{
    public enum FeatureType
    {
        Unspecified,
        Point,
        Line,
        Polygon,
        MultiPoint
    }

    public interface IFeature
    {
        IBasicGeometry BasicGeometry { get; }
        int Fid { get; }
        DataRow DataRow { get; }
    }

    public interface IFeatureSet
    {
        FeatureType FeatureType { get; }
        List<IFeature> Features { get; }
        DataTable DataTable { get; }
        string ProjectionString { get; set; }
        bool IndexMode { get; set; }
        string Filename { get; }
        IFeature GetFeature(int index);
        IFeature AddFeature(IBasicGeometry geometry);
        void Save();
        void SaveAs(string fileName, bool overwrite);
        void Close();
    }

    public class Feature : IFeature
    {
        public Feature(IBasicGeometry geometry, int fid, DataRow row)
        {
            BasicGeometry = geometry;
            Fid = fid;
            DataRow = row;
        }

        public IBasicGeometry BasicGeometry { get; private set; }
        public int Fid { get; private set; }
        public DataRow DataRow { get; private set; }
    }

    public class FeatureSet : IFeatureSet
    {
        public FeatureSet(FeatureType featureType)
        {
            FeatureType = featureType;
            Features = new List<IFeature>();
            DataTable = new DataTable();
            IndexMode = true;
        }

        public FeatureType FeatureType { get; private set; }
        public List<IFeature> Features { get; private set; }
        public DataTable DataTable { get; private set; }
        public string ProjectionString { get; set; }
        public bool IndexMode { get; set; }
        public string Filename { get; private set; }

        public IFeature GetFeature(int index)
        {
            return Features[index];
        }

        /// <summary>Adds the geometry with a new, empty attribute row.</summary>
        public IFeature AddFeature(IBasicGeometry geometry)
        {
            DataRow row = DataTable.NewRow();
            DataTable.Rows.Add(row);
            int fid = Features.Count == 0 ? 0 : Features.Max(f => f.Fid) + 1;
            Feature feature = new Feature(geometry, fid, row);
            Features.Add(feature);
            return feature;
        }

        public void Save()
        {
            SaveAs(Filename, true);
        }

        /// <summary>Writes the features and their rows as a shapefile.</summary>
        public void SaveAs(string fileName, bool overwrite)
        {
            if (!overwrite && File.Exists(fileName))
            {
                throw new IOException(fileName + " exists.");
            }
            ShapeType shapeType = FeatureType == FeatureType.Point ? ShapeType.Point
                : FeatureType == FeatureType.Line ? ShapeType.PolyLine
                : FeatureType == FeatureType.Polygon ? ShapeType.Polygon : ShapeType.MultiPoint;
            List<DbfField> fields = new List<DbfField>();
            foreach (DataColumn column in DataTable.Columns)
            {
                fields.Add(column.DataType == typeof(string)
                    ? new DbfCharacterField(column.ColumnName, 254)
                    : DbfField.Create(column.ColumnName, column.DataType));
            }
            var options = new NetTopologySuite.IO.Esri.Shapefiles.Writers.ShapefileWriterOptions(shapeType, fields.ToArray());
            options.Projection = ProjectionString;
            using (var writer = Shapefile.OpenWrite(fileName, options))
            {
                foreach (IFeature feature in Features)
                {
                    writer.Geometry = ToNts(feature.BasicGeometry);
                    foreach (DataColumn column in DataTable.Columns)
                    {
                        object value = feature.DataRow.RowState == DataRowState.Detached ? null : feature.DataRow[column];
                        writer.Fields[column.ColumnName].Value = value == DBNull.Value ? null : value;
                    }
                    writer.Write();
                }
            }
            Filename = fileName;
        }

        public void Close()
        {
        }

        /// <summary>Reads a shapefile with its attribute rows; a feature's Fid is its record index.</summary>
        internal static FeatureSet Read(string fileName)
        {
            using (var reader = Shapefile.OpenRead(fileName))
            {
                FeatureType type = reader.ShapeType.IsPoint() ? FeatureType.Point
                    : reader.ShapeType.IsPolyLine() ? FeatureType.Line
                    : reader.ShapeType.IsPolygon() ? FeatureType.Polygon : FeatureType.MultiPoint;
                FeatureSet set = new FeatureSet(type);
                set.Filename = fileName;
                set.ProjectionString = reader.Projection;
                for (int i = 0; i < reader.Fields.Count; i++)
                {
                    set.DataTable.Columns.Add(reader.Fields[i].Name, ColumnType(reader.Fields[i]));
                }
                while (reader.Read(out bool deleted))
                {
                    if (deleted)
                    {
                        continue;
                    }
                    IFeature feature = set.AddFeature(FromNts(reader.Geometry));
                    for (int i = 0; i < reader.Fields.Count; i++)
                    {
                        feature.DataRow[i] = reader.Fields[i].Value ?? DBNull.Value;
                    }
                }
                set.DataTable.AcceptChanges();
                return set;
            }
        }

        private static Type ColumnType(DbfField field)
        {
            if (field is DbfCharacterField) return typeof(string);
            if (field is DbfNumericInt32Field) return typeof(int);
            if (field is DbfNumericInt64Field) return typeof(long);
            if (field is DbfLogicalField) return typeof(bool);
            if (field is DbfDateField) return typeof(DateTime);
            return typeof(double);
        }

        private static IBasicGeometry FromNts(Nts.Geometry geometry)
        {
            if (geometry is Nts.Point point)
            {
                return new Topology.Point(point.X, point.Y);
            }
            // Any geometry other than a point, polygons and multipoints included, comes back as
            // one LineString of all its coordinates, while real DotSpatial keeps the feature's own
            // shape and parts.
            return new LineString(geometry.Coordinates.Select(c => new Coordinate(c.X, c.Y)));
        }

        private static Nts.Geometry ToNts(IBasicGeometry geometry)
        {
            var factory = Nts.GeometryFactory.Default;
            var coordinates = geometry.Coordinates.Select(c => new Nts.Coordinate(c.X, c.Y)).ToArray();
            if (geometry is Topology.Point)
            {
                return factory.CreatePoint(coordinates[0]);
            }
            // Every non-point geometry is written as a one-part multi-line string, whatever
            // FeatureType says; real DotSpatial writes each feature in its own shape.
            return factory.CreateMultiLineString(new[] { factory.CreateLineString(coordinates) });
        }
    }

    public class ShapefileDataProvider
    {
        public IFeatureSet Open(string fileName)
        {
            return FeatureSet.Read(fileName);
        }
    }
}
