/*
 * Static helpers that build the tests' fixtures with DotSpatial and the library's own types: a
 * fresh temp folder, point and line shapefiles, a six-city TSP, the six-step operator chain,
 * default algorithm settings and an initialized population. Tests combine them in a fixed order:
 * Folder, then Tsp, then Settings or Population. Population calls the problem's Initialization
 * before it builds anything, so the city file is read before any antibody is made.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using AI.Core;
using DotSpatial.Data;
using DotSpatial.Topology;
using ZENRATOR.Lib;
using ZENRATOR.Operator;
using ZENRATOR.TSPProblem;

namespace ZENRATOR.Tests
{
    /// <summary>Shapefiles and set-ups the tests make in a folder of their own.</summary>
    static class Data
    {
        public static string Folder()
        {
            // The "N" GUID format gives 32 hex digits without hyphens, so each call gets a new
            // folder; nothing here deletes it afterwards.
            string dir = Path.Combine(Path.GetTempPath(), "zenrator-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>
        /// xy holds flat x, y pairs, one point per pair, named by pair index: i = 4 gives "P2".
        /// </summary>
        public static string Points(string dir, string name, params double[] xy)
        {
            FeatureSet set = new FeatureSet(FeatureType.Point);
            set.DataTable.Columns.Add("Name", typeof(string));
            for (int i = 0; i < xy.Length; i += 2)
            {
                set.AddFeature(new Point(xy[i], xy[i + 1])).DataRow["Name"] = "P" + i / 2;
            }
            string path = Path.Combine(dir, name + ".shp");
            // The second argument allows overwriting, so a helper can replace an earlier file of
            // the same name.
            set.SaveAs(path, true);
            return path;
        }

        public static string Line(string dir, string name)
        {
            FeatureSet set = new FeatureSet(FeatureType.Line);
            // A single segment from (0,0) to (1,1); tests use it where a point file is required,
            // to get a refusal.
            set.AddFeature(new LineString(new[] { new Coordinate(0, 0), new Coordinate(1, 1) }));
            string path = Path.Combine(dir, name + ".shp");
            set.SaveAs(path, true);
            return path;
        }

        // Six cities on the border of a 2 x 1 rectangle: the shortest tour is 6 long.
        public static CSTSPProblem Tsp(string dir)
        {
            CSTSPProblem problem = new CSTSPProblem();
            // Cities 0 to 5 lie at (0,0), (2,1), (1,0), (0,1), (2,0) and (1,1). The tour 0, 2, 4,
            // 1, 5, 3 follows the border, with six unit steps.
            problem.CityFile = Points(dir, "cities", 0, 0, 2, 1, 1, 0, 0, 1, 2, 0, 1, 1);
            // The route file is not created here; WriteOptimalResult writes it.
            problem.TSPPathFile = Path.Combine(dir, "route.shp");
            return problem;
        }

        public static List<AiStepInfo> Steps()
        {
            // The order here fixes the step order: SettingsTests rely on index 0 being selection
            // and index 4 being reselection.
            IOperator[] operators = { new SelectionOperator(), new CloneOperator(), new MutationOperator(),
                new EvaluationOperator(), new ReSelectionOperator(), new RegenerationOperator() };
            // Order is 1-based, so the first step gets Order 1.
            return operators.Select((op, i) => new AiStepInfo { Name = op.Name, Caption = op.Caption, Order = i + 1, OperatorType = op.OperatorType, OperatorInfo = op }).ToList();
        }

        public static CSAlgorithmSettings Settings(IOptimizationProblem problem)
        {
            CSAlgorithmSettings settings = new CSAlgorithmSettings();
            settings.SpatialOptimizationProblem = problem;
            settings.OperateSteps = Steps();
            settings.PopulationSize = 20;
            settings.TerminateCondition.MaxGeneration = 5;
            return settings;
        }

        /// <summary>
        /// Initialization must come first, because it reads the city file that antibody creation
        /// depends on. With the ratio 0.25 and 20 antibodies, PopulationTests expect 5 memory
        /// antibodies and 15 others. The problem is given its population before InitialPopulation
        /// runs.
        /// </summary>
        public static CSPopulation Population(IOptimizationProblem problem, int size = 20)
        {
            string message = "";
            problem.Initialization(ref message);
            CSPopulation population = new CSPopulation(0, size, 0.25f, Steps(), problem, 10);
            problem.Population = population;
            population.InitialPopulation();
            return population;
        }

        public static bool IsPermutation(Antibody ab, int count)
        {
            // Sorting the genes and comparing them with 0 to count - 1 is true only when each city
            // appears exactly once.
            return ((List<int>)ab.Genes).OrderBy(g => g).SequenceEqual(Enumerable.Range(0, count));
        }
    }
}
