/*
 * Unit tests for CSPopulation, CSTerminateCondition, each operator and CSAlgorithmSettings. The
 * operator tests run steps in chain order on a population from Data.Population, because each step
 * works on the NewAntibodies the one before left behind. RateRecordingTsp records every mutation
 * rate it receives. SettingsTests save a set-up with non-default values, check that it loads back
 * the same, then damage the XML to check that each kind of broken file is refused with a matching
 * message.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using AI.Core;
using Xunit;
using ZENRATOR.Lib;
using ZENRATOR.Operator;
using ZENRATOR.TSPProblem;

namespace ZENRATOR.Tests
{
    public class PopulationTests
    {
        [Fact]
        public void InitialSplitAndStatistics()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            // 20 antibodies with the ratio 0.25 give 5 memory antibodies, leaving 15.
            Assert.Equal(5, population.MemoryAntibodies.Count);
            Assert.Equal(15, population.Antibodies.Count);
            // Memory holds the best antibodies: its last one is at least as good as the best of
            // the others.
            Assert.True(population.MemoryAntibodies[4].Affinity >= population.Antibodies[0].Affinity);
            // UpdatePopulation moves the population to generation 1 and computes statistics over
            // all 20 antibodies.
            population.UpdatePopulation();
            var all = population.MemoryAntibodies.Concat(population.Antibodies).ToList();
            Assert.Equal(1, population.CurGeneration);
            Assert.Equal(all.Max(ab => ab.Affinity), population.AffinityStatistic.Maximum);
            Assert.Equal(all.Sum(ab => ab.Affinity) / 20, population.AffinityStatistic.Mean, 6);
            // Objective 0 is the route length, so its minimum is the shortest tour in the
            // population.
            Assert.Equal(all.Min(ab => ab.ObjectiveValues[0]), population.ObjectiveStatistic[0].Minimum);
            Assert.Equal(20, population.ObjectiveStatistic[0].Count);
        }

        [Fact]
        public void TerminateConditionBranches()
        {
            // Without any other rule, only the generation counts: the run stops once it reaches 3,
            // and the affinity argument is ignored.
            CSTerminateCondition generations = new CSTerminateCondition { MaxGeneration = 3 };
            Assert.False(generations.Terminate(2, 0));
            Assert.True(generations.Terminate(3, 0));
            // The limit is reached on equality: 5.5 stops the run and 5.4 does not.
            CSTerminateCondition affinity = new CSTerminateCondition { UseAffinityLimit = true, MaxAffinity = 5.5 };
            Assert.False(affinity.Terminate(1, 5.4));
            Assert.True(affinity.Terminate(2, 5.5));
            // Generation 1 sets the baseline. Changes of 1 and 1 exceed the tolerance of 0.5, a
            // change of 0.2 is the first stall and 0.1 is the second, which reaches
            // StallGeneration 2 at generation 5.
            CSTerminateCondition stall = new CSTerminateCondition { UseStallGeneration = true, StallGeneration = 2, AffinityTolerance = 0.5 };
            Assert.False(stall.Terminate(1, 1));
            Assert.False(stall.Terminate(2, 2));
            Assert.False(stall.Terminate(3, 3));
            Assert.False(stall.Terminate(4, 3.2));
            Assert.True(stall.Terminate(5, 3.3));
            // A new run starts with a history of its own.
            Assert.False(stall.Terminate(1, 0));
            Assert.False(stall.Terminate(2, 0));
            // A change of 0 at generation 2 is the first stall and at generation 3 the second, so
            // the run stops.
            Assert.True(stall.Terminate(3, 0));
        }
    }

    public class OperatorTests
    {
        /// <summary>
        /// function names the operator method to run; the empty default runs the operator's default
        /// method.
        /// </summary>
        private static bool Run(IOperator op, CSPopulation population, string function = "")
        {
            string message = "";
            return op.Execute(population, ref message, function);
        }

        [Fact]
        public void SelectionTakesTheRatioOfTheBest()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            Assert.True(Run(new SelectionOperator(), population));
            Assert.Equal(2, population.NewAntibodies.Count);
            Assert.Equal(population.MemoryAntibodies[0].Affinity, population.NewAntibodies[0].Affinity);
            // The selected antibody has the best memory antibody's affinity, but it is not found
            // in MemoryAntibodies.
            Assert.DoesNotContain(population.NewAntibodies[0], population.MemoryAntibodies);
        }

        [Fact]
        public void CloneMakesFactorTimesPopulationCopies()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            Run(new SelectionOperator(), population);
            Assert.True(Run(new CloneOperator(), population));
            // The two selected antibodies become four after cloning.
            Assert.Equal(4, population.NewAntibodies.Count);
        }

        [Fact]
        public void MutationGoesThroughTheProblemAndEvaluationSortsBestFirst()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            Run(new SelectionOperator(), population);
            Run(new CloneOperator(), population);
            // The genes are saved as a string beforehand, so any change made by mutation can be
            // detected.
            string before = string.Join(";", population.NewAntibodies.Select(ab => string.Join(",", (System.Collections.Generic.List<int>)ab.Genes)));
            MutationOperator mutation = new MutationOperator();
            ((AiParameter)mutation.Get_Parameters("MutateAsFixedRate")["MutateRate"]).Value = 0.8;
            Assert.True(Run(mutation, population, "MutateAsFixedRate"));
            Assert.NotEqual(before, string.Join(";", population.NewAntibodies.Select(ab => string.Join(",", (System.Collections.Generic.List<int>)ab.Genes))));
            Assert.All(population.NewAntibodies, ab => Assert.True(Data.IsPermutation(ab, 6)));

            Assert.True(Run(new EvaluationOperator(), population));
            var affinities = population.NewAntibodies.Select(ab => ab.Affinity).ToList();
            // After evaluation, NewAntibodies is ordered from highest to lowest affinity.
            Assert.Equal(affinities.OrderByDescending(a => a), affinities);
            Antibody first = population.NewAntibodies[0];
            // Evaluating the first antibody again returns its stored objective 0, the tour length.
            Assert.Equal(first.ObjectiveValues[0], population.ProblemInfo.EvaluateAb(ref first));
        }

        [Fact]
        public void MutationRatesOfEqualAffinitiesAreTheBestsRate()
        {
            RateRecordingTsp problem = new RateRecordingTsp { CityFile = Data.Tsp(Data.Folder()).CityFile };
            CSPopulation population = Data.Population(problem);
            Run(new SelectionOperator(), population);
            Run(new CloneOperator(), population);
            // Equal affinities give the adaptive mutation no spread to work from.
            population.NewAntibodies.ForEach(ab => ab.Affinity = 1);
            // Two mutation runs over the four clones give 8 recorded rates: four from the default
            // method and four from AdaptiveMutation.
            Assert.True(Run(new MutationOperator(), population));
            Assert.True(Run(new MutationOperator(), population, "AdaptiveMutation"));
            // Generation 0: the adaptive rate is the default one.
            Assert.Equal(Enumerable.Repeat(Math.Exp(-2), 8), problem.Rates);
        }

        [Fact]
        public void CustomStepRunsTheProblemsChosenOperator()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            Run(new SelectionOperator(), population);
            CustomOperator custom = new CustomOperator();
            AiStepInfo step = new AiStepInfo { OperatorType = OperatorType.Custom, OperatorInfo = custom };
            string message = "";
            // A custom step with no chosen operator fails.
            Assert.False(step.Execute(population, ref message));
            // The operator comes from the problem's own CustomOperators list.
            custom.CustomAntibodyOperator = (AiFuntionInfo)population.ProblemInfo.CustomOperators["KOpt"];
            Assert.True(step.Execute(population, ref message));
        }

        [Fact]
        public void ReselectionKeepsTheBestInMemory()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            Antibody best = population.MemoryAntibodies[0].Clone();
            // Adding 1000 to the affinity makes the clone better than every existing antibody; the
            // expected top five are taken from memory and NewAntibodies before reselection.
            best.Affinity += 1000;
            population.NewAntibodies.Add(best);
            var pool = population.MemoryAntibodies.Concat(population.NewAntibodies).Select(ab => ab.Affinity).OrderByDescending(a => a).Take(5).ToList();
            Assert.True(Run(new ReSelectionOperator(), population));
            Assert.Equal(5, population.MemoryAntibodies.Count);
            // Assert.Same requires the clone object itself to move into memory, in first place.
            Assert.Same(best, population.MemoryAntibodies[0]);
            Assert.Equal(pool, population.MemoryAntibodies.Select(ab => ab.Affinity));
            Assert.Single(population.NewAntibodies);
        }

        [Fact]
        public void RegenerationRefillsAndReplacesTheWorstShare()
        {
            CSPopulation population = Data.Population(Data.Tsp(Data.Folder()));
            var old = population.Antibodies.ToList();
            // 10 ordinary antibodies are left.
            population.Antibodies.RemoveRange(10, 5);
            RegenerationOperator regeneration = new RegenerationOperator();
            ((AiParameter)regeneration.Get_Parameters("")["ReplaceRatio"]).Value = 0.2f;
            Assert.True(Run(regeneration, population));
            Assert.Equal(15, population.Antibodies.Count);
            // The refill adds 5 new antibodies to reach 15, and 0.2 × 15 = 3 of the worst are
            // replaced, so 8 are new.
            Assert.Equal(8, population.Antibodies.Count(ab => !old.Contains(ab)));
            // Each new antibody carries one objective value, the TSP's single objective.
            Assert.All(population.Antibodies, ab => Assert.Single(ab.ObjectiveValues));
        }
    }

    /// <summary>A TSP that keeps the mutation rates it is given.</summary>
    public class RateRecordingTsp : CSTSPProblem, IOptimizationProblem
    {
        /// <summary>
        /// Rates are appended in call order.
        /// </summary>
        public readonly List<double> Rates = new List<double>();

        /// <summary>
        /// This member answers interface calls, records the rate and leaves the genes unchanged.
        /// </summary>
        public new bool MutateAb(ref Antibody ab, double rate)
        {
            Rates.Add(rate);
            return true;
        }
    }

    public class SettingsTests
    {
        /// <summary>
        /// Every field gets a non-default value, so that a load which falls back to defaults shows
        /// up as a mismatch.
        /// </summary>
        private static string Save(out string dir)
        {
            dir = Data.Folder();
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(dir));
            settings.PopulationSize = 30;
            settings.MemoryAbRatio = 0.2f;
            ((AiParameter)settings.OperateSteps[0].Parameters["SelectionRatio"]).Value = 0.3f;
            CSTerminateCondition condition = (CSTerminateCondition)settings.TerminateCondition;
            condition.MaxGeneration = 40;
            condition.UseAffinityLimit = true;
            condition.MaxAffinity = 12.345;
            condition.UseTimelimit = true;
            condition.MaxExecuteTime = 90;
            condition.UseStallGeneration = true;
            condition.StallGeneration = 15;
            string file = Path.Combine(dir, "setup.cfg");
            string message = "";
            Assert.True(settings.Save(file, ref message), message);
            return file;
        }

        private static bool Load(string file, out CSAlgorithmSettings settings, out string message)
        {
            settings = new CSAlgorithmSettings();
            message = "";
            return settings.Load(file, "AIS.ZENRATOR", ref message);
        }

        [Fact]
        public void ASetupThatCannotBeWrittenKeepsTheOldFile()
        {
            string file = Save(out string dir);
            string before = File.ReadAllText(file);
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(dir));
            // The added step has only a caption and no operator, so saving fails, and the existing
            // file must stay as it was.
            settings.OperateSteps.Add(new AiStepInfo { Caption = "Mine" });
            string message = "";
            Assert.False(settings.Save(file, ref message));
            Assert.Equal(before, File.ReadAllText(file));
        }

        [Fact]
        public void SavedSetupLoadsBackTheSame()
        {
            string file = Save(out string dir);
            Assert.True(Load(file, out CSAlgorithmSettings settings, out string message), message);
            CSTSPProblem problem = Assert.IsType<CSTSPProblem>(settings.SpatialOptimizationProblem);
            Assert.Equal(Path.Combine(dir, "cities.shp"), problem.CityFile);
            // The steps come back in the same order with the same operator types.
            Assert.Equal(Data.Steps().Select(s => (int)s.OperatorType), settings.OperateSteps.Select(s => (int)s.OperatorType));
            Assert.Equal("ReSelectionOperator", settings.OperateSteps[4].OperatorInfo.Name);
            Assert.Equal(0.3f, ((AiParameter)settings.OperateSteps[0].Parameters["SelectionRatio"]).Value);
            Assert.Equal(30, settings.PopulationSize);
            Assert.Equal(0.2f, settings.MemoryAbRatio);
            CSTerminateCondition condition = (CSTerminateCondition)settings.TerminateCondition;
            // The values are compared boxed, so the types must match too: int 40, double 12.345
            // and int 90.
            Assert.Equal(new object[] { 40, true, 12.345, true, 90, true, 15 }, new object[] { condition.MaxGeneration, condition.UseAffinityLimit,
                condition.MaxAffinity, condition.UseTimelimit, condition.MaxExecuteTime, condition.UseStallGeneration, condition.StallGeneration });
        }

        [Theory]
        [InlineData("missing", "reselection")]
        [InlineData("doubled", "clone")]
        [InlineData("library", "plug-in")]
        [InlineData("root", "not for this algorithm")]
        public void BrokenSetupsAreRefused(string fault, string expected)
        {
            string file = Save(out string dir);
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            // The children of AlgorithmDef are the saved steps in chain order: infos[1] is clone,
            // infos[2] is mutation and infos[4] is reselection.
            XmlElement steps = (XmlElement)doc.SelectSingleNode("//AlgorithmDef");
            XmlElement[] infos = steps.ChildNodes.Cast<XmlElement>().ToArray();
            switch (fault)
            {
                case "missing": steps.RemoveChild(infos[4]); break;
                case "doubled": steps.AppendChild(infos[1].CloneNode(true)); break;
                case "library": infos[2].SetAttribute("Library", "NoSuchLibrary"); break;
                // Every "AIS.ZENRATOR" in the text becomes "GA", and the result goes to other.cfg;
                // setup.cfg is left unchanged.
                case "root": file = Path.Combine(dir, "other.cfg"); File.WriteAllText(file, doc.OuterXml.Replace("AIS.ZENRATOR", "GA")); break;
            }
            if (fault != "root")
            {
                doc.Save(file);
            }
            Assert.False(Load(file, out CSAlgorithmSettings settings, out string message));
            // The message is lower-cased, so only the words have to match.
            Assert.Contains(expected, message.ToLowerInvariant());
        }
    }
}
