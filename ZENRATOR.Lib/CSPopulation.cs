/*
 * Keeps a population of antibodies for an optimization problem, split into a memory pool, an
 * ordinary pool and a scratch list for newly created antibodies. InitialPopulation asks the
 * problem to create and evaluate PopulationSize antibodies, sorts them, and puts the first
 * memory-count of them into the memory pool and the rest into the ordinary pool. Each
 * UpdatePopulation call gathers objective statistics over all three lists, re-sorts both pools,
 * advances the generation counter, recomputes affinity minimum, maximum, mean and standard
 * deviation, and empties the scratch list. CurrentBestAntibodies compares against the stored
 * maximum, so it reflects the last update.
 */
using System;
using System.Collections.Generic;

using AI.Core;

namespace ZENRATOR.Lib
{
    //---------------------------------------------------------------
    // classname    : ZENRATOR.Lib.CSPopulation
    // usage        : CSA算法的种群类
    // date         : 2013-11-20
    // description  : 主要的算法操作类
    //---------------------------------------------------------------
    public class CSPopulation : Population
    {
        #region attribute
        // 当前种群id
        private int m_PopID = -1;
        // 种群规模
        private int m_PopSize = 0;
        // 记忆池规模
        private int m_MemorySize = 0;
        // 记忆规模
        private int m_MemoryAbCount = 0;
        // 非记忆规模
        private int m_NonMemoryAbCount = 0;
        // 当前代数
        private int m_CurGeneration = 0;
        // 总代数库
        private int m_MaxGeneration = 0;
        // 种群
        private List<Antibody> m_Antibodies = new List<Antibody>();
        // 记忆抗体池
        private List<Antibody> m_MemoryAntibodies = new List<Antibody>();
        // 初始化抗体
        private List<Antibody> m_NewAntibodies = new List<Antibody>();
        // 亲和度统计
        private DataStatisticResult m_AffinityStatistic = new DataStatisticResult("Affinity");
        // 是否统计目标值
        private bool m_CountObjectiveValues = true;
        #endregion

        #region property
        // 当前种群id
        public override int PopID
        {
            get { return m_PopID; }
            set { m_PopID = value; }
        }
        // 种群规模
        public override int PopulationSize
        {
            get { return m_PopSize; }
            set { m_PopSize = value; }
        }
        // 种群
        public List<Antibody> Antibodies
        {
            get { return m_Antibodies; }
        }
        // 记忆抗体池
        public List<Antibody> MemoryAntibodies
        {
            get { return m_MemoryAntibodies; }
        }
        // 初始化抗体
        public List<Antibody> NewAntibodies
        {
            get { return m_NewAntibodies; }
        }
        // 总迭代次数
        public override int MaxGeneration
        {
            get { return m_MaxGeneration; }
        }
        // 当前迭代次数
        public override int CurGeneration
        {
            get { return m_CurGeneration; }
        }
        // 记忆池规模
        public int MemoryPopSize
        {
            get { return m_MemoryAbCount; }
        }
        // 非记忆规模
        public int NonMemorySize
        {
            get { return m_NonMemoryAbCount; }
        }
        // 亲和度统计
        public DataStatisticResult AffinityStatistic
        {
            get { return this.m_AffinityStatistic; }
        }
        // 当前最优抗体集
        public List<Antibody> CurrentBestAntibodies
        {
            get
            {
                // Collects the leading run of antibodies whose affinity reaches the stored
                // maximum, first from the memory pool and then from the ordinary pool. It relies
                // on both lists being sorted with the highest affinity first, as UpdatePopulation
                // leaves them, so the first lower affinity ends each scan.
                List<Antibody> bestAbs = new List<Antibody>();
                try
                {
                    for (int i = 0; i < m_MemoryAntibodies.Count; i++)
                    {
                        if (m_MemoryAntibodies[i].Affinity < m_AffinityStatistic.Maximum)
                        {
                            break;
                        }
                        bestAbs.Add(m_MemoryAntibodies[i].Clone());
                    }
                    // Both scans always run, so ties at the maximum in either pool are all
                    // returned; e.g. memory affinities 9, 9, 7 and ordinary 9, 5 with maximum 9
                    // give three clones.
                    for (int i = 0; i < m_Antibodies.Count; i++)
                    {
                        if (m_Antibodies[i].Affinity < m_AffinityStatistic.Maximum)
                        {
                            break;
                        }
                        bestAbs.Add(m_Antibodies[i].Clone());
                    }
                }
                catch
                { }
                // An exception inside the loops is swallowed and the list collected so far is
                // returned; empty pools give an empty list.
                return bestAbs;
            }
        }
        // 是否统计目标值
        public bool CountObjectiveValues
        {
            get { return this.m_CountObjectiveValues; }
            set { m_CountObjectiveValues = value; }
        }

