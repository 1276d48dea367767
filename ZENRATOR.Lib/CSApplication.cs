/*
 * Drives one run of the algorithm for the host. Initialize prepares the problem and builds a
 * CSPopulation. Execute then repeats NextGeneration, raising OnIterationCompleted after each
 * generation and checking the termination condition. Between generations WaitForUser reads the
 * host's task status for cancel, single-step, pause or parameter changes. NextGeneration runs the
 * configured steps in order and, for problems with several objectives, runs the multi-objective
 * processor after evaluation and regeneration steps. AlgorithmSettings must be set before
 * Initialize, and Initialize must succeed before Execute or WriteOptimalResult, because both read
 * the population.
 */
using System;
using System.Collections;
using System.IO;
using System.Threading;
using AI.Core;
using TaskStatus = AI.Core.TaskStatus;

namespace ZENRATOR.Lib
{
    //---------------------------------------------------------------
    // classname    : ZENRATOR.Lib.CSApplication
    // usage        : 运行CSA算法
    // description  : 按向导的设置初始化种群, 逐代执行算子过程, 输出最优结果
    //---------------------------------------------------------------
    public class CSApplication
    {
        /// <summary>
        /// May be null; then Execute never pauses or cancels, and RefreshMap does nothing.
        /// </summary>
        private AiHost m_Host;
        /// <summary>
        /// Null until Initialize succeeds and again after Exit.
        /// </summary>
        private CSPopulation m_Population = null;
        // 任务状态改变时唤醒等待的运行
        private AutoResetEvent m_StatusChanged = new AutoResetEvent(false);

        public event EventHandler<OnZENRATORIterationCompletedEventArgs> OnIterationCompleted;
        /// <summary>
        /// Raised when the task status is ModifyParameter; handlers may change AlgorithmSettings,
        /// whose OperateSteps are then copied back into the population.
        /// </summary>
        public event EventHandler<OnModifyParametersArgs> OnModifyParameters;

        public CSApplication(AiHost nHost)
        {
            m_Host = nHost;
        }

        /// <summary>
        /// TerminateCondition must be a CSTerminateCondition, or the cast in Execute throws.
        /// </summary>
        public CSAlgorithmSettings AlgorithmSettings { get; set; }

        public CSPopulation Population
        {
            get { return m_Population; }
        }

        // 读入问题数据, 创建并初始化种群
        public bool Initialize(ref string nErrorStr)
        {
            IOptimizationProblem problem = AlgorithmSettings.SpatialOptimizationProblem;
            // On failure no population is created, and the problem's own message is returned.
            if (!problem.Initialization(ref nErrorStr))
            {
                return false;
            }
            m_Population = new CSPopulation(0, AlgorithmSettings.PopulationSize, AlgorithmSettings.MemoryAbRatio,
                AlgorithmSettings.OperateSteps, problem, AlgorithmSettings.TerminateCondition.MaxGeneration);
            // The back-reference is set before InitialPopulation runs.
            problem.Population = m_Population;
            if (!m_Population.InitialPopulation())
            {
                nErrorStr = TextString.ErrorCreateAntibody;
                return false;
            }
            return true;
        }

        // 逐代执行, 直到终止条件成立、某步失败或被取消
        public bool Execute(ref string nErrorStr)
        {
            CSTerminateCondition condition = (CSTerminateCondition)AlgorithmSettings.TerminateCondition;
            ITrackCancel tracker = m_Host == null ? null : m_Host.TrackCancel;
            // Cuts short the 200 ms wait in WaitForUser as soon as the status changes.
            EventHandler wake = (sender, e) => m_StatusChanged.Set();
            if (tracker != null)
            {
                // Subscribed only for this run; the finally block removes it, so repeated Execute
                // calls don't stack handlers.
                tracker.TaskStatusChaned += wake;
            }
            try
            {
                // The clock covers waiting in WaitForUser too, so paused time counts toward the
                // time limit.
                DateTime start = DateTime.Now;
                while (true)
                {
                    if (!NextGeneration(ref nErrorStr))
                    {
                        return false;
                    }
                    // Copying the handler to a local avoids a null call if it is unsubscribed
                    // between the check and the call.
                    EventHandler<OnZENRATORIterationCompletedEventArgs> completed = OnIterationCompleted;
                    if (completed != null)
                    {
                        completed(this, new OnZENRATORIterationCompletedEventArgs(m_Population.CurGeneration, condition.MaxGeneration,
                            m_Population, m_Population.AffinityStatistic, m_Population.ObjectiveStatistic, m_Population.CountObjectiveValues));
                    }
                    // 时间限制以秒计, 与第6步界面一致
                    if (condition.Terminate(m_Population.CurGeneration, m_Population.AffinityStatistic.Maximum)
                        || (condition.UseTimelimit && (DateTime.Now - start).TotalSeconds >= condition.MaxExecuteTime))
                    {
                        // Example: with UseTimelimit and MaxExecuteTime 60, a generation ending 61
                        // s after start stops the run even if Terminate is false.
                        return true;
                    }
                    // Runs only after the termination check, so the final generation never waits
                    // for the user.
                    if (!WaitForUser(tracker, ref nErrorStr))
                    {
                        return false;
                    }
                }
            }
            finally
            {
                if (tracker != null)
                {
                    tracker.TaskStatusChaned -= wake;
                }
            }
        }

