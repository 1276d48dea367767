/*
 * Mutates every antibody in a population's NewAntibodies list through the problem's MutateAb,
 * using a rate chosen by one of three registered methods. InitialParameters, run by the
 * constructor, registers DefaultMuation, AdaptiveMutation and MutateAsFixedRate; only the last
 * carries a parameter, MutateRate. Execute resolves a blank or unknown name to DefaultMuation and
 * dispatches to a private method that works on the population saved in the field. The default and
 * adaptive methods give lower-affinity antibodies higher rates, and the adaptive one also shrinks
 * them as generations pass. Each method catches exceptions and returns false with the message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AI.Core;
using ZENRATOR.Lib;

namespace ZENRATOR.Operator
{
    public class MutationOperator : IOperator
    {
        public string Name
        {
            get { return "MutationOperator"; }
        }

        public string Caption
        {
            get{ return TextString.MutationOperatorCaption; }
        }

        public string Description
        {
            get { return TextString.MutationOperatorDes; }
        }

        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        public System.Collections.Hashtable Get_Parameters(string nFunctionName)
        {
            string curFunctionName = "";
            // A null name throws at Trim; blank and unregistered names resolve to DefaultMuation.
            if ((nFunctionName.Trim() != "") && m_FunctionNames.Contains(nFunctionName))
            {
                curFunctionName = nFunctionName;
            }
            else
            {
                curFunctionName = "DefaultMuation";//算法名称为：DefaultMuation，继续默认使用
            }
            AiFuntionInfo function = (AiFuntionInfo)m_FunctionNames[curFunctionName];
            return function.Parameters;
        }

        public OperatorType OperatorType
        {
            get { return AI.Core.OperatorType.Mutator; }
        }

        /// <summary>
        /// Keyed by method name. FunctionNames returns this same table, so a name a caller adds is
        /// accepted by Execute and then does nothing.
        /// </summary>
        System.Collections.Hashtable m_FunctionNames = new System.Collections.Hashtable();
        public System.Collections.Hashtable FunctionNames
        {
            get { return this.m_FunctionNames; }
        }

        public bool UseCustomAntibodyOperator
        {
            get { return false; }
        }

        public AiFuntionInfo CustomAntibodyOperator
        {
            get  { return null; }
            set { }
        }

        public string AlgorithmIdentifier
        {
            get { return "AIS.ZENRATOR"; }
        }

        private CSPopulation m_OperatePopulation = null;

        /// <summary>
        /// 当前使用的变异方法名
        /// </summary>
        private string m_CurUsedFunctionName = "";

        #region 构造方法
        public MutationOperator()
        {
            InitialParameters();
        }
        #endregion
        #region IOperator 接口实现
        public bool Execute(Population nOperatePopulation, ref string nErrorStr, string nMethodName = "")
        {
            // The cast sits outside every try block, so a Population that is not a CSPopulation
            // throws to the caller instead of setting nErrorStr.
            m_OperatePopulation = (CSPopulation)nOperatePopulation;

            if ((nMethodName.Trim() == "") || !m_FunctionNames.Contains(nMethodName))
            {
                m_CurUsedFunctionName ="DefaultMuation" ;
            }
            else
            {
                m_CurUsedFunctionName = nMethodName;
            }

            if (m_CurUsedFunctionName == "DefaultMuation")
            {
                return DefaultMutate(ref nErrorStr);
            }
            else if (m_CurUsedFunctionName=="AdaptiveMutation")
            {
                return AdaptiveMutation(ref nErrorStr);
            }
            else if (m_CurUsedFunctionName == "MutateAsFixedRate")
            {
                return MutateAsFixedRate(ref nErrorStr);
            }
            else
            {
                // Reached only for names added to the table from outside; no mutation happens and
                // true is returned.
                return true;
            }
        }
        private bool MutateAsFixedRate(ref string nErrorStr)
        {
            try
            {
                // Reads the rate from the table on every call rather than caching it.
                AiFuntionInfo curAiFunction = (AiFuntionInfo)m_FunctionNames[m_CurUsedFunctionName];//依据函数名获取函数
                IOptimizationProblem problemInfo = m_OperatePopulation.ProblemInfo;
                List<Antibody> abs = m_OperatePopulation.NewAntibodies;
                AiParameter para = (AiParameter)curAiFunction.Parameters["MutateRate"];
                double dMuRate = System.Convert.ToDouble(para.Value.ToString());
                for (int i = 0; i < abs.Count; i++)
                {
                    Antibody cur = abs[i];
                    problemInfo.MutateAb(ref cur, dMuRate);
                }
                // Only this method sorts after mutating. The default and adaptive methods leave
                // the list in the order it had before MutateAb ran.
                abs.Sort(new AntibodyCompare());
                return true;

            }
            catch (System.Exception ex)
            {
                nErrorStr = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Math.Exp(-2 * (f_i - f_min) / (f_max - f_min)) / (gen + 1)
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        private bool AdaptiveMutation(ref string nErrorStr)
        {
            try
            {
                IOptimizationProblem problemInfo = m_OperatePopulation.ProblemInfo;
                List<Antibody> abs = m_OperatePopulation.NewAntibodies;
                // The sort comes first because the next two lines take the first entry as the
                // maximum affinity and the last as the minimum. An empty list throws at abs[0],
                // which is reported through nErrorStr.
                abs.Sort(new AntibodyCompare());
                double fMax = abs[0].Affinity;
                double fMin = abs[abs.Count - 1].Affinity;
                // If every affinity is equal this is zero, and every antibody then counts as the
                // best.
                double affinityRange = fMax - fMin;
                for (int i = 0; i < abs.Count; i++)
                {
                    Antibody cur = abs[i];
                    // Maps affinity onto 0 for the worst antibody up to 1 for the best, so the
                    // exponent below falls from 0 to -2.
                    double uiK = affinityRange == 0 ? 1 : (cur.Affinity - fMin) / affinityRange;
                    // Example: fMin 2, fMax 10 and affinity 6 give uiK 0.5, and exp(-1) ≈ 0.368.
                    // In generation 3 that is divided by 4, giving ≈ 0.092, while the best
                    // antibody gets ≈ 0.034 and the worst 0.25. Adding 1 keeps generation 0 from
                    // dividing by zero.
                    uiK = Math.Exp(-2 * uiK ) / (m_OperatePopulation.CurGeneration+1);
                    problemInfo.MutateAb(ref cur, uiK);
                }
                return true;
            }
            catch (System.Exception e)
            {
                nErrorStr = e.Message;
                return false;
            }

        }

        /// <summary>
        /// V_(spread,i)=exp(-2*((fit-fmin)/(fmax-fmin)))
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        private bool DefaultMutate(ref string nErrorStr)
        {
            try
            {
                IOptimizationProblem problemInfo = m_OperatePopulation.ProblemInfo;
                List<Antibody> abs = m_OperatePopulation.NewAntibodies;
                // Sorting first lets the first and last entries serve as fMax and fMin. An empty
                // list throws at abs[0] and ends in the catch below.
                abs.Sort(new AntibodyCompare());
                double fMax = abs[0].Affinity;
                double fMin = abs[abs.Count - 1].Affinity;
                // Equal affinities make this zero, and every antibody then counts as the best,
                // just as in the adaptive method.
                double affinityRange = fMax - fMin;
                for (int i = 0; i < abs.Count; i++)
                {
                    Antibody cur = abs[i];
                    double uiK = affinityRange == 0 ? 1 : (cur.Affinity - fMin) / affinityRange;
                    // Rates run from exp(-2) ≈ 0.135 for the best antibody to 1 for the worst.
                    // With fMin 2 and fMax 10, an affinity of 6 gives exp(-1) ≈ 0.368, and unlike
                    // AdaptiveMutation the rate is the same in every generation.
                    uiK = Math.Exp(-2 * uiK );
                    problemInfo.MutateAb(ref cur, uiK);
                }
                return true;
            }
            catch (System.Exception e)
            {
                nErrorStr = e.Message;
                return false;
            }
        }
        #endregion

        /// <summary>
        /// 初始化参数
        /// </summary>
        /// <returns></returns>
        public void InitialParameters()
        {
            // Clearing first keeps the three Hashtable.Add calls below from throwing on duplicate
            // keys when this method runs again.
            m_FunctionNames.Clear();//每次调用先清空

            #region DefaultMuation

            // No parameter table is assigned to this entry or to AdaptiveMutation, since their
            // rates come from affinities alone.
            AiFuntionInfo function = new AiFuntionInfo();
            function.Caption = TextString.DefaultFunction;
            function.Description = TextString.DefaultMutateFunctionDes;
            function.Name = "DefaultMuation";


            m_FunctionNames.Add(function.Name, function);
            #endregion

            #region AdaptiveMutation
            AiFuntionInfo function2 = new AiFuntionInfo();
            function2.Caption = TextString.AdaptiveMutation;
            function2.Description = TextString.AdaptiveMutationDes;
            function2.Name = "AdaptiveMutation";

            m_FunctionNames.Add(function2.Name, function2);
            #endregion

            #region MutateAsFixedRate
            AiFuntionInfo function3 = new AiFuntionInfo();
            function3.Caption = TextString.MutateAsFixedRateFunction;
            function3.Description = TextString.MutateAsFixedRate;
            function3.Name = "MutateAsFixedRate";

            System.Collections.Hashtable HashPara3 = new System.Collections.Hashtable();
            // Default rate. It is stored as a float and converted to double when MutateAsFixedRate
            // reads it.
            float fMuRate=0.1f;
            AiParameter muPara = new AiParameter();
            muPara.Type = ParameterType.enumDouble;
            muPara.Caption = TextString.MutateRate;
            muPara.Description = TextString.MutateRateDes; 
            muPara.Name = "MutateRate";
            muPara.Value = fMuRate;
            muPara.DomainType = enumParasDomain.enumDomainExtent;

            string minValue = "0.001";//最小值
            string maxValue = "0.8";//最大值
            // The domain list holds the lower bound and then the upper bound, both as strings.
            List<string> domainValues = new List<string>();
            domainValues.Add(minValue);
            domainValues.Add(maxValue);
            muPara.DomainValues = domainValues;

            // Stored under the same key that MutateAsFixedRate looks up, so renaming one requires
            // renaming the other.
            HashPara3.Add("MutateRate", muPara);
            function3.Parameters = HashPara3;

            m_FunctionNames.Add(function3.Name, function3);
            #endregion



        }
    }
}
