/*
 * Applies a problem-defined operator, chosen by name through CustomAntibodyOperator, to every new
 * antibody of a population and then re-sorts the list. The constructor registers one method,
 * DefaultCustomMethod, in the function table. Get_Parameters and Execute both look names up in
 * that table and fall back to this method for a blank or unknown name. Execute casts the
 * population to CSPopulation and hands each antibody in NewAntibodies, with the operator name, to
 * the problem's CustomOperator. It reports the first refusal through nErrorStr.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AI.Core;
using ZENRATOR.Lib;

namespace ZENRATOR.Operator
{
    public class CustomOperator: IOperator
    {

        #region IOperator Members

        /// <summary>
        /// 算子的英文名称
        /// </summary>
        public string Name
        {
            get { return "CustomOperator"; }
        }

        /// <summary>
        /// 自定义算子
        /// </summary>
        public string Caption
        {
            get { return TextString.CustomOperatorCaption; }
        }

        /// <summary>
        /// 用户自定义操作算子（自定义算子）
        /// </summary>
        public string Description
        {
            get { return TextString.CustomOperatorDes; }
        }

        /// <summary>
        /// 返回算子所在的类库名称
        /// </summary>
        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        /// <summary>
        /// Population of the latest Execute call; it stays set after the call returns and is
        /// replaced by the next call.
        /// </summary>
        private CSPopulation m_OperatePopulation = null;
        /// <summary>
        /// 获取方法的参数
        /// </summary>
        /// <param name="nFunctionName"></param>
        /// <returns></returns>
        public System.Collections.Hashtable Get_Parameters(string nFunctionName)
        {
            string curFunctionName = "";
            // A null name throws here at Trim. A blank name, or one not in the table, falls back
            // to the default entry, so the lookup below always asks for a key that
            // InitialParameters registered.
            if ((nFunctionName.Trim() != "") && m_FunctionNames.Contains(nFunctionName))
            {
                curFunctionName = nFunctionName;
            }
            else
            {
                curFunctionName = "DefaultCustomMethod";//算法名称为：DefaultCustomMethod，继续默认使用
            }
            AiFuntionInfo function = (AiFuntionInfo)m_FunctionNames[curFunctionName];
            return function.Parameters;
        }

        /// <summary>
        /// 算子操作类型：用户自定义
        /// </summary>
        public OperatorType OperatorType
        {
            get { return OperatorType.UserDefined; }
        }

        /// <summary>
        /// Method table keyed by method name, with AiFuntionInfo values. FunctionNames hands out
        /// this same table, so entries that callers add or remove change which names Get_Parameters
        /// and Execute accept.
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
            get {  return true; }
        }

        /// <summary>
        /// Null until a caller assigns it. Execute reads its Name for DefaultCustomMethod, so it
        /// must be set before that call; an unset value throws there instead of being reported
        /// through nErrorStr.
        /// </summary>
        AiFuntionInfo m_CustomAntibodyOperator=null;
        /// <summary>
        /// 使用自定义操作：友元操作  Group等
        /// </summary>
        public AiFuntionInfo CustomAntibodyOperator
        {
            get
            {
                return m_CustomAntibodyOperator;
            }
            set
            {
                m_CustomAntibodyOperator = value;
            }
        }

        /// <summary>
        /// 算法约束标识
        /// </summary>
        public string AlgorithmIdentifier
        {
            get { return "AIS.ZENRATOR"; }
        }
        #endregion

        /// <summary>
        /// 当前使用的方法名
        /// </summary>
        private string m_CurUsedFunctionName = "";

        #region 构造方法
        public CustomOperator()
        {
            InitialParameters();
        }
        #endregion
        #region IOperator 接口实现
        public bool Execute(Population nOperatePopulation, ref string nErrorStr, string nMethodName="")
        {
            // The cast throws for a Population that is not a CSPopulation, and the exception
            // leaves Execute because no try block wraps it.
            m_OperatePopulation = (CSPopulation)nOperatePopulation;
            // Matching uses the Hashtable's default string keys, so it is exact and
            // case-sensitive. A name that differs only in case or surrounding spaces falls back to
            // the default.
            if ((nMethodName.Trim() == "") || !m_FunctionNames.Contains(nMethodName))
            {
                m_CurUsedFunctionName = "DefaultCustomMethod";//算法名称为：DefaultCustomMethod，继续默认使用.
            }
            else
            {
                m_CurUsedFunctionName = nMethodName;
            }

            // Any other registered name does nothing here, and Execute still returns true.
            if (m_CurUsedFunctionName=="DefaultCustomMethod")
            {
                // The problem's operator chosen for this step (Step 5 or the settings file).
                string operatorName = m_CustomAntibodyOperator.Name;                     //开始指定的算子名
                IOptimizationProblem problemInfo = m_OperatePopulation.ProblemInfo;      //优化问题类
                List<Antibody> abs = m_OperatePopulation.NewAntibodies;                 //群体的个体
                for (int i = 0; i < abs.Count; i++)
                {
                    Antibody cur = abs[i];
                    bool bCustomOperator=problemInfo.CustomOperator(ref cur, operatorName); //自定义算子
                    if (bCustomOperator == false)
                    {
                        // Stops at the first antibody the problem rejects, so earlier antibodies
                        // stay changed and the list is not re-sorted; the run ends with the error.
                        nErrorStr = string.Format(TextString.ErrorCustomOperatorFailed, operatorName);
                        return false;
                    }
                }
                // The list is re-ordered with AntibodyCompare only after every antibody has been
                // accepted; the early return above skips this sort.
                abs.Sort(new AntibodyCompare());
            }

            return true;
        }
        #endregion

        /// <summary>
        /// 初始化参数
        /// </summary>
        /// <returns></returns>
        public void InitialParameters()
        {
            // Clearing first lets a repeated call rebuild the table instead of Hashtable.Add
            // throwing on the duplicate key.
            m_FunctionNames.Clear();//每次调用先清空

            #region DefaultCustomMethod
            AiFuntionInfo function = new AiFuntionInfo();
            function.Caption =  "CustomOptFunction";
            function.Description = "CustomOptFunction";
            function.Name = "DefaultCustomMethod";

            System.Collections.Hashtable HashPara = new System.Collections.Hashtable();
            // The table starts empty so Get_Parameters returns an object rather than null.
            function.Parameters = HashPara;

            m_FunctionNames.Add(function.Name, function);//把算法添加到算法列表中
            #endregion
        }
    }
}
