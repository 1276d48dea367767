/*
 * Runs a clonal selection optimisation as a host tool plugin. InitializeTool prepares folders
 * beside the assembly. StartISOTool shows the settings dialog and, on OK, resets the host's chart,
 * map and log, writes a column header and queues StartTask on the thread pool. StartTask drives a
 * CSApplication through initialize, execute, write result, map refresh and exit, while the shared
 * ZENRATORTrackCancel carries the task status. Each completed iteration raises an event whose
 * handler moves progress, chart points and a statistics row onto the UI thread; the one settings
 * object fixes the objective columns in both header and rows.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using AI.Core;
using System.Windows.Forms.DataVisualization.Charting;
using System.IO;
using System.Reflection;
using ZENRATOR.Lib;
using ZENRATOR.Tool.Properties;
using TaskStatus = AI.Core.TaskStatus;

namespace ZENRATOR.Tool
{
    public class PluginClonalSelection : ISOTool
    {
        string        m_Name			= "ClonalSelectionAlgorithm";
        string        m_Caption			= TextString.ClonalSelectionAlgorithm;
        string        m_Company		= "Example Institute";
        string        m_Author			= "Example Author";
        string        m_Version		= "0.12.06.001";
        string        m_Category = "";
        string        m_SubCategory = "";
        string        m_AlgorithmName = "";

        object        m_Tag				= null;
        AiHost        m_Host			= null;
        TaskStatus    m_TaskStatus		= TaskStatus.Free;
        /// <summary>
        /// Created unsignalled and handed to the tracker at the start of every run, so the tracker
        /// and this plugin share one event object.
        /// </summary>
        AutoResetEvent m_ResetEvent = new AutoResetEvent(false);
        /// <summary>
        /// Single tracker for the plugin's lifetime, installed on the host in StartISOTool, so the
        /// host and the worker thread read and write the same TaskStatus.
        /// </summary>
        ZENRATORTrackCancel m_TrackCancel = new ZENRATORTrackCancel();

        frmClonalSelection m_PluginMainfrm        = null;
        CSAlgorithmSettings m_Settings = null;
        string m_PluginDir = "";
        string m_ProblemPluginsDir = "";

        /// <summary>
        /// Chart series references; StartISOTool nulls them and ShowGraph recreates them on the
        /// first iteration of the next run.
        /// </summary>
        Series m_MaxAffLine = null;
        Series m_MinAffLine = null;
        Series m_MeanAffLine = null;
        Series m_StdDevAffLine = null;

        #region Public Memberss

        public string Name
        {
            get { return TextString.AlgorithmName; }
        }

        public string Caption
        {
            get {return TextString.AlgorithmCaption; }
        }

        public string Identifier
        {
            get {return "AIS.ZENRATOR"; }
        }

        public string AlgorithmName
        {
            get { return this.m_AlgorithmName; }
            set { this.m_AlgorithmName = value; }
        }

        public string Category
        {
            get { return this.m_Category; }
        }

        public string SubCategory
        {
            get { return this.m_SubCategory; }
        }

        public string Company
        {
            get { return m_Company; }
        }

        public string Author
        {
            get { return m_Author;}
        }

        public string Version
        {
            get { return m_Version; }
        }

        public string ProblemPluginsDir
        {
            get { return this.m_ProblemPluginsDir; }
        }

        public string Description
        {
            get
            {
                return TextString.AlgorithmDescription;
            }
        }

        public object Tag
        {
            get { return this.m_Tag; }
            set { this.m_Tag = value; }
        }

        public AiHost Host
        {
            get { return this.m_Host; }
            set { this.m_Host = value; }
        }

        /// <summary>
        /// Returns a new empty list on each call, so callers get no steps and cannot change shared
        /// state through it.
        /// </summary>
        public List<AiStepInfo> AlgorithmSteps
        {
            get
            {
                return new List<AiStepInfo>();
            }
        }

        /// <summary>
        /// Falls back to null when loading the embedded image resource throws, so the host must
        /// tolerate a missing icon.
        /// </summary>
        public System.Drawing.Image Icon
        {
            get
            {
                try
                {
                    return Resources.ZENRATOR;
                }
                catch
                {
                    return null;
                }
            }
        }

        #endregion

        #region Start/Stop A GA Optimization Algorithm
        /// <summary>
        /// Returns true both when the user cancels the dialog and once the run is queued, so true
        /// means only that no setup step threw, not that optimisation finished. Any setup
        /// exception, including a failed cast of ConsoleOutput, shows a message box and returns
        /// false.
        /// </summary>
        public bool StartISOTool(AiHost nHost)
        {
            try
            {
                this.m_Host = nHost;
                // The tracker is wired to the host and its progress bar before the dialog opens,
                // so cancel tracking is in place even if the dialog itself reads the host.
                nHost.TrackCancel = this.m_TrackCancel;
                this.m_TrackCancel.Host = this.m_Host;
                this.m_TrackCancel.Progressor = this.m_Host.ProgressBar;

                // Fresh settings and dialog each start; the dialog fills m_Settings, which
                // StartTask and Output later read.
                m_Settings = new CSAlgorithmSettings();
                m_PluginMainfrm = new frmClonalSelection();
                m_PluginMainfrm.Settings = this.m_Settings;
                m_PluginMainfrm.Host = this.m_Host;

                //Show The GUI
                System.Windows.Forms.DialogResult res = m_PluginMainfrm.ShowDialog();
                if (res != System.Windows.Forms.DialogResult.OK)
                {
                    return true;
                }

                // Clearing the series removes old runs' lines; nulling the fields is required too,
                // otherwise ShowGraph would add points to series no longer in the chart.
                m_Host.GraphControl.Series.Clear();
                m_MaxAffLine = null;
                m_MeanAffLine = null;
                m_MinAffLine = null;
                m_StdDevAffLine = null;
                m_Host.GraphControl.Update();

                m_Host.MapControl.ClearLayers();


                // Read before the run is queued because the dialog may be disposed by DestroyTool
                // while the worker runs.
                bool bIsGeneration = m_PluginMainfrm.ExecutedByGeneration;

                //Write the output Log
                System.Console.SetOut(m_Host.ConsoleLog);
                ConsoleRichTextBoxWriter writer = (ConsoleRichTextBoxWriter)this.m_Host.ConsoleOutput;

                writer.TextBox.AppendText("/********************************************** Output **********************************************/\n");
                writer.TextBox.AppendText("/******************************************* " +
                    System.DateTime.Now.ToLongTimeString() + " *******************************************/\n");

                // Header columns; with two objectives captioned A and B it becomes
                // "Generation,Affinity|Maximum ,Minimum,Mean,StdDev|,A|Maximum
                // ,Minimum,Mean,StdDev|,B|Maximum ,Minimum,Mean,StdDev|" plus a newline, matching
                // the blocks Output writes per objective.
                string sOut = "Generation,Affinity|Maximum ,Minimum,Mean,StdDev|";

                for (int i = 0; i < this.m_Settings.SpatialOptimizationProblem.Objectives.Count; i++)
                {
                    sOut += ",";
                    sOut += this.m_Settings.SpatialOptimizationProblem.Objectives[i].Caption;
                    sOut += "|Maximum ,Minimum,Mean,StdDev|";
                }

                sOut += "\n";
                writer.TextBox.AppendText(sOut);

                //Set the Progress Bar
                if (this.m_Host != null && this.m_Host.ProgressBar != null)
                {
                    this.m_Host.ProgressBar.Visible = true;
                    // Progress is a percentage, matching the CurGeneration * 100 / MaxGeneration
                    // value PerformStep sets.
                    this.m_Host.ProgressBar.MaxValue = 100;
                    this.m_Host.ProgressBar.Value = 0;
                }

                try
                {
                    // The run is a thread-pool work item, so the tool tree sees a busy worker
                    // and refuses a second start until it ends.
                    // The run mode is passed as a boxed bool and cast back in StartTask.
                    ThreadPool.QueueUserWorkItem(new WaitCallback(StartTask), bIsGeneration);
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message);
                }

                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(TextString.LoadToolErr + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Disposes the dialog from the last start if it is still alive; a second call finds null
        /// and just returns true.
        /// </summary>
        public bool DestroyTool()
        {
            try
            {
                if (this.m_PluginMainfrm != null && this.m_PluginMainfrm.IsDisposed == false)
                {
                    this.m_PluginMainfrm.Dispose();
                    this.m_PluginMainfrm = null;
                }

                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(TextString.LoadToolErr + ex.Message);
                return false;
            }
        }

        public bool InitializeTool()
        {
            try
            {
                // Both the plugin and problem directories resolve to the folder holding this
                // assembly, and the Operators and Problems subfolders are created there if absent.
                this.m_PluginDir = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                this.m_ProblemPluginsDir = this.m_PluginDir;

                if (!Directory.Exists(this.m_PluginDir + "\\Operators"))
                {
                    Directory.CreateDirectory(this.m_PluginDir + "\\Operators");
                }

                if (!Directory.Exists(this.m_PluginDir + "\\Problems"))
                {
                    Directory.CreateDirectory(this.m_PluginDir + "\\Problems");
                }

                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(TextString.LoadToolErr + ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Thread body for one optimisation run. The steps go initialize, execute, write the
        /// optimal result, refresh the map, then exit. If any step fails, Exit is still called
        /// before the method returns early; an exception is written to the output. Either way the
        /// progress bar is hidden and the tracker set free.
        /// </summary>
        private void StartTask(object nByGeneration)
        {
            try
            {
                // Pool threads do not take the UI culture, so it is copied here to make time
                // strings and resource texts match the main window.
                Thread.CurrentThread.CurrentCulture = System.Windows.Forms.Application.CurrentCulture;
                Thread.CurrentThread.CurrentUICulture = System.Windows.Forms.Application.CurrentCulture;
                System.Console.WriteLine(System.Windows.Forms.Application.CurrentCulture.DisplayName);
                System.Console.WriteLine(System.Threading.Thread.CurrentThread.CurrentCulture.DisplayName);

                this.m_TaskStatus = TaskStatus.Free;
                this.m_TrackCancel.TaskStatus = this.m_TaskStatus;
                this.m_TrackCancel.ResetEvent = this.m_ResetEvent;

                string sMessage = "";

                // Built per run with the host, so no application state carries over between runs.
                CSApplication nApp = new CSApplication(this.m_Host);
                bool bIsGeneration = false;

                try
                {
                    // The argument is the run mode queued by StartISOTool. If the cast fails, the
                    // run falls back to non-generation mode, which is Running.
                    bIsGeneration = (bool)nByGeneration;
                }
                catch
                {
                }


                // The run mode picks the status the host sees: Executing for generation-driven
                // runs, Running otherwise.
                if (bIsGeneration == true)
                {
                    this.m_TrackCancel.TaskStatus = TaskStatus.Executing;
                }
                else
                {
                    this.m_TrackCancel.TaskStatus = TaskStatus.Running;
                }


                // Handlers are attached before Initialize, so iterations raised during any stage
                // reach the UI.
                nApp.OnIterationCompleted +=
                    nApp_OnIterationCompleted;
                nApp.OnModifyParameters += nApp_OnModifyParameters;

                nApp.AlgorithmSettings = this.m_Settings;

                String sOut = System.DateTime.Now.ToLongTimeString() + " " + TextString.Initializing + "...";
                System.Console.WriteLine(sOut);

                // Each stage reports its reason through sMessage; on failure the run logs, calls
                // Exit and returns, and the finally block still hides the bar and frees the
                // tracker.
                bool bInitialize = nApp.Initialize(ref sMessage);

                if (!bInitialize)
                {
                    sOut = System.DateTime.Now.ToLongTimeString() + " " + TextString.InitializationFaild;
                    System.Console.WriteLine(sOut);
                    nApp.Exit(ref sMessage);
                    return;
                }

                bool bSucess = nApp.Execute(ref sMessage);

                if (!bSucess)
                {
                    sOut = System.DateTime.Now.ToLongTimeString() + " " + TextString.executefaild + sMessage;
                    System.Console.WriteLine(sOut);
                    nApp.Exit(ref sMessage);
                    return;
                }

                sOut = System.DateTime.Now.ToLongTimeString() + " " + TextString.executefinished + "...";
                System.Console.WriteLine(sOut);

                // Unlike the earlier failures, here Exit is called before the failure line is
                // logged.
                bool bWrite = nApp.WriteOptimalResult(ref sMessage);
                if (!bWrite)
                {
                    nApp.Exit(ref sMessage);
                    sOut = System.DateTime.Now.ToLongTimeString() + " " + TextString.writeresultfaild;
                    System.Console.WriteLine(sOut);
                    return;
                }

                nApp.RefreshMap();

                nApp.Exit(ref sMessage);

                // The status is set to Done here and to Free in the finally block, so a completed
                // run leaves the tracker free for the next start.
                this.m_TrackCancel.TaskStatus = TaskStatus.Done;

                System.Console.WriteLine(System.DateTime.Now.ToLongTimeString() + " finished! ");
            }
            catch (Exception ex)
            {
                // Exceptions from any stage end here; Exit is not called on this path, only the
                // message is logged.
                this.m_TaskStatus = TaskStatus.Free;
                System.Console.WriteLine(System.DateTime.Now.ToLongTimeString() + " " + TextString.executefaild + ex.Message);
            }
            finally
            {
                // Whatever way the run ended, the bar goes and the tracker is free again.
                if (this.m_Host != null && this.m_Host.ProgressBar != null)
                {
                    this.m_Host.ProgressBar.Visible = false;
                }
                this.m_TrackCancel.TaskStatus = TaskStatus.Free;
            }
        }

        /// <summary>
        /// Runs on the worker thread for each iteration; any exception from the UI updates, such as
        /// a MaxGeneration of zero in PerformStep, is swallowed so the optimisation keeps going.
        /// </summary>
        void nApp_OnIterationCompleted(object sender, OnZENRATORIterationCompletedEventArgs e)
        {
            try
            {
                //Show the progress
                if (this.m_Host != null && this.m_Host.ProgressBar != null)
                {
                    PerformStep(e);
                }

                ShowGraph(e);

                //Output satatistics
                Output(e);
            }
            catch
            {
            }
        }

        // The run waits while the wizard shows its settings in ModifyParametersMode on the main
        // window's thread; the mode is set after the wizard's own Load has refreshed its pages.
        void nApp_OnModifyParameters(object sender, OnModifyParametersArgs e)
        {
            // Invoke blocks until the modal dialog closes, so the optimisation pauses on this
            // event until the user finishes editing the settings object passed in e.Settings.
            this.m_Host.SOTools.Invoke(new Action(() =>
            {
                frmClonalSelection frm = new frmClonalSelection();
                frm.Settings = (CSAlgorithmSettings)e.Settings;
                frm.Host = this.m_Host;
                frm.Load += (s, a) => frm.ModifyParametersMode = true;
                frm.ShowDialog();
            }));
        }

        /// <summary>
        /// One signature lets PerformStep, ShowGraph and Output each re-invoke themselves on the
        /// control's thread.
        /// </summary>
        private delegate void PerformUIRefresh(OnZENRATORIterationCompletedEventArgs e);

        private void PerformStep(OnZENRATORIterationCompletedEventArgs e)
        {
            // Invoke is synchronous, so the worker waits until the UI thread has applied the value
            // before the next iteration.
            if (this.m_Host.ProgressBar.ProgressBar.InvokeRequired == true)
            {
                PerformUIRefresh p = new PerformUIRefresh(PerformStep);
                this.m_Host.ProgressBar.ProgressBar.Invoke(p, new object[] { e });
            }
            else
            {
                // Integer arithmetic: generation 37 of 150 gives 3700 / 150 = 24 percent;
                // multiplying first keeps small ratios from truncating to zero.
                this.m_Host.ProgressBar.SetValue(e.CurGeneration * 100 / e.MaxGeneration);
            }
        }

        private void ShowGraph(OnZENRATORIterationCompletedEventArgs e)
        {
            if (this.m_Host.GraphControl.InvokeRequired == true)
            {
                PerformUIRefresh p = new PerformUIRefresh(ShowGraph);
                this.m_Host.GraphControl.Invoke(p, new object[] { e });
            }
            else
            {
                // X is the generation number, Y the affinity statistic of the current population.
                DataPoint graphPointMaxAff = new DataPoint(e.CurGeneration, e.AffinityStatistics.Maximum);
                DataPoint graphPointMinAff = new DataPoint(e.CurGeneration, e.AffinityStatistics.Minimum);
                DataPoint graphPointMeanAff = new DataPoint(e.CurGeneration, e.AffinityStatistics.Mean);
                DataPoint graphPointStdDevAff = new DataPoint(e.CurGeneration, e.AffinityStatistics.StandardDeviation);

                // Axis titles and chart title are set only when the first series is created, which
                // happens on the first iteration after StartISOTool nulled the fields.
                if (m_MaxAffLine == null)
                {
                    this.m_Host.GraphControl.ChartAreas[0].AxisX.Title = "Generation";
                    this.m_Host.GraphControl.ChartAreas[0].AxisY.Title = "Affinity";
                    this.m_Host.GraphControl.Titles[0].Text = "Convergence";

                    m_MaxAffLine = this.m_Host.GraphControl.Series.Add("Max");
                    // Assumes the host chart has a chart area named "Run Graph" and at least one
                    // title; otherwise an exception is swallowed by the iteration handler.
                    m_MaxAffLine.ChartArea = "Run Graph";
                    m_MaxAffLine.BorderWidth = 2;
                    m_MaxAffLine.Points.Add(graphPointMaxAff);
                    m_MaxAffLine.ChartType = SeriesChartType.Spline;
                }
                else
                {
                    m_MaxAffLine.Points.Add(graphPointMaxAff);
                }

                if (this.m_MinAffLine == null)
                {
                    this.m_MinAffLine = this.m_Host.GraphControl.Series.Add("Min");
                    this.m_MinAffLine.ChartArea = "Run Graph";
                    this.m_MinAffLine.BorderWidth = 2;
                    this.m_MinAffLine.Points.Add(graphPointMinAff);
                    this.m_MinAffLine.ChartType = SeriesChartType.Spline;
                }
                else
                {
                    this.m_MinAffLine.Points.Add(graphPointMinAff);
                }

                if (this.m_MeanAffLine == null)
                {
                    this.m_MeanAffLine = this.m_Host.GraphControl.Series.Add("Mean");
                    this.m_MeanAffLine.ChartArea = "Run Graph";
                    this.m_MeanAffLine.BorderWidth = 2;
                    this.m_MeanAffLine.Points.Add(graphPointMeanAff);
                    this.m_MeanAffLine.ChartType = SeriesChartType.Spline;
                }
                else
                {
                    this.m_MeanAffLine.Points.Add(graphPointMeanAff);
                }

                // Forces a repaint per iteration so the curves grow live while the worker runs.
                this.m_Host.GraphControl.Update();
            }
        }

        /// <summary>
        /// Has its own catch, so a failure writing the log row cannot stop the caller, though it is
        /// already inside the handler's catch.
        /// </summary>
        private void Output(OnZENRATORIterationCompletedEventArgs e)
        {
            try
            {
                ConsoleRichTextBoxWriter writer = (ConsoleRichTextBoxWriter)this.m_Host.ConsoleOutput;

                if (writer.TextBox.InvokeRequired == true)
                {
                    PerformUIRefresh p = new PerformUIRefresh(Output);
                    writer.TextBox.Invoke(p, new object[] { e });
                }
                else
                {
                    // Row example: generation 5 with max 0.9, min 0.1, mean 0.5, stddev 0.2 gives
                    // "5 | 0.900000,0.100000,0.500000,0.200000", with six decimals in the current
                    // culture.
                    string sMes = e.CurGeneration.ToString()
                        + " | " + e.AffinityStatistics.Maximum.ToString("0.000000") + "," + e.AffinityStatistics.Minimum.ToString("0.000000") + ","
                        + e.AffinityStatistics.Mean.ToString("0.000000") + "," + e.AffinityStatistics.StandardDeviation.ToString("0.000000");

                    // Objective blocks are appended only when the event says they were counted, so
                    // rows without them have fewer columns than the header.
                    if (e.CountObjectiveValues == true)
                    {
                        sMes += "|";

                        // Loop bound comes from the settings, so ObjectiveValueStatistics must
                        // have at least as many entries as the problem has objectives; each block
                        // ends with "|".
                        for (int i = 0; i < this.m_Settings.SpatialOptimizationProblem.Objectives.Count; i++)
                        {
                            sMes += e.ObjectiveValueStatistics[i].Maximum.ToString("0.000000");
                            sMes += "," + e.ObjectiveValueStatistics[i].Minimum.ToString("0.000000");
                            sMes += "," + e.ObjectiveValueStatistics[i].Mean.ToString("0.000000");
                            sMes += "," + e.ObjectiveValueStatistics[i].StandardDeviation.ToString("0.000000") + "|";
                        }


                    }


                    writer.TextBox.AppendText(sMes);
                    writer.TextBox.AppendText("\n");
                }
            }
            catch
            {
            }
        }
        #endregion
    }
}
