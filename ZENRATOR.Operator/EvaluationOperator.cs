/*
 * Re-evaluates every antibody in a population's NewAntibodies list through the optimisation
 * problem, then sorts that list. The function table holds a single method,
 * DefaultEvaluationFunction, which InitialParameters builds in the constructor with an empty
 * parameter table. Get_Parameters and Execute fall back to it for blank or unknown names. Execute
 * returns true and never writes nErrorStr, so a problem can only signal a failed evaluation by
 * throwing, and that exception passes to the caller. No custom antibody operator is taken:
 * UseCustomAntibodyOperator is false and the CustomAntibodyOperator setter discards its value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AI.Core;
using ZENRATOR.Lib;

namespace ZENRATOR.Operator
{
    public class EvaluationOperator : IOperator
    {
        #region 属性
        public string Name
        {
            get { return "EvaluationOperator"; }
        }

        public string Caption
        {
            get { return TextString.EvaluationOperatorCaption; }
        }

        public string Description
        {
            get { return TextString.EvaluationOperatorDes; }
        }

        /// <summary>
        /// 返回算子所在的类库名称
        /// </summary>
        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        /// <summary>
        /// 获取方法的参数
        /// </summary>
        /// <param name="nFunctionName"></param>
        /// <returns></returns>
        public System.Collections.Hashtable Get_Parameters(string nFunctionName)
        {
            string curFunctionName = "";
            // A null name throws at Trim; blank and unregistered names fall back to the default
            // entry.
            if ((nFunctionName.Trim() != "") && m_FunctionNames.Contains(nFunctionName))
            {
                curFunctionName = nFunctionName;
            }
            else
            {
                curFunctionName = "DefaultEvaluationFunction";//算法名称为：DefaultEvaluationFunction，继续默认使用
            }
            AiFuntionInfo function = (AiFuntionInfo)m_FunctionNames[curFunctionName];
            return function.Parameters;
        }

        /// <summary>
        /// 算子操作类型：评估
        /// </summary>
        public OperatorType OperatorType
        {
            get { return OperatorType.Evaluator; }
        }

        /// <summary>
        /// Keyed by method name. FunctionNames exposes this same table, so callers can change which
        /// names Execute accepts.
        /// </summary>
        System.Collections.Hashtable m_FunctionNames = new System.Collections.Hashtable();
        /// <summary>
        /// 算子采用的算法名称
        /// </summary>
        public System.Collections.Hashtable FunctionNames
        {
            get { return this.m_FunctionNames; }
        }

        /// <summary>
        /// 使用自定义操作：友元操作 Group等
        /// </summary>
        public bool UseCustomAntibodyOperator
        {
            get { return false; }
        }

        /// <summary>
        /// 使用自定义操作：友元操作  Group等
        /// </summary>
        public AiFuntionInfo CustomAntibodyOperator
        {
            get
            {
                return null;
            }
            // Assignments are ignored, so a later read still returns null.
            set
            {
            }
        }

        /// <summary>
        /// 算法约束标识
        /// </summary>
        public string AlgorithmIdentifier
        {
            get { return "AIS.ZENRATOR"; }
        }
        #endregion 属性

        /// <summary>
        /// Set by each Execute call and kept afterwards.
        /// </summary>
        private CSPopulation m_OperatePopulation = null;
        /// <summary>
        /// 当前使用的评估方法名
        /// </summary>
        private string m_CurUsedFunctionName = "";
        #region 构造方法
        public EvaluationOperator()
        {
            InitialParameters();
        }
        #endregion

        #region IOperator 接口实现
        public bool Execute(Population nOperatePopulation, ref string nErrorStr, string nMethodName = "")
        {
            // Throws InvalidCastException for a Population that is not a CSPopulation; nothing in
            // this method catches it.
            m_OperatePopulation = (CSPopulation)nOperatePopulation;
            if ((nMethodName.Trim() == "") || !m_FunctionNames.Contains(nMethodName))
            {
                m_CurUsedFunctionName ="DefaultEvaluationFunction" ;//算法名称为：DefaultEvaluationFunction，继续默认使用
            }
            else
            {
                m_CurUsedFunctionName = nMethodName;
            }

            // A registered name other than the default skips this block, and the method returns
            // true without evaluating anything.
            if (m_CurUsedFunctionName == "DefaultEvaluationFunction")
            {
                IOptimizationProblem problemInfo = m_OperatePopulation.ProblemInfo;
                List<Antibody> abs = m_OperatePopulation.NewAntibodies;
                for (int i = 0; i < abs.Count; i++)
                {
                    Antibody cur = abs[i];
                    // Evaluation runs for each antibody in list order. Nothing after this call
                    // checks whether it succeeded.
                    problemInfo.EvaluateAb(ref cur);
                }
                // Sorting once after the whole loop, rather than per antibody, orders the list by
                // the state each antibody has after evaluation.
                abs.Sort(new AntibodyCompare());
            }
            

            return true;
        }
       
        #endregion IOperator 接口实现

        /// <summary>
        /// 初始化参数
        /// </summary>
        /// <returns></returns>
        public void InitialParameters()
        {
            // Clearing first keeps Hashtable.Add from throwing on a duplicate key when this method
            // is called again.
            m_FunctionNames.Clear();//每次调用先清空

            #region DefaultEvaluationFunction
            AiFuntionInfo function = new AiFuntionInfo();
            function.Caption = TextString.DefaultFunction;
            function.Description =TextString.EvaluationOperatorDes;
            function.Name = "DefaultEvaluationFunction";

            System.Collections.Hashtable HashPara = new System.Collections.Hashtable();
            function.Parameters = HashPara;

            m_FunctionNames.Add(function.Name, function);//把算法添加到算法列表中
            #endregion



        }







    }
}
