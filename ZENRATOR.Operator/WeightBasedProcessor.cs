/*
 * Turns a multi-objective problem into a single affinity per antibody by taking a weighted sum of
 * normalised objective values. InitialParameters must be called with the problem first: it
 * registers DefaultMO with one weight parameter per objective, keyed by objective name. Execute
 * takes its method from MethodName and falls back to DefaultMO. It copies the weights onto the
 * problem's objectives, has the population recompute objective statistics, and rescores and sorts
 * the new, memory and main antibody lists against those same statistics. The constructor registers
 * nothing, so an Execute before InitialParameters ends in a caught exception and false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AI.Core;
using ZENRATOR.Lib;


namespace ZENRATOR.Operator
{
    public class WeightBasedProcessor : AiMOProcessor
    {
        #region 属性
        public string Name
        {
            get { return "WeightBasedProcessor"; }
        }

        public string Caption
        {
            get { return TextString.MultiObjectiveProcessingOperatorCaption; }
        }

        public string Description
        {
            get { return TextString.MultiObjectiveProcessingOperator; }
        }


        /// <summary>
        /// 返回算子所在的类库名称
        /// </summary>
        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        public System.Collections.Hashtable Get_Parameters(string nFunctionName)
        {
            string curFunctionName = "";
            // A null name throws at Trim. Before InitialParameters runs the table is empty, so
            // even DefaultMO is missing, the lookup below yields null, and reading Parameters
            // throws.
            if ((nFunctionName.Trim() != "") && m_FunctionNames.Contains(nFunctionName))
            {
                curFunctionName = nFunctionName;
            }
            else
            {
                curFunctionName = "DefaultMO";//算法名称为：DefaultMO，继续默认使用
            }
            AiFuntionInfo function = (AiFuntionInfo)m_FunctionNames[curFunctionName];
            return function.Parameters;
        }

        System.Collections.Hashtable m_FunctionNames = new System.Collections.Hashtable();
        /// <summary>
        /// 算子采用的算法名称
        /// </summary>
        public System.Collections.Hashtable FunctionNames
        {
            get { return this.m_FunctionNames; }
        }

        /// <summary>
        /// 算子采用的算法名称
        /// </summary>
        public string MethodName
        {
            // Execute checks this value and overwrites a blank or unregistered name with
            // DefaultMO, so a read after Execute can return DefaultMO instead of what was set.
            get { return m_CurUsedFunctionName; }
            set { m_CurUsedFunctionName = value; }
        }


        private CSPopulation m_OperatePopulation = null;


        /// <summary>
        /// 当前使用的方法名
        /// </summary>
        private string m_CurUsedFunctionName = "";

        /// <summary>
        /// 权值处理
        /// </summary>
        public bool WeightBased
        {
            get { return true; }
        }
        #endregion
        #region 构造方法
        public WeightBasedProcessor()
        {
        }
        #endregion
        #region IOperator 接口实现
        /// <summary>
        /// Takes no method-name argument; the method comes from MethodName. The cast is outside the
        /// try blocks, so a Population that is not a CSPopulation throws to the caller.
        /// </summary>
        public bool Execute(Population nOperatePopulation, ref string nErrorStr)
        {
            m_OperatePopulation = (CSPopulation)nOperatePopulation;
            if ((m_CurUsedFunctionName.Trim() == "") || !m_FunctionNames.Contains(m_CurUsedFunctionName))
            {
                m_CurUsedFunctionName = "DefaultMO";//算法名称为：DefaultMO，继续默认使用
            }

            if (m_CurUsedFunctionName == "DefaultMO")
            {
                return MOFixedWeight(ref nErrorStr);
            }
            else
            {
                return true;
            }

        }


        #region 基于权值求解多目标函数
        /// <summary>
        /// 基于权值求解多目标函数
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        private bool MOFixedWeight(ref string nErrorStr)
        {
            try
            {

                AiFuntionInfo curAiFunction = (AiFuntionInfo)m_FunctionNames[m_CurUsedFunctionName];//依据函数名获取函数
                // The weights table is keyed by objective name, in the same way InitialParameters
                // built it.
                System.Collections.Hashtable weights = curAiFunction.Parameters;

                IOptimizationProblem problemInfo =m_OperatePopulation.ProblemInfo;

                //首先给优化问题的每一个目标赋予权值
                for (int i = 0; i < problemInfo.Objectives.Count;i++ )
                {
                    // An objective whose name has no entry yields null here and throws on
                    // para.Value, which ends the run with false. This happens, for example, if the
                    // problem gained objectives after InitialParameters.
                    AiParameter para = (AiParameter)weights[problemInfo.Objectives[i].Name];
                    // Passing through decimal before float turns the stored 0.05 into 0.05f.
                    problemInfo.Objectives[i].Weight =(float)System.Convert.ToDecimal(para.Value.ToString());
                }

                // Must run after the weights are set and before the three rescoring calls, which
                // all read ObjectiveStatistic by objective index.
                m_OperatePopulation.StatisticObjectiveValues();//先统计基于新值的目标函数的最大值与最小值
                // The three lists are scored in turn even if one fails. Each failure overwrites
                // nErrorStr, so the returned message comes from the last list that failed.
                bool bMOfixedNew = MOFixedWeight(m_OperatePopulation.NewAntibodies, ref nErrorStr);
                bool bMOfixedMemory = MOFixedWeight(m_OperatePopulation.MemoryAntibodies, ref nErrorStr);//基于记忆群体的权值
                bool bMOfixedPopulation = MOFixedWeight(m_OperatePopulation.Antibodies, ref nErrorStr);//基于最后群体的权值

                return bMOfixedNew && bMOfixedMemory && bMOfixedPopulation;
            }
            catch (System.Exception e)
            {
                nErrorStr = e.Message;
                return false;
            }

        }

        /// <summary>
        /// 多目标优化问题通过权值转化为自适应值
        /// </summary>
        private bool MOFixedWeight(List<Antibody> nPop, ref string nErrorStr)
        {
            try
            {
                IOptimizationProblem problemInfo = m_OperatePopulation.ProblemInfo;
                for (int j = 0; j < nPop.Count; j++)
                {
                    // Affinity is reset before summing, so repeated Execute calls do not add to
                    // earlier scores.
                    nPop[j].Affinity = 0;
                }
                List<DataStatisticResult> resultAll = m_OperatePopulation.ObjectiveStatistic;//各个目标的最大值与最小值的统计信息
                for (int i = 0; i < problemInfo.Objectives.Count; i++)
                {
                    ObjectiveInfo curObjective = problemInfo.Objectives[i];//目标
                    // Statistics are matched to objectives by position, so ObjectiveStatistic must
                    // list them in the same order as problemInfo.Objectives.
                    DataStatisticResult result =resultAll[i]; //第i个目标函数对应的最大值与最小值的信息
                    double range = result.Maximum - result.Minimum;//一个目标函数的 max-min
                    if (curObjective.IsCostObjecitve)//最小化问题的 规约方法
                    {
                        for (int j = 0; j < nPop.Count; j++)
                        {
                            Antibody curAb = nPop[j];
                            double cur = curAb.ObjectiveValues[i];
                            // With a zero range every antibody ties on this objective, and each
                            // receives the full weight.
                            if (range == 0)
                            {
                                curAb.Affinity += (curObjective.Weight * 1);
                                continue;
                            }
                            // Cost objectives score the smallest value highest. With minimum 2,
                            // maximum 10 and weight 0.05, a value of 4 adds 0.05 * (10 - 4) / 8 =
                            // 0.0375. A value outside the recorded range gives a term below 0 or
                            // above the weight.
                            curAb.Affinity += curObjective.Weight * ((result.Maximum - cur) / (range));
                        }
                    }
                    else
                    {
                        for (int j = 0; j < nPop.Count; j++)//最大化问题的 规约方法
                        {
                            Antibody curAb = nPop[j];
                            double cur = curAb.ObjectiveValues[i];
                            if (range == 0)
                            {
                                curAb.Affinity += (curObjective.Weight * 1);
                                continue;
                            }
                            // Benefit objectives score the largest value highest. With minimum 2,
                            // maximum 10 and weight 0.05, a value of 4 adds 0.05 * (4 - 2) / 8 =
                            // 0.0125.
                            curAb.Affinity += curObjective.Weight * ((cur - result.Minimum) / (range));
                        }
                    }
                }
                // Each list is sorted by its new affinity before returning.
                nPop.Sort(new AntibodyCompare());
                return true;
            }
            catch (System.Exception e)
            {
                nErrorStr = e.Message;
                return false;
            }
        }
        #endregion

        #endregion
        public void InitialParameters(IOptimizationProblem nMOProblem)
        {
            // Clearing lets the table be rebuilt for a different problem. A problem with two
            // objectives of the same name makes HashPara.Add throw.
            m_FunctionNames.Clear();//每次调用先清空

            #region DefaultMO
            AiFuntionInfo function = new AiFuntionInfo();
            function.Caption = TextString.FixedWeightCaption;
            function.Description = TextString.FixedWeightDes;
            function.Name = "DefaultMO";
            // With a null problem, DefaultMO is registered without any weight table being
            // assigned.
            if (nMOProblem != null)
            {
                System.Collections.Hashtable HashPara = new System.Collections.Hashtable();
                for (int i = 0; i < nMOProblem.Objectives.Count; i++)
                {
                    AiParameter MuPara = new AiParameter();
                    MuPara.Type = ParameterType.enumDouble;
                    MuPara.Caption = nMOProblem.Objectives[i].Caption;
                    MuPara.Description = "The weight of "+nMOProblem.Objectives[i].Caption;
                    MuPara.Name = nMOProblem.Objectives[i].Name;
                    // Every objective starts at weight 0.05, inside the 0.01 to 1.0 domain listed
                    // below. The weights need not sum to 1, so for values inside the recorded
                    // ranges an affinity lies between 0 and the sum of the weights.
                    MuPara.Value = 0.05;
                    MuPara.DomainType = enumParasDomain.enumDomainExtent;

                    string minValue = "0.01";//最小值
                    string maxValue = "1.0";//最大值
                    List<string> domainValues = new List<string>();
                    domainValues.Add(minValue);
                    domainValues.Add(maxValue);
                    MuPara.DomainValues = domainValues;

                    HashPara.Add(nMOProblem.Objectives[i].Name, MuPara);
                }


                function.Parameters = HashPara;
            }

            m_FunctionNames.Add(function.Name, function);//把算法添加到算法列表中
            #endregion
        }
    }
}
