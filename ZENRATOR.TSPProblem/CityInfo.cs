/*
 * Stores one city's planar X and Y coordinates and returns the straight-line Euclidean distance to
 * another city.
 */
using System;

namespace ZENRATOR.TSPProblem
{
    class CityInfo
    {
        public double X;
        public double Y;

        public CityInfo()
        {
            X = 0;
            Y = 0;
        }
        ~CityInfo()
        {

        }

        public double CalDis(CityInfo nCity)//计算距离
        {
            double distance = Math.Sqrt((nCity.X-X)*(nCity.X-X) + (nCity.Y-Y)*(nCity.Y-Y));
            return distance;
        }
    }
}
