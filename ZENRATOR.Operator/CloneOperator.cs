/*
 * Provides the clone step of an immune-style algorithm: it registers one clone function,
 * "DefaultCloneFunction", with a CloneFactor parameter, and Execute applies it to a population.
 * The constructor fills the function table through InitialParameters, so Get_Parameters, Execute
 * and Clone can all look up the default entry. Execute stores the population and picks the
 * function name. Clone then reads CloneFactor from that same table entry and appends copies of
 * each new antibody to the population's NewAntibodies list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using ZENRATOR.Lib;
using AI.Core;


namespace ZENRATOR.Operator
{
    public class CloneOperator: IOperator
    {
        #region 私有变量 

        /// <summary>
        /// 当前操作的群体
        /// </summary>
        private CSPopulation m_OperatePopulation = null;
        /// <summary>
        /// 当前最终使用的函数名
        /// </summary>
        private string m_CurUsedFunctionName = "";     
        /// <summary>
        /// 所有函数的名称
        /// </summary>
        private Hashtable m_FunctionNames = new Hashtable();
        #endregion 

        #region 构造函数

        public CloneOperator()
        {
            // Must run before Execute or Get_Parameters, since both cast the
            // "DefaultCloneFunction" entry it adds and dereference it.
            InitialParameters();
        }

        ~CloneOperator()
        {
        }
        #endregion

        #region 私有方法

       
        /// <summary>
        /// 得到参数
        /// </summary>
        /// <returns></returns>
        public Hashtable Get_Parameters(string nFunctionName)
        {
            string ActualFunctionName = "";
            // An empty or unregistered name falls back to the default entry. A null name throws on
            // Trim before this check.
            if (nFunctionName.Trim() != "" && m_FunctionNames.Contains(nFunctionName))
                ActualFunctionName = nFunctionName;
            else
                ActualFunctionName = "DefaultCloneFunction";
            AiFuntionInfo SelectedFunctionInfo = (AiFuntionInfo)m_FunctionNames[ActualFunctionName];
            // Returns the stored parameter table itself. It is the same table Clone reads
            // CloneFactor from on each run.
            return SelectedFunctionInfo.Parameters;
        }
       
        #endregion 

        #region IOperator 成员

        public bool UseCustomAntibodyOperator
        {
            get { return false; }
        }

        public string Name
        {
            get { return "CloneOperator"; }
        }

        public string Caption
        {
            get { return TextString.CloneOperatorCaption; }
        }

        public string Description
        {
            get { return TextString.CloneOperatorDes; }
        }

        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        public OperatorType OperatorType
        {
            get { return OperatorType.Clone; }
        }

        public Hashtable FunctionNames
        {
            get
            {
                return m_FunctionNames;
            }
        }

        public AiFuntionInfo CustomAntibodyOperator
        {
            get
            {
                return null;
            }
            set
            {

            }
        }

        public string AlgorithmIdentifier
        {
            get { return "AIS.ZENRATOR"; }
        }

        public bool Execute(Population nOperatePopulation, ref string nErrorStr,string nMethodName="")
        {
            //进行强制变换
            this.m_OperatePopulation = (CSPopulation)nOperatePopulation;    

            // Only the default name is registered by InitialParameters, so every call currently
            // resolves to "DefaultCloneFunction".
            if(nMethodName.Trim()!="" &&m_FunctionNames.Contains(nMethodName))             
                   m_CurUsedFunctionName = nMethodName;
            else
                   m_CurUsedFunctionName = "DefaultCloneFunction";
           
           
            if (this.m_CurUsedFunctionName == "DefaultCloneFunction")
                return Clone(ref nErrorStr);
                                
           
            return true;
        }

        public void InitialParameters()
        {
            // Clearing first lets a repeated call rebuild the table without a duplicate-key error
            // from Hashtable.Add.
            m_FunctionNames.Clear();
            /***************************初始化缺省功能**************************************/
            AiFuntionInfo DefalutFunction = new AiFuntionInfo();
            DefalutFunction.Caption = TextString.DefaultFunction;
            DefalutFunction.Description = TextString.CloneOperatorDes;
            DefalutFunction.Name = "DefaultCloneFunction";
            //1、初始化参数

            //.clone factor

            float CloneFactor = 0.1f;


            Hashtable DefaultCloneFunctionParameters = new Hashtable();

            AiParameter CloneFactorParameter = new AiParameter();
            string CloneFactor_Name = "CloneFactor";
            CloneFactorParameter.Caption = TextString.CloneFactor;
            CloneFactorParameter.Description = TextString.CloneFactorDes;
            CloneFactorParameter.Name = CloneFactor_Name;
            CloneFactorParameter.Value = CloneFactor;
            CloneFactorParameter.Type = ParameterType.enumDouble;
            // The allowed extent is [0.01, 10], stored as two strings in min, max order. It is not
            // checked against Value here.
            CloneFactorParameter.DomainType = enumParasDomain.enumDomainExtent;
            string CloneFactorMin = "0.01";
            string CloneFactorMax = "10";
            List<string> CloneFactorDomainValue = new List<string>();
            CloneFactorDomainValue.Add(CloneFactorMin);
            CloneFactorDomainValue.Add(CloneFactorMax);
            CloneFactorParameter.DomainValues = CloneFactorDomainValue;

            DefaultCloneFunctionParameters.Add(CloneFactor_Name, CloneFactorParameter);

            DefalutFunction.Parameters = DefaultCloneFunctionParameters;

            m_FunctionNames.Add(DefalutFunction.Name, DefalutFunction);
        }

        #endregion

        #region Operate

        /// <summary>
        /// 克隆操作
        /// </summary>
        /// <returns></returns>
        private bool Clone(ref string nErrorStr)
        {
            try
            {
                AiFuntionInfo SelectedFunction = (AiFuntionInfo)m_FunctionNames[m_CurUsedFunctionName];
                AiParameter ClonfactorPara = ((AiParameter)SelectedFunction.Parameters["CloneFactor"]);
                // Value is converted through its string form, so a float 0.1f becomes the double
                // 0.1.
                double Clonefactor = Convert.ToDouble(ClonfactorPara.Value.ToString());
                int MulAntibodyNum;
                CSPopulation CurPopulation = m_OperatePopulation;
                List<Antibody> MemoryAntibodies = CurPopulation.MemoryAntibodies;
                List<Antibody> Antibodies = CurPopulation.Antibodies;
                List<Antibody> NewAntibodies = CurPopulation.NewAntibodies;
                List<int> PerAntibodyMul = new List<int>();
                // Sorting before cloning fixes which antibody each PerAntibodyMul entry is paired
                // with.
                NewAntibodies.Sort(new AntibodyCompare());
                // The expected copy count depends on the size of the whole network, not on any
                // single antibody.
                MulAntibodyNum = MemoryAntibodies.Count + Antibodies.Count;//计算克隆网络中抗体的总数目
                for (int i = 0; i < NewAntibodies.Count; i++)
                {
                    //计算期望克隆数目
                       double Residual = Clonefactor * MulAntibodyNum;
                       // Every entry gets the same value. Math.Round uses banker's rounding, so a
                       // product of exactly 2.5 gives 2. A product below 0.5 gives 0, which means
                       // no cloning at all.
                       int IntResidual = (int)Math.Round(Residual);
                       PerAntibodyMul.Add(IntResidual);
                }
                int j = 0;
                int i1 = 0;

                //对新生抗体进行克隆

                for (i1 = 0; (j != PerAntibodyMul.Count) && (i1 != NewAntibodies.Count); j++, i1++)
                {
                    if (PerAntibodyMul[j] > 0)
                    {
                        Antibody ca = NewAntibodies[i1];
                        // The original already counts as one copy, so only count - 1 clones are
                        // added. With 3, two clones are appended.
                        for (int i2 = 0; i2 < PerAntibodyMul[j] - 1; i2++)
                        {
                            Antibody tempA = ca.Clone();
                            NewAntibodies.Add(tempA);
                        }
                    }
                    else
                        break;
                }



                // Re-sorting places the appended clones among the originals in comparer order.
                NewAntibodies.Sort(new AntibodyCompare());

                return true;
                
            }
            catch (Exception ex)
            {
                // Any failure inside Clone, such as a missing CloneFactor or an unconvertible
                // value, is reported through nErrorStr and a false result. Clones appended before
                // the failure stay in the list.
                nErrorStr = ex.Message;
                return false;
            }
        }
        #endregion
    }
}
