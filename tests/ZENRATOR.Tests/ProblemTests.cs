/*
 * Tests for the two problem types, CSTSPProblem and CSOMNProblem. Each builds a problem on point
 * shapefiles from Data and calls Initialization before creating or evaluating antibodies. The
 * tests then check the encodings, evaluation results worked out by hand, the result shapefiles,
 * and the validation of the configuration. The problems' Encode and Output elements are written to
 * XML and read back into a new problem. Tour and Stations set the genes of an antibody directly,
 * with no evaluation.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using AI.Core;
using DotSpatial.Data;
using DotSpatial.Topology;
using Xunit;
using ZENRATOR.OptimalMonitoringNetwork;
using ZENRATOR.TSPProblem;

namespace ZENRATOR.Tests
{
    public class TspProblemTests
    {
        private static Antibody Tour(params int[] cities)
        {
            CSTSPAntibody ab = new CSTSPAntibody();
            ab.Genes = cities.ToList();
            return ab;
        }

        [Fact]
        public void InitializationReadsPointsAndRefusesMissingOrLineFiles()
        {
            string dir = Data.Folder();
            CSTSPProblem problem = Data.Tsp(dir);
            string message = "";
            Assert.True(problem.Initialization(ref message));
            // The six cities give antibodies of length 6.
            Assert.Equal(6, problem.AntibodyLength);
            problem.CityFile = Path.Combine(dir, "none.shp");
            Assert.False(problem.Initialization(ref message));
            Assert.Contains("does not exist", message);
            problem.CityFile = Data.Line(dir, "lines");
            Assert.False(problem.Initialization(ref message));
            Assert.Contains("point file", message);
        }

        [Fact]
        public void AntibodiesArePermutationsOfTheCities()
        {
            CSTSPProblem problem = Data.Tsp(Data.Folder());
            string message = "";
            problem.Initialization(ref message);
            Antibody a = problem.CreateAb();
            Antibody b = problem.CreateAb();
            Assert.True(Data.IsPermutation(a, 6));
            // Mutation at rate 1.0 and crossover with an empty flag list both have to leave valid
            // permutations.
            Assert.True(problem.MutateAb(ref a, 1.0));
            Assert.True(Data.IsPermutation(a, 6));
            Assert.True(problem.CrossoverAb(ref a, ref b, new List<bool>()));
            Assert.True(Data.IsPermutation(a, 6) && Data.IsPermutation(b, 6));
        }

        [Fact]
        public void EvaluationGivesTheClosedTourLengthAndItsAffinity()
        {
            CSTSPProblem problem = new CSTSPProblem();
            // Cities 0 to 3 are the corners of a unit square, in order around it.
            problem.CityFile = Data.Points(Data.Folder(), "square", 0, 0, 1, 0, 1, 1, 0, 1);
            string message = "";
            problem.Initialization(ref message);
            Antibody inOrder = Tour(0, 1, 2, 3);
            Assert.Equal(4, problem.EvaluateAb(ref inOrder), 9);
            // The perimeter is 4 long and its affinity is 1000; both cases in this test fit
            // affinity = 4000 / length.
            Assert.Equal(1000, inOrder.Affinity, 9);
            Antibody crossed = Tour(0, 2, 1, 3);
            // The legs are 0 to 2, a diagonal of √2; 2 to 1, length 1; 1 to 3, another √2; and 3
            // back to 0, length 1. That gives 2 + 2√2.
            Assert.Equal(2 + 2 * Math.Sqrt(2), problem.EvaluateAb(ref crossed), 9);
            Assert.Equal(4000 / (2 + 2 * Math.Sqrt(2)), crossed.Affinity, 9);
        }

        [Fact]
        public void ResultIsALineShapefileWithOneSegmentPerCity()
        {
            string dir = Data.Folder();
            CSTSPProblem problem = Data.Tsp(dir);
            // A point file already sits at the route path, so WriteOptimalResult must replace it
            // with a line shapefile.
            Data.Points(dir, "route", 5, 5);
            string message = "";
            problem.Initialization(ref message);
            // This is the border tour from Data.Tsp.
            Assert.True(problem.WriteOptimalResult(new List<Antibody> { Tour(0, 2, 4, 1, 5, 3) }));

            IFeatureSet route = new ShapefileDataProvider().Open(problem.TSPPathFile);
            Assert.Equal(FeatureType.Line, route.FeatureType);
            Assert.Equal(6, route.Features.Count);
            // City numbers are stored as strings; each ToCity is the next FromCity, and the last
            // one wraps back to 0.
            Assert.Equal(new[] { "0", "2", "4", "1", "5", "3" }, route.Features.Select(f => f.DataRow["FromCity"]));
            Assert.Equal(new[] { "2", "4", "1", "5", "3", "0" }, route.Features.Select(f => f.DataRow["ToCity"]));
            IList<Coordinate> last = route.Features[5].BasicGeometry.Coordinates;
            // The last segment runs from city 3 at (0,1) back to city 0 at (0,0).
            Assert.Equal(new[] { 0.0, 1, 0, 0 }, new[] { last[0].X, last[0].Y, last[1].X, last[1].Y });
        }

        [Fact]
        public void ConfigureIsValidatedAndItsFilesRoundTrip()
        {
            string dir = Data.Folder();
            CSTSPProblem problem = Data.Tsp(dir);
            string message = "";
            Assert.True(problem.ValidateConfigure(ref message));
            XmlDocument doc = new XmlDocument();
            XmlElement encode = doc.CreateElement("Encode");
            XmlElement output = doc.CreateElement("Output");
            Assert.True(problem.WriteEncodeParameters(encode, ref message) && problem.WriteOutputParameters(output, ref message));
            CSTSPProblem loaded = new CSTSPProblem();
            Assert.True(loaded.ReadEncodeParameters(encode, ref message) && loaded.ReadOutputParameters(output, ref message));
            Assert.Equal(problem.CityFile, loaded.CityFile);
            Assert.Equal(problem.TSPPathFile, loaded.TSPPathFile);
            // Each empty path is refused with a message naming it.
            loaded.TSPPathFile = "";
            Assert.False(loaded.ValidateConfigure(ref message));
            Assert.Contains("tour", message);
            loaded.CityFile = "";
            Assert.False(loaded.ValidateConfigure(ref message));
            Assert.Contains("city", message);
        }
    }

    public class MonitoringNetworkTests
    {
        // Five candidates on a line and one existing station at the first of them.
        private static CSOMNProblem Problem(string dir, int newStations = 1)
        {
            CSOMNProblem problem = new CSOMNProblem();
            problem.CandidateStationFile = Data.Points(dir, "candidates", 0, 0, 1, 0, 2, 0, 3, 0, 4, 0);
            problem.ExistingStationFile = Data.Points(dir, "existing", 0, 0);
            problem.OptimalLocationsFile = Path.Combine(dir, "optimal.shp");
            problem.NewStationCount = newStations;
            string message = "";
            Assert.True(problem.Initialization(ref message), message);
            return problem;
        }

        private static Antibody Stations(params int[] indexes)
        {
            CSOMNAntibody ab = new CSOMNAntibody();
            ab.Genes = indexes.ToList();
            return ab;
        }

        [Fact]
        public void InitializationRefusesAMissingFile()
        {
            CSOMNProblem problem = new CSOMNProblem();
            problem.CandidateStationFile = Data.Points(Data.Folder(), "candidates", 0, 0);
            problem.ExistingStationFile = "missing.shp";
            string message = "";
            Assert.False(problem.Initialization(ref message));
            Assert.Equal("File does not exist.", message);
        }

        [Fact]
        public void AntibodiesHoldNewStationCountCandidatesAndMutationNeverRepeats()
        {
            CSOMNProblem problem = Problem(Data.Folder(), 2);
            List<int> drawn = new List<int>();
            // 100 rounds give each candidate index the chance to be drawn.
            for (int i = 0; i < 100; i++)
            {
                Antibody ab = problem.CreateAb();
                Assert.Equal(2, ab.AntibodyLength);
                // Mutating stations 0 and 1 at rate 1.0 must still leave two different candidates.
                Antibody mutated = Stations(0, 1);
                problem.MutateAb(ref mutated, 1.0);
                Assert.Equal(2, ((List<int>)mutated.Genes).Distinct().Count());
                drawn.AddRange((List<int>)ab.Genes);
                drawn.AddRange((List<int>)mutated.Genes);
            }
            // Every candidate, the last one too, can be chosen.
            Assert.Equal(Enumerable.Range(0, 5), drawn.Distinct().OrderBy(g => g));
        }

        [Fact]
        public void EvaluationGivesTheMeanShortestDistance()
        {
            CSOMNProblem problem = Problem(Data.Folder());
            // Stations at 0 and 3: the nearest other station is 3, 1, 1, 3 and 1 away.
            Antibody ab = Stations(3);
            // The mean is 9 / 5 = 1.8.
            Assert.Equal(1.8, problem.EvaluateAb(ref ab), 9);
            Assert.Equal(1.8, ab.ObjectiveValues[0], 9);
            Antibody worse = Stations(1);
            problem.EvaluateAb(ref worse);
            // With stations at 0 and 1 the distances are 1, 1, 1, 2 and 3, a mean of 1.6, so the
            // expected affinity is 3.6 − 1.6 = 2.0.
            Assert.Equal(3.6 - (1 + 1 + 1 + 2 + 3) / 5.0, worse.Affinity, 9);
        }

        [Fact]
        public void ChangedOrLoadedFilesAreReadAgain()
        {
            string dir = Data.Folder();
            CSOMNProblem problem = Problem(dir);
            XmlElement encode = new XmlDocument().CreateElement("Encode");
            string message = "";
            // The five-candidate set-up is saved first, so it can be restored below.
            problem.WriteEncodeParameters(encode, ref message);
            // Three candidates: the nearest other station is 2, 1 and 2 away.
            problem.CandidateStationFile = Data.Points(dir, "three", 0, 0, 1, 0, 2, 0);
            // Initialization reads the changed candidate file again.
            Assert.True(problem.Initialization(ref message));
            Antibody ab = Stations(2);
            Assert.Equal(5 / 3.0, problem.EvaluateAb(ref ab), 9);
            // Reading the saved parameters back restores the five candidates. With stations at 0
            // and 2 the distances are 2, 1, 2, 1 and 2, a mean of 8 / 5 = 1.6.
            Assert.True(problem.ReadEncodeParameters(encode, ref message) && problem.Initialization(ref message));
            problem.EvaluateAb(ref ab);
            Assert.Equal(1.6, ab.ObjectiveValues[0], 9);
        }

        [Fact]
        public void ResultHoldsTheChosenCandidatesAndAWrongFileIsRebuilt()
        {
            string dir = Data.Folder();
            CSOMNProblem problem = Problem(dir, 2);
            // The line shapefile's .shp, .shx and .dbf are copied to the output name, so a line
            // file sits where the points must be written.
            File.Copy(Data.Line(dir, "lines"), problem.OptimalLocationsFile);
            File.Copy(Path.Combine(dir, "lines.shx"), Path.Combine(dir, "optimal.shx"));
            File.Copy(Path.Combine(dir, "lines.dbf"), Path.Combine(dir, "optimal.dbf"));
            Assert.True(problem.WriteOptimalResult(new List<Antibody> { Stations(4, 2) }));
            IFeatureSet result = new ShapefileDataProvider().Open(problem.OptimalLocationsFile);
            Assert.Equal(FeatureType.Point, result.FeatureType);
            // The locations follow gene order, and the first point lies at candidate 4's x of 4.
            Assert.Equal(new[] { "4", "2" }, result.Features.Select(f => f.DataRow["LocationID"]));
            Assert.Equal(4.0, ((Point)result.Features[0].BasicGeometry).X);
        }

        [Fact]
        public void ConfigureIsValidatedAndItsParametersRoundTrip()
        {
            string dir = Data.Folder();
            CSOMNProblem problem = Problem(dir, 2);
            string message = "";
            Assert.True(problem.ValidateConfigure(ref message));
            XmlDocument doc = new XmlDocument();
            XmlElement encode = doc.CreateElement("Encode");
            XmlElement output = doc.CreateElement("Output");
            problem.WriteEncodeParameters(encode, ref message);
            problem.WriteOutputParameters(output, ref message);
            CSOMNProblem loaded = new CSOMNProblem();
            Assert.True(loaded.ReadEncodeParameters(encode, ref message) && loaded.ReadOutputParameters(output, ref message));
            Assert.Equal(new object[] { problem.CandidateStationFile, problem.ExistingStationFile, 2, problem.OptimalLocationsFile },
                new object[] { loaded.CandidateStationFile, loaded.ExistingStationFile, loaded.NewStationCount, loaded.OptimalLocationsFile });

            // Each entry pairs a change to the set-up with the text its refusal must contain; two
            // candidates, no new stations, or 5 new stations for 5 candidates are each refused.
            var faults = new List<Tuple<Action<CSOMNProblem>, string>>
            {
                Tuple.Create<Action<CSOMNProblem>, string>(p => p.ExistingStationFile = "", "Existing Station"),
                Tuple.Create<Action<CSOMNProblem>, string>(p => p.ExistingStationFile = Data.Line(dir, "lines"), "point file"),
                Tuple.Create<Action<CSOMNProblem>, string>(p => p.CandidateStationFile = Data.Points(dir, "two", 0, 0, 1, 1), "grater than 2"),
                Tuple.Create<Action<CSOMNProblem>, string>(p => p.OptimalLocationsFile = "", "Optimal Locations"),
                Tuple.Create<Action<CSOMNProblem>, string>(p => p.NewStationCount = 0, "new stations"),
                Tuple.Create<Action<CSOMNProblem>, string>(p => p.NewStationCount = 5, "less than the number of candidate"),
            };
            foreach (var fault in faults)
            {
                // A fresh problem for each fault keeps earlier faults from carrying over; Problem
                // rewrites the candidate and existing files in the same folder.
                CSOMNProblem broken = Problem(dir, 2);
                fault.Item1(broken);
                Assert.False(broken.ValidateConfigure(ref message));
                Assert.Contains(fault.Item2, message);
            }
        }
    }
}
