using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using AI.Core;
using DotSpatial.Data;
using Xunit;
using ZENRATOR.Lib;
using ZENRATOR.Tool;
using ZENRATOR.Tool.Steps;
using TaskStatus = AI.Core.TaskStatus;

namespace ZENRATOR.Tests
{
    public class ToolTests
    {
        [Fact]
        public void TrackerChangesStatusAndReportsEachChange()
        {
            ZENRATORTrackCancel tracker = new ZENRATORTrackCancel();
            tracker.Host = new AiHost(null, null, null, null, null, null);
            tracker.ResetEvent = new System.Threading.AutoResetEvent(false);
            List<OnTaskStatusChangedEventArgs> changes = new List<OnTaskStatusChangedEventArgs>();
            tracker.TaskStatusChaned += (sender, e) => changes.Add((OnTaskStatusChangedEventArgs)e);
            tracker.Pause();
            Assert.False(tracker.ResetEvent.WaitOne(0));
            tracker.NextStep();
            Assert.True(tracker.ResetEvent.WaitOne(0));
            tracker.ModifiyParameter();
            tracker.Cancel();
            tracker.Cancel();
            Assert.Equal("Pause,NextStep,ModifyParameter,Cancel", string.Join(",", changes.Select(c => c.NewTaskStatus)));
            Assert.Equal(TaskStatus.Browse, changes[0].OldTaskStatus);
            tracker.Reset();
            Assert.Equal(TaskStatus.Browse, tracker.TaskStatus);
            Assert.Equal(4, changes.Count);
        }

        [Fact]
        public void WizardRefusesIncompleteSetups()
        {
            string dir = Data.Folder();
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(dir));
            frmClonalSelection wizard = new frmClonalSelection { Settings = new CSAlgorithmSettings() };
            string message = "";
            wizard.RefreshControlsState();
            Assert.False(wizard.ValidateConfigure(ref message));
            Assert.Contains("No spatial optimization problem", message);

            wizard.Settings = settings;
            wizard.RefreshControlsState();
            Assert.True(wizard.ValidateConfigure(ref message), message);
            var faults = new List<Tuple<Action, string>>
            {
                Tuple.Create<Action, string>(() => settings.PopulationSize = 9, "too small"),
                Tuple.Create<Action, string>(() => settings.OperateSteps.RemoveAt(5), "steps are not set"),
                Tuple.Create<Action, string>(() => settings.OperateSteps.Add(new AiStepInfo { Caption = "Mine" }), "No operator is set for the step: Mine"),
                Tuple.Create<Action, string>(() => ((ZENRATOR.TSPProblem.CSTSPProblem)settings.SpatialOptimizationProblem).TSPPathFile = "", "saving the tour"),
            };
            foreach (var fault in faults)
            {
                settings.PopulationSize = 20;
                settings.OperateSteps = Data.Steps();
                fault.Item1();
                Assert.False(wizard.ValidateConfigure(ref message));
                Assert.Contains(fault.Item2, message);
            }
        }

        [Fact]
        public void AlgorithmPageFillsTheSixDefaultStepsFromTheOperatorPlugins()
        {
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(Data.Folder()));
            settings.OperateSteps.Clear();
            CSStep5 page = new CSStep5();
            page.AlgorithmSettings = settings;
            page.RefreshControlState();
            Assert.Equal(new[] { OperatorType.Selection, OperatorType.Cloning, OperatorType.Mutation, OperatorType.Evaluation, OperatorType.ReSelection, OperatorType.PopulationRegeneration }.Cast<int>(),
                settings.OperateSteps.Select(s => (int)s.OperatorType));
            Assert.Equal(new[] { "SelectionOperator", "CloneOperator", "MutationOperator", "EvaluationOperator", "ReSelectionOperator", "RegenerationOperator" },
                settings.OperateSteps.Select(s => s.OperatorInfo.Name));
        }

        [Fact]
        public void ToolSolvesASetupLoadedInItsWizard()
        {
            string dir = Data.Folder();
            string cfg = Path.Combine(dir, "tsp.cfg");
            string message = "";
            // Within the wizard's bounds: at least 64 antibodies and 20 generations.
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(dir));
            settings.PopulationSize = 64;
            settings.TerminateCondition.MaxGeneration = 20;
            Assert.True(settings.Save(cfg, ref message), message);

            using (Form window = new Form())
            {
                AiSOToolsTree tree = new AiSOToolsTree();
                DotSpatial.Controls.Map map = new DotSpatial.Controls.Map();
                Chart chart = new Chart();
                chart.ChartAreas.Add("Run Graph");
                chart.Titles.Add("");
                RichTextBox output = new RichTextBox();
                ConsoleRichTextBoxWriter writer = new ConsoleRichTextBoxWriter(output);
                ToolStrip strip = new ToolStrip();
                AIProgressBar progress = new AIProgressBar();
                strip.Items.Add(progress);
                window.Controls.AddRange(new Control[] { tree, map, chart, output, strip });
                window.Show();
                AiHost host = new AiHost(map, tree, writer, writer, progress, chart);
                PluginClonalSelection tool = new PluginClonalSelection { Host = host };

                // The wizard is modal: when it opens, load the .cfg into it and press Solve.
                Timer timer = new Timer { Interval = 100 };
                timer.Tick += (sender, e) =>
                {
                    frmClonalSelection wizard = Application.OpenForms.OfType<frmClonalSelection>().FirstOrDefault();
                    if (wizard == null || !wizard.Visible) return;
                    timer.Stop();
                    string error = "";
                    Assert.True(wizard.Settings.Load(cfg, "AIS.ZENRATOR", ref error), error);
                    wizard.RefreshControlsState();
                    typeof(frmClonalSelection).GetMethod("btnOK_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(wizard, new object[] { null, EventArgs.Empty });
                };
                timer.Start();
                Assert.True(tool.StartISOTool(host));

                Stopwatch clock = Stopwatch.StartNew();
                while (!output.Text.Contains("finished!") && clock.Elapsed.TotalSeconds < 30)
                {
                    Application.DoEvents();
                    System.Threading.Thread.Sleep(20);
                }
                Application.DoEvents();
                Assert.Equal(6, new ShapefileDataProvider().Open(Path.Combine(dir, "route.shp")).Features.Count);
                Assert.Equal(new[] { "Max", "Min", "Mean" }, chart.Series.Select(s => s.Name));
                Assert.All(chart.Series, s => Assert.Equal(20, s.Points.Count));
                Assert.Equal(20, output.Text.Split('\n').Count(line => line.Contains(" | ")));
                Assert.Equal(2, map.Layers.Count);
                Assert.Equal(TaskStatus.Free, host.TrackCancel.TaskStatus);
            }
        }
    }
}
