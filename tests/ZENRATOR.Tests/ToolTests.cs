/*
 * Tests the clonal-selection tool through its WinForms surfaces: the task tracker's status events,
 * the wizard's checks on a set-up, single wizard pages, and whole runs started from a host that
 * mimics the main window. A modal call such as ShowDialog or StartISOTool blocks the test thread,
 * so the Answer timer is started first and stopped after the call returns. While a modal window is
 * open, the timer handles each new modal window on the UI thread. Private click handlers are
 * reached by reflection, and WaitFor pumps the message loop so background runs can post output.
 */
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
            // The host is built with every part null, and the reset event starts unsignalled, so
            // the first WaitOne(0) shows whether Pause set it.
            ZENRATORTrackCancel tracker = new ZENRATORTrackCancel();
            tracker.Host = new AiHost(null, null, null, null, null, null);
            tracker.ResetEvent = new System.Threading.AutoResetEvent(false);
            List<OnTaskStatusChangedEventArgs> changes = new List<OnTaskStatusChangedEventArgs>();
            // Each raised event is cast to OnTaskStatusChangedEventArgs, so the list keeps both
            // old and new statuses in the order they were raised.
            tracker.TaskStatusChaned += (sender, e) => changes.Add((OnTaskStatusChangedEventArgs)e);
            tracker.Pause();
            Assert.False(tracker.ResetEvent.WaitOne(0));
            tracker.NextStep();
            // WaitOne(0) on an AutoResetEvent consumes the signal, so this check is made only once
            // after NextStep.
            Assert.True(tracker.ResetEvent.WaitOne(0));
            tracker.ModifiyParameter();
            tracker.Cancel();
            // The second Cancel appears nowhere in the expected list, so repeating the current
            // status must raise no event.
            tracker.Cancel();
            Assert.Equal("Pause,NextStep,ModifyParameter,Cancel", string.Join(",", changes.Select(c => c.NewTaskStatus)));
            // The tracker starts in Browse, and the first change reports that as its old status.
            Assert.Equal(TaskStatus.Browse, changes[0].OldTaskStatus);
            tracker.Reset();
            Assert.Equal(TaskStatus.Browse, tracker.TaskStatus);
            // Reset puts the status back to Browse without raising an event, so the count stays at
            // the four changes above.
            Assert.Equal(4, changes.Count);
        }

        [Fact]
        public void WizardRefusesIncompleteSetups()
        {
            string dir = Data.Folder();
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(dir));
            // A blank settings object has no problem, so validation fails on the first check.
            frmClonalSelection wizard = new frmClonalSelection { Settings = new CSAlgorithmSettings() };
            string message = "";
            // The controls are refreshed from Settings before each validation.
            wizard.RefreshControlsState();
            Assert.False(wizard.ValidateConfigure(ref message));
            Assert.Contains("No spatial optimization problem", message);

            wizard.Settings = settings;
            wizard.RefreshControlsState();
            // The message is passed to the assert so a refusal shows its reason.
            Assert.True(wizard.ValidateConfigure(ref message), message);
            // Each pair is a change that breaks the valid set-up and a fragment the refusal
            // message must contain.
            var faults = new List<Tuple<Action, string>>
            {
                Tuple.Create<Action, string>(() => settings.PopulationSize = 9, "too small"),
                Tuple.Create<Action, string>(() => settings.OperateSteps.RemoveAt(5), "steps are not set"),
                Tuple.Create<Action, string>(() => settings.OperateSteps.Add(new AiStepInfo { Caption = "Mine" }), "No operator is set for the step: Mine"),
                Tuple.Create<Action, string>(() => ((ZENRATOR.TSPProblem.CSTSPProblem)settings.SpatialOptimizationProblem).TSPPathFile = "", "saving the tour"),
            };
            foreach (var fault in faults)
            {
                // Population size and a fresh step list from Data.Steps are restored before each
                // fault, so each refusal comes from that fault alone. A fresh list keeps
                // RemoveAt(5) aimed at the sixth step.
                settings.PopulationSize = 20;
                settings.OperateSteps = Data.Steps();
                fault.Item1();
                Assert.False(wizard.ValidateConfigure(ref message));
                // The tour-path fault is never undone, which works only because it is the last
                // entry.
                Assert.Contains(fault.Item2, message);
            }
        }

        [Fact]
        public void PlainSolveAfterARefusedStepByStepStartIsNotStepByStep()
        {
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(Data.Folder()));
            ZENRATOR.TSPProblem.CSTSPProblem problem = (ZENRATOR.TSPProblem.CSTSPProblem)settings.SpatialOptimizationProblem;
            string route = problem.TSPPathFile;
            // With no tour path, the step-by-step start is refused with a modal message box.
            problem.TSPPathFile = "";
            using (frmClonalSelection wizard = new frmClonalSelection { Settings = settings })
            {
                wizard.RefreshControlsState();
                // The timer closes that box; without it, the press below would block.
                Timer timer = Answer(form => form.Close());
                Press(wizard, "btnSolvingByGene_Click");
                // The tour path is restored, so the following OK press is accepted.
                problem.TSPPathFile = route;
                Press(wizard, "btnOK_Click");
                timer.Stop();
                Assert.Equal(DialogResult.OK, wizard.DialogResult);
                // The refused step-by-step press must not leave the step-by-step flag set for the
                // later plain solve.
                Assert.False(wizard.ExecutedByGeneration);
            }
        }

        [Fact]
        public void PopulationPageShowsTheMemorySizeOfALargePopulation()
        {
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(Data.Folder()));
            settings.PopulationSize = 64;
            CSStep4 page = new CSStep4 { AlgorithmSettings = settings };
            // The page is filled from settings with 64 antibodies before the spin box is changed.
            page.RefreshControlState();
            Find<NumericUpDown>(page, "updPopSize").Value = 10000;
            // Raising the population to 10000 must update the memory-size box to 1500.
            Assert.Equal(1500, Find<NumericUpDown>(page, "updMemorySize").Value);
        }

        [Fact]
        public void AddedStepTakesTheFirstCustomOperatorWhenSelected()
        {
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(Data.Folder()));
            AiStepInfo added = new AiStepInfo { Caption = "Mine", Description = "My step", OperatorType = OperatorType.Custom };
            // The custom step goes in at index 1 with no operator, so the page must choose one for
            // it.
            settings.OperateSteps.Insert(1, added);
            using (Form window = new Form())
            {
                CSStep5 page = new CSStep5 { AlgorithmSettings = settings };
                window.Controls.Add(page);
                // The form is shown so the page's controls have handles; the tree's selection
                // events then fire when SelectedNode is set.
                window.Show();
                page.RefreshControlState();
                TreeView steps = Find<TreeView>(page, "lstSteps");
                steps.SelectedNode = steps.Nodes[1];
                Assert.Equal("My step", Find<RichTextBox>(page, "txtStepDes").Text);
                // Selecting the node must give the step a CustomOperator, and the class combo box
                // must show that operator's caption.
                Assert.IsType<ZENRATOR.Operator.CustomOperator>(added.OperatorInfo);
                Assert.Equal(added.OperatorInfo.Caption, Find<ComboBox>(page, "cmbClassName").Text);
            }
        }

        [Fact]
        public void AlgorithmPageFillsTheSixDefaultStepsFromTheOperatorPlugins()
        {
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(Data.Folder()));
            // Emptying the steps makes the page build the default list itself.
            settings.OperateSteps.Clear();
            CSStep5 page = new CSStep5();
            page.AlgorithmSettings = settings;
            page.RefreshControlState();
            // The enums are compared as ints, and both the order and the operator names must
            // match.
            Assert.Equal(new[] { OperatorType.Selection, OperatorType.Cloning, OperatorType.Mutation, OperatorType.Evaluation, OperatorType.ReSelection, OperatorType.PopulationRegeneration }.Cast<int>(),
                settings.OperateSteps.Select(s => (int)s.OperatorType));
            Assert.Equal(new[] { "SelectionOperator", "CloneOperator", "MutationOperator", "EvaluationOperator", "ReSelectionOperator", "RegenerationOperator" },
                settings.OperateSteps.Select(s => s.OperatorInfo.Name));
        }

        // A TSP set-up within the wizard's bounds (at least 64 antibodies and 20 generations), saved as a .cfg.
        private static string SavedSetup(string dir)
        {
            string cfg = Path.Combine(dir, "tsp.cfg");
            string message = "";
            CSAlgorithmSettings settings = Data.Settings(Data.Tsp(dir));
            settings.PopulationSize = 64;
            settings.TerminateCondition.MaxGeneration = 20;
            // Save reports failure through the message, which the assert shows.
            Assert.True(settings.Save(cfg, ref message), message);
            return cfg;
        }

        // The main window's parts in a host, as the program joins them.
        private static AiHost Host(Form window)
        {
            AiSOToolsTree tree = new AiSOToolsTree();
            DotSpatial.Controls.Map map = new DotSpatial.Controls.Map();
            Chart chart = new Chart();
            // The chart area is named "Run Graph", and one empty title is added before the chart
            // goes to the host.
            chart.ChartAreas.Add("Run Graph");
            chart.Titles.Add("");
            RichTextBox output = new RichTextBox();
            ConsoleRichTextBoxWriter writer = new ConsoleRichTextBoxWriter(output);
            ToolStrip strip = new ToolStrip();
            AIProgressBar progress = new AIProgressBar();
            // The progress bar lives inside the tool strip, and the host takes it as its progress
            // bar.
            strip.Items.Add(progress);
            window.Controls.AddRange(new Control[] { tree, map, chart, output, strip });
            // The window is shown before the host is built, so every control has a handle when the
            // run starts.
            window.Show();
            // The same writer is passed in both writer positions.
            AiHost host = new AiHost(map, tree, writer, writer, progress, chart);
            // The tree keeps a link back to the host, so tools started from the tree run in it.
            tree.ToolHost = host;
            return host;
        }

        // Hands each window that opens (a modal wizard or message box) to the answer once, on the UI thread.
        private static Timer Answer(Action<Form> answer)
        {
            Timer timer = new Timer { Interval = 100 };
            // The timer fires every 100 ms while a window stays open. The set keeps each form from
            // being answered twice, because Add returns false for a form already seen.
            HashSet<Form> answered = new HashSet<Form>();
            timer.Tick += (sender, e) =>
            {
                // The matches are copied with ToList before any answer runs, because closing a
                // form changes Application.OpenForms during the loop.
                foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => f.Visible && f.Modal && answered.Add(f)).ToList())
                {
                    answer(form);
                }
            };
            timer.Start();
            return timer;
        }

        private static void LoadAndPress(frmClonalSelection wizard, string cfg, string button)
        {
            string error = "";
            // The .cfg is loaded into the wizard's own settings, and the controls are refreshed
            // before the button handler runs.
            Assert.True(wizard.Settings.Load(cfg, "AIS.ZENRATOR", ref error), error);
            wizard.RefreshControlsState();
            Press(wizard, button);
        }

        private static void Press(frmClonalSelection wizard, string button)
        {
            // The private handler is called with a null sender. A misspelled name makes GetMethod
            // return null, so Invoke fails with a NullReferenceException.
            typeof(frmClonalSelection).GetMethod(button, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(wizard, new object[] { null, EventArgs.Empty });
        }

        private static void WaitFor(Func<bool> done)
        {
            Stopwatch clock = Stopwatch.StartNew();
            // The loop polls every 20 ms for up to 30 seconds and gives up silently, so the
            // asserts after it report a timeout. DoEvents lets the run's updates to the UI get
            // through.
            while (!done() && clock.Elapsed.TotalSeconds < 30)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            // One last DoEvents flushes messages posted just before the condition became true.
            Application.DoEvents();
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            // The search covers nested controls, and Single fails unless exactly one control has
            // the name.
            return (T)parent.Controls.Find(name, true).Single();
        }

        [Fact]
        public void ToolSolvesASetupLoadedInItsWizard()
        {
            string dir = Data.Folder();
            string cfg = SavedSetup(dir);
            using (Form window = new Form())
            {
                AiHost host = Host(window);
                PluginClonalSelection tool = new PluginClonalSelection { Host = host };
                // The wizard is modal: when it opens, load the .cfg into it and press Solve.
                Timer timer = Answer(form => LoadAndPress((frmClonalSelection)form, cfg, "btnOK_Click"));
                // StartISOTool blocks while the modal wizard is open; the timer loads the .cfg and
                // presses Solve inside it.
                Assert.True(tool.StartISOTool(host));
                timer.Stop();

                RichTextBox output = ((ConsoleRichTextBoxWriter)host.ConsoleOutput).TextBox;
                WaitFor(() => output.Text.Contains("finished!"));
                // The saved route shapefile must hold 6 features.
                Assert.Equal(6, new ShapefileDataProvider().Open(Path.Combine(dir, "route.shp")).Features.Count);
                Chart chart = host.GraphControl;
                Assert.Equal(new[] { "Max", "Min", "Mean" }, chart.Series.Select(s => s.Name));
                // Each series has one point per generation, matching the 20-generation limit set
                // in SavedSetup.
                Assert.All(chart.Series, s => Assert.Equal(20, s.Points.Count));
                // The output holds one " | " line per generation, so 20 lines are expected.
                Assert.Equal(20, output.Text.Split('\n').Count(line => line.Contains(" | ")));
                Assert.Equal(2, host.MapControl.Layers.Count);
                Assert.Equal(TaskStatus.Free, host.TrackCancel.TaskStatus);
            }
        }

        [Fact]
        public void RunThatThrowsIsReportedAndFreesTheTool()
        {
            string dir = Data.Folder();
            string cfg = SavedSetup(dir);
            using (Form window = new Form())
            {
                AiHost host = Host(window);
                PluginClonalSelection tool = new PluginClonalSelection { Host = host };
                Timer timer = Answer(form =>
                {
                    LoadAndPress((frmClonalSelection)form, cfg, "btnOK_Click");
                    // The city shapefile is overwritten after Solve is pressed, so the run fails
                    // when it reads it.
                    File.WriteAllText(Path.Combine(dir, "cities.shp"), "not a shapefile");
                });
                Assert.True(tool.StartISOTool(host));
                timer.Stop();

                RichTextBox output = ((ConsoleRichTextBoxWriter)host.ConsoleOutput).TextBox;
                // The test waits until the tool is Free and the progress bar is hidden, since both
                // must be true after a failed run.
                WaitFor(() => host.TrackCancel.TaskStatus == TaskStatus.Free && !host.ProgressBar.Visible);
                Assert.Contains("Execution failed", output.Text);
                Assert.False(host.ProgressBar.Visible);
                Assert.Equal(TaskStatus.Free, host.TrackCancel.TaskStatus);
            }
        }

        [Fact]
        public void TreeRefusesASecondStartUntilTheRunEnds()
        {
            string cfg = SavedSetup(Data.Folder());
            using (Form window = new Form())
            {
                AiHost host = Host(window);
                AiSOToolsTree tree = (AiSOToolsTree)host.SOTools;
                // Tools are loaded from the folder that holds the tool's assembly.
                tree.SOToolsDir = Path.GetDirectoryName(typeof(PluginClonalSelection).Assembly.Location);
                tree.LoadSOTools();
                // The category is selected; the double-click is on the tool's row.
                tree.SelectedNode = tree.Nodes[0];
                TreeNode toolNode = tree.Nodes[0].Nodes[0];
                // OnMouseDoubleClick is protected, so it is invoked by reflection with a point 2
                // pixels inside the tool node's bounds.
                MethodInfo doubleClick = typeof(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance);
                MouseEventArgs onTool = new MouseEventArgs(MouseButtons.Left, 2, toolNode.Bounds.X + 2, toolNode.Bounds.Y + 2, 0);
                List<string> opened = new List<string>();
                // The first wizard solves step by step; any later window is recorded and closed.
                Timer timer = Answer(form =>
                {
                    opened.Add(form is frmClonalSelection ? "wizard" : form.Text);
                    // Only the first window is the wizard, and it starts a step-by-step run; the
                    // window from the second start is logged by its caption and closed.
                    if (opened.Count == 1)
                        LoadAndPress((frmClonalSelection)form, cfg, "btnSolvingByGene_Click");
                    else
                        form.Close();
                });
                doubleClick.Invoke(tree, new object[] { onTool });
                RichTextBox output = ((ConsoleRichTextBoxWriter)host.ConsoleOutput).TextBox;
                // The first " | " line shows the run is under way before the second start is
                // tried.
                WaitFor(() => output.Text.Contains(" | "));
                doubleClick.Invoke(tree, new object[] { onTool });
                // While the run lasts, a second start opens a window captioned "Wait" instead of a
                // new wizard.
                Assert.Equal(new[] { "wizard", "Wait" }, opened);

                host.TrackCancel.Cancel();
                WaitFor(() => output.Text.Contains("canceled"));
                // The third start must open a wizard, so this pause lets the run end after the
                // cancel message is written.
                System.Threading.Thread.Sleep(500);
                doubleClick.Invoke(tree, new object[] { onTool });
                timer.Stop();
                Assert.Equal(new[] { "wizard", "Wait", "wizard" }, opened);
            }
        }

        [Fact]
        public void WizardShowsTheSetupsProblemAndLoadReturnsToTheFirstPage()
        {
            string cfg = SavedSetup(Data.Folder());
            CSAlgorithmSettings settings = new CSAlgorithmSettings();
            string message = "";
            Assert.True(settings.Load(cfg, "AIS.ZENRATOR", ref message), message);
            using (frmClonalSelection wizard = new frmClonalSelection { Settings = settings })
            {
                wizard.Show();
                Assert.Equal(settings.SpatialOptimizationProblem.Caption, Find<ComboBox>(wizard, "cmbProblem").Text);

                // Click the last tab, then Load... the .cfg through the file dialog.
                AI.Core.Controls.Slider slider = Find<AI.Core.Controls.Slider>(wizard, "slider1");
                // A click at y = 6 × TabHeight + 5 lands in the seventh tab, index 6, which is
                // taken as the last one.
                typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(slider,
                    new object[] { new MouseEventArgs(MouseButtons.Left, 1, 5, 6 * slider.TabHeight + 5, 0) });
                // The problem combo box is gone once another page is showing.
                Assert.Empty(wizard.Controls.Find("cmbProblem", true));
                Timer timer = Answer(form =>
                {
                    // The last plain ComboBox (derived types excluded) is taken as the file-name
                    // box; if none is found, the button is clicked anyway.
                    ComboBox fileName = form.Controls.OfType<ComboBox>().LastOrDefault(c => c.GetType() == typeof(ComboBox));
                    if (fileName != null)
                        fileName.Text = cfg;
                    form.Controls.OfType<Button>().First(b => b.Text == "Open" || b.Text == "OK").PerformClick();
                });
                Find<Button>(wizard, "btnLoadConfig").PerformClick();
                timer.Stop();
                Assert.Equal(settings.SpatialOptimizationProblem.Caption, Find<ComboBox>(wizard, "cmbProblem").Text);
                // After loading, the wizard is back on the first page, whose name matches the
                // first tab.
                Assert.Equal(slider.Tabs[0], Find<Label>(wizard, "lblCurStepName").Text);
            }
        }
    }
}