        #endregion

        #region construct
        // 构造函数1
        public CSPopulation(int nPopID, int nPopSize, float nMemoryRatio,
            List<AiStepInfo> nOperateSteps, IOptimizationProblem nProblemInfo, int nMaxGeneration)
        {
            // The memory count is the rounded product of size and ratio, and the rest are
            // non-memory; e.g. size 50 with ratio 0.2 gives 10 memory and 40 others, while size 25
            // with ratio 0.5 gives 12.5, which Math.Round rounds to even, 12, leaving 13.
            float fSize = nPopSize * nMemoryRatio;
            m_MemoryAbCount = (int)Math.Round(fSize);
            m_NonMemoryAbCount = nPopSize - m_MemoryAbCount;
            m_CurGeneration = 0;
            // The operation steps are stored in a member inherited from Population.
            m_OperateSteps = nOperateSteps;
            this.ProblemInfo = nProblemInfo;
            m_PopID = nPopID;
            m_PopSize = nPopSize;
            m_MaxGeneration = nMaxGeneration;
        }
        // ~ 析构
        ~CSPopulation()
        {
            // Empties all three antibody lists when the object is finalized.
            ClearAntibodies();
        }

        #endregion

        #region method
        // 更新当前种群,包括更新子代、父代,计算平均亲和度等
        public override void UpdatePopulation()
        {
            // 统计亲和度信息
            this.StatisticObjectiveValues();
            // Objective statistics are taken before this sort and before the scratch list is
            // cleared, so they still include antibodies in m_NewAntibodies. Sorting both pools
            // lets the next lines seed maximum and minimum from the first and last entries.
            m_Antibodies.Sort(new AntibodyCompare());
            m_MemoryAntibodies.Sort(new AntibodyCompare());
            // The seed comes from the memory pool, or from the ordinary pool only when the memory
            // pool is empty.
            if (m_MemoryAntibodies.Count > 0)
            {
                m_AffinityStatistic.Maximum = m_MemoryAntibodies[0].Affinity;
                m_AffinityStatistic.Minimum = m_MemoryAntibodies[m_MemoryAntibodies.Count - 1].Affinity;
            }
            else
            {
                m_AffinityStatistic.Maximum = m_Antibodies[0].Affinity;
                m_AffinityStatistic.Minimum = m_Antibodies[m_Antibodies.Count - 1].Affinity;
            }

            // 更新迭代次数
            m_CurGeneration++;
            // 基本统计量
            // 亲和度均值
            double tempValue = 0;
            // These loops widen minimum and maximum over both pools and sum affinities, so the
            // result spans memory and ordinary antibodies even though the seed came from one pool.
            for (int i = 0; i < m_MemoryAntibodies.Count; i++)
            {
                Antibody ab = m_MemoryAntibodies[i];
                tempValue += ab.Affinity;
                if (m_AffinityStatistic.Minimum > ab.Affinity)
                {
                    m_AffinityStatistic.Minimum = ab.Affinity;
                }
                if (m_AffinityStatistic.Maximum < ab.Affinity)
                {
                    m_AffinityStatistic.Maximum = ab.Affinity;
                }
            }
            for (int i = 0; i < m_Antibodies.Count; i++)
            {
                Antibody ab = m_Antibodies[i];
                tempValue += ab.Affinity;
                if (m_AffinityStatistic.Minimum > ab.Affinity)
                {
                    m_AffinityStatistic.Minimum = ab.Affinity;
                }
                if (m_AffinityStatistic.Maximum < ab.Affinity)
                {
                    m_AffinityStatistic.Maximum = ab.Affinity;
                }
            }
            // 清空和父代合并集合
            m_NewAntibodies.Clear();

            // The mean divides by the configured population size, not by the counts actually held;
            // e.g. affinities summing to 400 with size 50 give 8.0.
            m_AffinityStatistic.Mean = tempValue / m_PopSize;
            // 亲和度标准偏差
            double sd = 0;
            for (int i = 0; i < m_MemoryAntibodies.Count; i++)
            {
                Antibody ab = m_MemoryAntibodies[i];
                sd += Math.Pow(ab.Affinity - m_AffinityStatistic.Mean, 2);
            }
            for (int i = 0; i < m_Antibodies.Count; i++)
            {
                Antibody ab = m_Antibodies[i];
                sd += Math.Pow(ab.Affinity - m_AffinityStatistic.Mean, 2);
            }
            // Sample standard deviation: squared deviations over both pools are divided by their
            // total count minus one; e.g. affinities 1 and 3 with mean 2 give (1 + 1) / 1 = 2, so
            // the deviation is about 1.414.
            sd /= (m_MemoryAntibodies.Count + m_Antibodies.Count - 1);

            m_AffinityStatistic.StandardDeviation = Math.Sqrt(sd);
        }

