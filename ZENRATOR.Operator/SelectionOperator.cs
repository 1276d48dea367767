/*
 * Builds the next generation's elite set for an immune-algorithm population. It does this by
 * merging the population's memory antibodies and current antibodies into its NewAntibodies list,
 * taking whichever side has the higher affinity at each step. How many are taken comes from a
 * single registered function, DefaultSelectionFunction, whose SelectionRatio parameter is
 * multiplied by the population size. The constructor fills the function table through
 * InitialParameters, and both Get_Parameters and Execute read that table. Execute stores the
 * population in a field before ElitistSelection reads it, so the two must run in that order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZENRATOR.Lib;
using AI.Core;

namespace ZENRATOR.Operator
{
    public class SelectionOperator : IOperator
    {
        /// <summary>
        /// 操作种群
        /// </summary>
        private CSPopulation m_OperatePopulation = null;
        /// <summary>
        /// 当前使用操作方法名
        /// </summary>
        private String m_CurUsedFunctionName = ""; 
        /// <summary>
        /// 方法名称数组
        /// </summary>
        private System.Collections.Hashtable m_FunctionNames = new System.Collections.Hashtable();

        /// <summary>
        /// 构造函数
        /// </summary>
        public SelectionOperator()
        {
            // Registers the default function, so a new instance already has exactly one entry in
            // FunctionNames.
            InitialParameters();
        }

        /// <summary>
        /// 析构函数
        /// </summary>
        ~SelectionOperator()
        {
        }

        /// <summary>
        /// 获取参数方法
        /// </summary>
        /// <param name="nFunctionName">方法名</param>
        /// <returns>参数数组</returns>
        public System.Collections.Hashtable Get_Parameters(string nFunctionName)
        {
            string strName = "";
            // Null, blank and unregistered names all resolve to DefaultSelectionFunction, so
            // callers always get the default function's parameters rather than an error.
            if (String.IsNullOrWhiteSpace(nFunctionName) == false)
            {
                if (m_FunctionNames.Contains(nFunctionName))
                {
                    strName = nFunctionName;
                }
                else
                {
                    strName = "DefaultSelectionFunction";
                }
            }
            else
            {
                strName = "DefaultSelectionFunction";
            }
            AiFuntionInfo function = (AiFuntionInfo)this.m_FunctionNames[strName];
            // The Hashtable returned is the one stored in the function entry, not a copy, so
            // entries a caller replaces in it are what ElitistSelection later reads.
            return function.Parameters;
        }
        /// <summary>
        /// 是否使用抗体操作方法
        /// </summary>
        public bool UseCustomAntibodyOperator
        {
            get
            {
                // Always false, and CustomAntibodyOperator below always returns null, so this
                // operator never hands antibody work to a custom function.
                return false;
            }
        }

        /// <summary>
        /// 名称
        /// </summary>
        public string Name
        {
            get { return "SelectionOperator"; }
        }

        /// <summary>
        /// 类型
        /// </summary>
        public string Caption
        {
            get { return TextString.SelectionOperatorCaption; }
        }

        /// <summary>
        /// 描述
        /// </summary>
        public string Description
        {
            get { return TextString.SelectionOperaterDes; }
        }

        /// <summary>
        /// 所属库
        /// </summary>
        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        /// <summary>
        /// 操作类型
        /// </summary>
        public OperatorType OperatorType
        {
            get
            {
                return OperatorType.Selection;
            }
        }

        /// <summary>
        /// 方法名称
        /// </summary>
        public System.Collections.Hashtable FunctionNames
        {
            get
            {
                return m_FunctionNames;
            }
        }
        /// <summary>
        /// 自定义抗体操作方法信息
        /// </summary>
        public AiFuntionInfo CustomAntibodyOperator
        {
            get
            {
                return null;
            }
            // Assigned values are discarded; the getter keeps returning null.
            set
            {

            }
        }

        /// <summary>
        /// 算法标识符
        /// </summary>
        public string AlgorithmIdentifier
        {
            get
            {
                return "AIS.ZENRATOR";
            }
        }

        /// <summary>
        /// 进行操作
        /// </summary>
        /// <param name="nOperatePopulation">操作种群</param>
        /// <param name="nErrorStr">错误信息</param>
        /// <param name="nMethodName">方法名</param>
        /// <returns>执行是否成功</returns>
        public bool Execute(Population nOperatePopulation, ref string nErrorStr, string nMethodName = "")
        {
            // A population that is not a CSPopulation throws here, outside any try block, unlike
            // failures inside ElitistSelection, which come back as false.
            this.m_OperatePopulation = (CSPopulation)nOperatePopulation;
            // Blank or unregistered names fall back to the default, matching Get_Parameters.
            if ((String.IsNullOrWhiteSpace(nMethodName)) || (this.m_FunctionNames.Contains(nMethodName) == false))
            {
                this.m_CurUsedFunctionName = "DefaultSelectionFunction";
            }
            else
            {
                this.m_CurUsedFunctionName = nMethodName;
            }
            // FunctionNames exposes the mutable table, so other names can be registered. Those
            // names reach the return below and report success without touching the population.
            if (this.m_CurUsedFunctionName == "DefaultSelectionFunction")
            {
                return ElitistSelection(ref nErrorStr);
            }
            return true;
        }
        /// <summary>
        /// 初始化参数
        /// </summary>
        public void InitialParameters()
        {
            // Clearing first means a repeated call resets the table to the single default entry
            // and drops any SelectionRatio a caller changed.
            this.m_FunctionNames.Clear();

            //选择克隆因子
            AiFuntionInfo defaultFunction = new AiFuntionInfo();
            defaultFunction.Caption = TextString.DefaultFunction;
            defaultFunction.Description = TextString.SelectionOperaterDes;
            defaultFunction.Name = "DefaultSelectionFunction";
            // Default ratio 0.1, with an extent-type domain from 0.1 to 1 stored as two strings:
            // minimum first, maximum second.
            float selectionRatio = 0.1f;
            System.Collections.Hashtable parameters = new System.Collections.Hashtable();
            AiParameter ratioParameter = new AiParameter();
            string ratioName = "SelectionRatio";
            ratioParameter.Caption = TextString.SelectionRatio;
            ratioParameter.Description = TextString.SelectionRatioDes;
            ratioParameter.Name = ratioName;
            ratioParameter.Value = selectionRatio;
            ratioParameter.Type = ParameterType.enumFloat;
            ratioParameter.DomainType = enumParasDomain.enumDomainExtent;
            String minValue = "0.1";
            String maxValue = "1";
            List<String> domainValues = new List<String>();
            domainValues.Add(minValue);
            domainValues.Add(maxValue);
            ratioParameter.DomainValues = domainValues;
            parameters.Add(ratioName, ratioParameter);
            defaultFunction.Parameters = parameters;
            this.m_FunctionNames.Add(defaultFunction.Name, defaultFunction);
        } 
        /// <summary>
        /// 择优策略方式
        /// </summary>
        /// <param name="nErrorStr">错误信息字符串</param>
        /// <returns>执行成功否</returns>
        private bool ElitistSelection(ref String nErrorStr)
        {
            try
            {
                //获取抽象方法内对象指针
                AiFuntionInfo function = (AiFuntionInfo)this.m_FunctionNames[this.m_CurUsedFunctionName];
                //选择克隆因子
                AiParameter ratioParameter = (AiParameter)function.Parameters["SelectionRatio"];
                // Going through ToString accepts a float, a double or a numeric string. A
                // non-numeric value throws a FormatException, which the catch below turns into
                // false plus the message.
                double dSelectionRatio = Convert.ToDouble(ratioParameter.Value.ToString());
                int nSelectNum = 0;

                CSPopulation population = this.m_OperatePopulation;
                List<Antibody> lsMemAntibodies = population.MemoryAntibodies;
                List<Antibody> lsCurAntibodies = population.Antibodies;
                List<Antibody> lsNewAntibodies = population.NewAntibodies;
                // The population's own list is emptied and refilled in place, so results from a
                // previous call don't accumulate.
                lsNewAntibodies.Clear();
                int nPopulationSize = population.PopulationSize;//父代大小
                // The cast truncates. With PopulationSize 25 and ratio 0.1, 2.5 becomes 2. With
                // PopulationSize 9, 0.9 becomes 0, and the method returns false without setting
                // nErrorStr.
                nSelectNum = (int)(dSelectionRatio * nPopulationSize);//选择优秀子代大小
                if (nSelectNum < 1)
                {
                    return false;
                }
                int nIndexByMem = 0;//下标变量
                int nIndexByCur = 0;//下标变量
                int i = 0;
                while (i < nSelectNum)
                {
                    // Merge step: each pass clones exactly one antibody and advances that list's
                    // index, and ties go to the current antibody. For example, memory affinities
                    // [9, 5], current [7, 6] and nSelectNum 3 give 9 from memory, then 7, then 6
                    // from current.
                    if (nIndexByMem < lsMemAntibodies.Count && nIndexByCur < lsCurAntibodies.Count)
                    {
                        Antibody abMem = lsMemAntibodies[nIndexByMem];
                        Antibody abCur = lsCurAntibodies[nIndexByCur];
                        double dMemAffinityValue = abMem.Affinity;
                        double dCurAffinityValue = abCur.Affinity;
                        if (dMemAffinityValue > dCurAffinityValue)//记忆亲和值大于当前种群亲和值
                        {
                            Antibody abTemp = abMem.Clone();//记忆抗体
                            lsNewAntibodies.Add(abTemp);
                            nIndexByMem++;
                            i++;
                        }
                        else//小于等于,则克隆当前当前抗体
                        {
                            Antibody abTemp = abCur.Clone();//当前抗体
                            lsNewAntibodies.Add(abTemp);
                            nIndexByCur++;
                            i++;
                        }
                    }
                    else
                    {
                        // Once one list is used up, the rest come from the other list in order.
                        // When both are used up the loop breaks, so fewer than nSelectNum
                        // antibodies can result while the method still returns true.
                        if (nIndexByMem == lsMemAntibodies.Count())
                        {
                            if (nIndexByCur < lsCurAntibodies.Count())
                            {
                                Antibody abTemp = lsCurAntibodies[nIndexByCur].Clone();//当前抗体
                                nIndexByCur += 1;
                                lsNewAntibodies.Add(abTemp);
                                i++;
                            }
                            else
                            {
                                break;
                            }
                        }
                        else if (nIndexByCur == lsCurAntibodies.Count)
                        {
                            Antibody abTemp = lsMemAntibodies[nIndexByMem].Clone();//记忆抗体
                            nIndexByMem += 1;
                            lsNewAntibodies.Add(abTemp);
                            i++;
                        }
                    }
                }

                //升序排序
                lsNewAntibodies.Sort(new AntibodyCompare());
                // The Sort above reorders NewAntibodies by AntibodyCompare, so callers see that
                // order rather than the merge order.
                return true;
            }
            catch (System.Exception e)
            {
                // Any exception during selection, including a missing SelectionRatio entry or an
                // empty population list, is reported through nErrorStr instead of propagating.
                nErrorStr = e.Message;
                return false;
            }
        } 
    }
}