        // 按顺序执行各操作过程; 多目标问题在评估与种群更新(新抗体)之后由多目标处理器计算亲和度
        private bool NextGeneration(ref string nErrorStr)
        {
            IOptimizationProblem problem = AlgorithmSettings.SpatialOptimizationProblem;
            // Steps run in list order; the list can be replaced between generations through
            // ModifyParameter.
            foreach (AiStepInfo step in m_Population.OperateSteps)
            {
                if (!step.Execute(m_Population, ref nErrorStr))
                {
                    // Prefixes the step's caption to whatever message the step left.
                    nErrorStr = step.Caption + ": " + nErrorStr;
                    return false;
                }
                // Steps of these two types produce fresh objective values, so affinities are
                // recomputed from all objectives right after them.
                bool evaluated = step.OperatorType == OperatorType.Evaluation || step.OperatorType == OperatorType.PopulationRegeneration;
                if (evaluated && problem.Objectives.Count > 1
                    && !problem.MultiObjectiveProcessor.Execute(m_Population, ref nErrorStr))
                {
                    // The processor's message is passed on without a caption prefix.
                    return false;
                }
            }
            m_Population.UpdatePopulation();
            return true;
        }

        // 逐代执行或暂停时等待用户的下一步指令
        private bool WaitForUser(ITrackCancel nTracker, ref string nErrorStr)
        {
            // With no tracker the loop is skipped and the run goes straight on.
            while (nTracker != null)
            {
                switch (nTracker.TaskStatus)
                {
                    case TaskStatus.Cancel:
                        nErrorStr = TextString.RunCanceled;
                        return false;
                    case TaskStatus.NextStep:
                        // 执行一代后再次等待
                        nTracker.TaskStatus = TaskStatus.Executing;
                        return true;
                    case TaskStatus.ModifyParameter:
                        EventHandler<OnModifyParametersArgs> modify = OnModifyParameters;
                        if (modify != null)
                        {
                            modify(this, new OnModifyParametersArgs(AlgorithmSettings, m_Population));
                        }
                        m_Population.OperateSteps = AlgorithmSettings.OperateSteps;
                        nTracker.Continue();
                        return true;
                    case TaskStatus.Executing:
                    case TaskStatus.Pause:
                        // Executing and Pause both keep waiting; the status is re-read after at
                        // most 200 ms.
                        m_StatusChanged.WaitOne(200);
                        break;
                    default:
                        // Any other status lets the run continue.
                        return true;
                }
            }
            return true;
        }

        public bool WriteOptimalResult(ref string nErrorStr)
        {
            // Writes the population's current best antibodies through the problem.
            if (AlgorithmSettings.SpatialOptimizationProblem.WriteOptimalResult(m_Population.CurrentBestAntibodies))
            {
                return true;
            }
            nErrorStr = TextString.writeresultfaild;
            return false;
        }

        // 在地图中显示问题的输入与输出数据
        public void RefreshMap()
        {
            DotSpatial.Controls.Map map = m_Host == null ? null : m_Host.MapControl;
            if (map == null)
            {
                return;
            }
            // Re-enters this method on the UI thread; the return stops the calling thread from
            // touching the map.
            if (map.InvokeRequired)
            {
                map.Invoke(new Action(RefreshMap));
                return;
            }
            IOptimizationProblem problem = AlgorithmSettings.SpatialOptimizationProblem;
            // Removes every layer, including ones the problem didn't add.
            map.ClearLayers();
            foreach (Hashtable files in new[] { problem.Inputs, problem.Outputs })
            {
                foreach (DictionaryEntry file in files)
                {
                    // File.Exists returns false for null, so non-string or missing paths are
                    // skipped.
                    if (File.Exists(file.Value as string))
                    {
                        map.AddLayer((string)file.Value);
                    }
                }
            }
        }

        // 释放种群, 以便下次运行
        public bool Exit(ref string nErrorStr)
        {
            // Calling this before Initialize or twice is harmless.
            if (m_Population != null)
            {
                m_Population.ClearAntibodies();
                m_Population = null;
            }
            return true;
        }
    }
}