        public override void StatisticObjectiveValues()
        {
            try
            {
                // isNew stays true until a non-empty list has been passed, so the first non-empty
                // list among new, memory and ordinary antibodies is accumulated with true and
                // every later one with false.
                bool isNew = true;
                base.StatisticSingleObjectiveValues(m_NewAntibodies, ref m_ObjectivesStatistic, isNew);
                if (m_NewAntibodies.Count > 0)
                {
                    isNew = false;
                }
                base.StatisticSingleObjectiveValues(m_MemoryAntibodies, ref m_ObjectivesStatistic, isNew);
                if (m_MemoryAntibodies.Count > 0)
                {
                    isNew = false;
                }
                base.StatisticSingleObjectiveValues(m_Antibodies, ref m_ObjectivesStatistic, isNew);

                // 计算标准方差统计量
                List<double> variances = new List<double>();
                // One accumulator per objective statistic, filled with the squared distance of
                // each antibody's j-th objective value from that objective's mean, across all
                // three lists.
                for (int i = 0; i < m_ObjectivesStatistic.Count; i++)
                {
                    variances.Add(0);
                }
                // 基本统计量
                for (int i = 0; i < m_NewAntibodies.Count; i++)
                {
                    Antibody ab = m_NewAntibodies[i];
                    for (int j = 0; j < m_ObjectivesStatistic.Count; j++)
                    {
                        variances[j] += Math.Pow(ab.ObjectiveValues[j] - m_ObjectivesStatistic[j].Mean, 2);
                    }
                }
                for (int i = 0; i < m_MemoryAntibodies.Count; i++)
                {
                    Antibody ab = m_MemoryAntibodies[i];
                    for (int j = 0; j < m_ObjectivesStatistic.Count; j++)
                    {
                        variances[j] += Math.Pow(ab.ObjectiveValues[j] - m_ObjectivesStatistic[j].Mean, 2);
                    }
                }
                for (int i = 0; i < m_Antibodies.Count; i++)
                {
                    Antibody ab = m_Antibodies[i];
                    for (int j = 0; j < m_ObjectivesStatistic.Count; j++)
                    {
                        variances[j] += Math.Pow(ab.ObjectiveValues[j] - m_ObjectivesStatistic[j].Mean, 2);
                    }
                }
                for (int i = 0; i < m_ObjectivesStatistic.Count; i++)
                {
                    // Each objective's deviation divides by its own Count minus one; any exception
                    // in this method, such as an antibody with fewer objective values than
                    // statistics, is swallowed and the remaining deviations stay as they were.
                    m_ObjectivesStatistic[i].StandardDeviation = Math.Sqrt(variances[i] / (m_ObjectivesStatistic[i].Count - 1));
                }
            }
            catch
            {
            }
        }
        
        // 初始化种群
        public override bool InitialPopulation()
        {
            // 创建规模内抗体
            for (int i = 0; i < m_PopSize; i++)
            {
                // A null from CreateAb stops initialization and returns false; antibodies created
                // before it stay in m_NewAntibodies.
                Antibody ab = m_ProblemInfo.CreateAb();
                if (ab == null)
                {
                    return false;
                }
                m_ProblemInfo.EvaluateAb(ref ab);
                m_NewAntibodies.Add(ab);
            }
            // After sorting, positions below the memory count go to the memory pool; e.g. with 10
            // memory out of 50, positions 0 to 9 become memory and 10 to 49 ordinary.
            m_NewAntibodies.Sort(new AntibodyCompare());
            for (int i = 0; i < m_NewAntibodies.Count; i++)
            {
                Antibody ab = m_NewAntibodies[i];
                if (i < m_MemoryAbCount)
                {
                    m_MemoryAntibodies.Add(ab);
                }
                else
                {
                    m_Antibodies.Add(ab);
                }
            }
            m_MemoryAntibodies.Sort(new AntibodyCompare());
            m_Antibodies.Sort(new AntibodyCompare());

            // 清空种群
            m_NewAntibodies.Clear();
            // The generation counter and affinity statistics are not touched here; they change
            // only in UpdatePopulation.
            return true;
        }
        // 清空抗体
        public void ClearAntibodies()
        {
            // Only the lists are emptied; generation count, sizes and statistics keep their
            // values.
            m_Antibodies.Clear();
            m_MemoryAntibodies.Clear();
            m_NewAntibodies.Clear();
        }
        // 评估抗体
        public void EvaluateAntibodies(List<Antibody> nAntibodies)
        {
            // Each antibody is evaluated through a local variable, so if EvaluateAb assigns a
            // different object through ref, the list keeps the original reference.
            for (int i = 0; i < nAntibodies.Count; i++)
            {
                Antibody ab = nAntibodies[i];
                m_ProblemInfo.EvaluateAb(ref ab);
            }
        }
        #endregion
    }
}
