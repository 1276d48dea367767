// Stand-in for DotSpatial.Topology (DotSpatial is not served by any registry): the plain
// geometries the problem plug-ins read from and write to shapefiles.
using System.Collections.Generic;

namespace DotSpatial.Topology
{
    public class Coordinate
    {
        public double X;
        public double Y;

        public Coordinate()
        {
        }

        public Coordinate(double x, double y)
        {
            X = x;
            Y = y;
        }
    }

    /// <summary>The geometry a feature carries.</summary>
    public interface IBasicGeometry
    {
        IList<Coordinate> Coordinates { get; }
    }

    public class Point : IBasicGeometry
    {
        public Point(double x, double y)
        {
            Coordinate = new Coordinate(x, y);
        }

        public Coordinate Coordinate { get; private set; }
        public double X { get { return Coordinate.X; } }
        public double Y { get { return Coordinate.Y; } }
        public IList<Coordinate> Coordinates { get { return new[] { Coordinate }; } }
    }

    public class LineString : IBasicGeometry
    {
        public LineString(IEnumerable<Coordinate> coordinates)
        {
            Coordinates = new List<Coordinate>(coordinates);
        }

        public IList<Coordinate> Coordinates { get; private set; }
    }
}
