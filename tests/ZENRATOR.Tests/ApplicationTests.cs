/*
 * Tests drive CSApplication end to end on the six-city TSP from Data. App saves a set-up to
 * tsp.cfg and loads it back, as the wizard does. It wires the shared tracker into an AiHost and
 * records every OnIterationCompleted event in m_Events. Run chains Initialize and Execute, and the
 * tests compare the recorded generation numbers and maxima against stop rules, a maximum raised
 * mid-run, cancellation and single-stepping. The last two classes check a two-objective problem:
 * TwoObjectiveTsp adds the position of city 0 as a second objective, and its weight-based
 * processor is saved and loaded with the set-up.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using AI.Core;
using DotSpatial.Data;
using Xunit;
using ZENRATOR.Lib;
using ZENRATOR.Operator;
using ZENRATOR.Tool;
using ZENRATOR.TSPProblem;
using TaskStatus = AI.Core.TaskStatus;

namespace ZENRATOR.Tests
{
    public class ApplicationTests
    {
        /// <summary>
        /// xUnit makes a new instance of the test class for each test, so each test writes its
        /// shapefiles and tsp.cfg into a fresh temp folder.
        /// </summary>
        private readonly string m_Dir = Data.Folder();
        /// <summary>
        /// The same tracker serves App's host and the tests, which cancel, step or continue the run
        /// through it.
        /// </summary>
        private readonly ZENRATORTrackCancel m_Tracker = new ZENRATORTrackCancel();
        /// <summary>
        /// Filled in event order by the handler App attaches; the tests compare its CurGeneration
        /// and MaxGeneration sequences.
        /// </summary>
        private readonly List<OnZENRATORIterationCompletedEventArgs> m_Events = new List<OnZENRATORIterationCompletedEventArgs>();

        // A TSP set-up saved by CSAlgorithmSettings and loaded back from its .cfg, as the wizard does.
        private CSApplication App(Action<CSTerminateCondition> stopRule = null)
        {
            // Data.Settings gives 20 antibodies, the six-step operator chain and MaxGeneration 5,
            // so an unmodified run has five generations.
            CSAlgorithmSettings saved = Data.Settings(Data.Tsp(m_Dir));
            if (stopRule != null)
            {
                // The stop rule changes the condition before saving, so what the run sees is
                // whatever survived the save and load.
                stopRule((CSTerminateCondition)saved.TerminateCondition);
            }
            string file = Path.Combine(m_Dir, "tsp.cfg");
            string message = "";
            saved.Save(file, ref message);
            CSAlgorithmSettings settings = new CSAlgorithmSettings();
            // Passing "AIS.ZENRATOR" matters: BrokenSetupsAreRefused shows that a file naming
            // another algorithm in that place is refused.
            Assert.True(settings.Load(file, "AIS.ZENRATOR", ref message), message);
            // Every constructor argument is null; only TrackCancel is set on the host below.
            AiHost host = new AiHost(null, null, null, null, null, null);
            host.TrackCancel = m_Tracker;
            m_Tracker.Host = host;
            // Running lets Execute go straight through; ByGenerationWaitsForNextStep switches to
            // Executing to pause after each generation.
            m_Tracker.TaskStatus = TaskStatus.Running;
            CSApplication app = new CSApplication(host);
            app.AlgorithmSettings = settings;
            // Handlers run in the order they were added, so this one records each event before any
            // handler a test adds later.
            app.OnIterationCompleted += (sender, e) => m_Events.Add(e);
            return app;
        }

        /// <summary>
        /// The &amp;&amp; means Execute is not called when Initialize fails, and message then holds
        /// Initialize's text.
        /// </summary>
        private bool Run(CSApplication app, out string message)
        {
            message = "";
            return app.Initialize(ref message) && app.Execute(ref message);
        }

        [Fact]
        public void InitializeRefusesAMissingCityFileWithTheProblemsMessage()
        {
            CSApplication app = App();
            // The city file is deleted after the set-up has loaded, so the failure has to come
            // from Initialize and not from Load.
            File.Delete(Path.Combine(m_Dir, "cities.shp"));
            string message = "";
            Assert.False(app.Initialize(ref message));
            Assert.Contains("does not exist", message);
        }

        [Fact]
        public void ExecuteRaisesOneEventPerGenerationUpToTheMaximumThenWritesTheRoute()
        {
            CSApplication app = App();
            Assert.True(Run(app, out string message), message);
            // MaxGeneration 5 gives exactly one event for each generation from 1 to 5.
            Assert.Equal(new[] { 1, 2, 3, 4, 5 }, m_Events.Select(e => e.CurGeneration));
            // Assert.Same checks that the events pass the population's own statistic objects, not
            // copies of them.
            Assert.All(m_Events, e => Assert.Same(app.Population.AffinityStatistic, e.AffinityStatistics));
            Assert.Same(app.Population.ObjectiveStatistic, m_Events[4].ObjectiveValueStatistics);
            Assert.Equal(5, m_Events[4].MaxGeneration);
            Assert.True(app.WriteOptimalResult(ref message));
            // Six cities make a closed tour of six segments, one feature each.
            Assert.Equal(6, new ShapefileDataProvider().Open(Path.Combine(m_Dir, "route.shp")).Features.Count);
            Assert.True(app.Exit(ref message));
            Assert.Null(app.Population);
        }

        [Fact]
        public void ExecuteEndsEarlyOnEachStopRule()
        {
            // Each rule is paired by position with the generations it should allow. An affinity
            // limit of 1 stops after generation 1. With a stall count of 3 and a tolerance of
            // 10000, every change counts as a stall: generation 1 sets the baseline, and
            // generations 2, 3 and 4 bring the count to 3. A time limit of 0 stops after the first
            // generation.
            var rules = new List<Action<CSTerminateCondition>>
            {
                c => { c.UseAffinityLimit = true; c.MaxAffinity = 1; },
                c => { c.MaxGeneration = 50; c.UseStallGeneration = true; c.StallGeneration = 3; c.AffinityTolerance = 10000; },
                c => { c.MaxGeneration = 50; c.UseTimelimit = true; c.MaxExecuteTime = 0; },
            };
            foreach (int[] expected in new[] { new[] { 1 }, new[] { 1, 2, 3, 4 }, new[] { 1 } })
            {
                m_Events.Clear();
                // Every call to App overwrites tsp.cfg in the same folder; rules[0] is used and
                // then removed, so the next pass takes the next rule.
                Assert.True(Run(App(rules[0]), out string message), message);
                rules.RemoveAt(0);
                Assert.Equal(expected, m_Events.Select(e => e.CurGeneration));
            }
        }

        [Fact]
        public void EventsCarryAMaximumRaisedDuringTheRun()
        {
            CSApplication app = App();
            // This handler runs after the recording one, so event 2 still shows 5. Raising the
            // maximum through AlgorithmSettings during the run lets generations 3 to 8 run and
            // report 8.
            app.OnIterationCompleted += (sender, e) => { if (e.CurGeneration == 2) app.AlgorithmSettings.TerminateCondition.MaxGeneration = 8; };
            Assert.True(Run(app, out string message), message);
            Assert.Equal(new[] { 5, 5, 8, 8, 8, 8, 8, 8 }, m_Events.Select(e => e.MaxGeneration));
        }

        [Fact]
        public void CancelEndsTheRunWithAMessage()
        {
            CSApplication app = App();
            // Cancelling inside generation 2's handler means no third event is raised, Run returns
            // false and the message has to mention the cancellation.
            app.OnIterationCompleted += (sender, e) => { if (e.CurGeneration == 2) m_Tracker.Cancel(); };
            Assert.False(Run(app, out string message));
            Assert.Equal(2, m_Events.Count);
            Assert.Contains("canceled", message);
        }

        [Fact]
        public void ByGenerationWaitsForNextStep()
        {
            CSApplication app = App();
            // In Executing mode the test expects Execute to pause after each generation until
            // NextStep or Continue.
            m_Tracker.TaskStatus = TaskStatus.Executing;
            string message = "";
            Assert.True(app.Initialize(ref message));
            bool done = false;
            // Execute blocks between steps, so it runs on its own thread; done and message are
            // read only after Join.
            Thread run = new Thread(() => done = app.Execute(ref message));
            run.Start();
            // The half-second sleeps only give the worker time to reach its pause, so both checks
            // depend on timing.
            Thread.Sleep(500);
            Assert.Single(m_Events);
            m_Tracker.NextStep();
            Thread.Sleep(500);
            Assert.Equal(2, m_Events.Count);
            // NextStep allows one more generation and leaves the status Executing; Continue then
            // lets the rest of the generations run.
            Assert.Equal(TaskStatus.Executing, m_Tracker.TaskStatus);
            m_Tracker.Continue();
            // The wait is capped at 10 seconds; the thread must both finish and return true.
            Assert.True(run.Join(10000) && done, message);
            Assert.Equal(5, m_Events.Count);
        }

        [Fact]
        public void TwoObjectivesGetTheirAffinitiesFromTheWeightBasedProcessor()
        {
            // Only the city file is copied; no tour file is set for this problem.
            TwoObjectiveTsp problem = new TwoObjectiveTsp { CityFile = Data.Tsp(m_Dir).CityFile };
            WeightBasedProcessor processor = new WeightBasedProcessor();
            processor.InitialParameters(problem);
            problem.MultiObjectiveProcessor = processor;
            // The null host means this run has no tracker, and the settings are used directly
            // without a save and load.
            CSApplication app = new CSApplication(null);
            app.AlgorithmSettings = Data.Settings(problem);
            Assert.True(Run(app, out string message), message);
            // Two weights of 0.05: every affinity lies in 0..0.1, not on the route length's scale.
            Assert.All(app.Population.MemoryAntibodies.Concat(app.Population.Antibodies), ab => Assert.InRange(ab.Affinity, 0, 0.1000001));
            // One objective statistic per entry in TwoObjectiveTsp's objective list.
            Assert.Equal(2, app.Population.ObjectiveStatistic.Count);
        }
    }

    public class MultiObjectiveSettingsTests
    {
        [Fact]
        public void SavedProcessorAndWeightsLoadBackWithTheProblem()
        {
            string dir = Data.Folder();
            CSTSPProblem tsp = Data.Tsp(dir);
            TwoObjectiveTsp problem = new TwoObjectiveTsp { CityFile = tsp.CityFile, TSPPathFile = tsp.TSPPathFile };
            WeightBasedProcessor processor = new WeightBasedProcessor();
            processor.InitialParameters(problem);
            // Only FirstCityPosition's weight is changed; RouteLength keeps its 0.05, which is the
            // first value expected at the end.
            processor.MethodName = "DefaultMO";
            ((AiParameter)processor.Get_Parameters("DefaultMO")["FirstCityPosition"]).Value = 0.7;
            problem.MultiObjectiveProcessor = processor;
            string file = Path.Combine(dir, "mo.cfg");
            string message = "";
            Assert.True(Data.Settings(problem).Save(file, ref message), message);

            // ProblemFolder is the test assembly's directory with a trailing separator, so the
            // plug-in named by LibraryName, "ZENRATOR.Tests", can be found there.
            CSAlgorithmSettings settings = new CSAlgorithmSettings { ProblemFolder = Path.GetDirectoryName(GetType().Assembly.Location) + Path.DirectorySeparatorChar };
            Assert.True(settings.Load(file, "AIS.ZENRATOR", ref message), message);
            // Assert.IsType returns the object cast to TwoObjectiveTsp, so the processor can be
            // read from it directly.
            AiMOProcessor loaded = Assert.IsType<TwoObjectiveTsp>(settings.SpatialOptimizationProblem).MultiObjectiveProcessor;
            Assert.IsType<WeightBasedProcessor>(loaded);
            Assert.Equal("DefaultMO", loaded.MethodName);
            Assert.Equal(new object[] { 0.05, 0.7 }, new[] { "RouteLength", "FirstCityPosition" }.Select(name => ((AiParameter)loaded.Get_Parameters("DefaultMO")[name]).Value));
        }
    }

    /// <summary>A user's problem with a second objective: the position of city 0 in the tour, larger is better.</summary>
    public class TwoObjectiveTsp : CSTSPProblem, IOptimizationProblem
    {
        /// <summary>
        /// Index 0 is the route length, a cost; index 1 is the first-city position, which is not a
        /// cost. EvaluateAb fills index 1.
        /// </summary>
        private readonly List<ObjectiveInfo> m_Objectives = new List<ObjectiveInfo>
        {
            new ObjectiveInfo { Name = "RouteLength", Caption = "Route Length", IsCostObjecitve = true },
            new ObjectiveInfo { Name = "FirstCityPosition", Caption = "First City Position", IsCostObjecitve = false },
        };

        /// <summary>
        /// Because the class lists IOptimizationProblem again, calls made through that interface
        /// reach these `new` members, while calls through a CSTSPProblem reference still reach the
        /// base members.
        /// </summary>
        public new List<ObjectiveInfo> Objectives
        {
            get { return m_Objectives; }
        }

        public new AiMOProcessor MultiObjectiveProcessor { get; set; }

        // Loaded back from the tests' own assembly, as a user's plug-in from Problems/.
        public new string LibraryName
        {
            get { return "ZENRATOR.Tests"; }
        }

        public new string ClassName
        {
            get { return "TwoObjectiveTsp"; }
        }

        /// <summary>
        /// The base call computes the tour length. Objective 1 is then set to the index of city 0
        /// in the genes: for genes 3, 0, 1, 2, 4, 5 it is 1. The length is returned unchanged.
        /// </summary>
        public new double EvaluateAb(ref Antibody ab)
        {
            double length = base.EvaluateAb(ref ab);
            ab.SetObjectiveValue(1, ((List<int>)ab.Genes).IndexOf(0));
            return length;
        }
    }
}
