/*
 * Stores the run settings of the CSA algorithm (population size, memory antibody ratio, operator
 * steps and stop conditions) and moves them between XML and memory. ReadAlgorithmStepsInfo turns
 * each step element into an AiStepInfo whose operator class is loaded from a DLL under
 * OperatorFolder. It accepts the list only if each of the six counted step types occurs exactly
 * once. ReadParametersInfo fills the stop conditions through ReadTerminateConditions and then the
 * population values, and GenerateConfigureXml writes all of this back under the same element and
 * attribute names. The methods share the inherited m_OperateSteps list, m_Problem and a
 * TerminateCondition object expected to be a CSTerminateCondition, and m_Problem must be set
 * before custom-operator steps are read or a document is generated.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Windows.Forms;
using System.Reflection;
using System.IO;

using AI.Core;

namespace ZENRATOR.Lib
{
    //---------------------------------------------------------------
    // classname    : ZENRATOR.Lib.CSAlgorithmSettings
    // usage        : ZENRATOR 类算法参数
    // date         : 2014-3-5
    // description  : 用于读取配置文件有关CSA算法运行参数
    //---------------------------------------------------------------
    public class CSAlgorithmSettings : AiAlgorithmSettings
    {
        #region attribute
        // 抗体种群规模
        private int m_PopSize = 100;
        // 记忆抗体比例
        private float m_MemoryAbRatio = 0.15f;
        #endregion

        #region property
        // 抗体种群规模
        public int PopulationSize
        {
            get { return m_PopSize; }
            // No range check is made, so a zero or negative size is stored as given and written
            // unchanged into the size attribute by GenerateConfigureXml.
            set { m_PopSize = value; }
        }
        /// 记忆抗体比例
        public float MemoryAbRatio
        {
            get { return m_MemoryAbRatio; }
            // The ratio is not limited to 0..1 here; it is stored as given and written with
            // float.ToString into the MemotryAb attribute.
            set { m_MemoryAbRatio = value; }
        }
        #endregion

        // 插件加载工具
        private AiPluginHelper m_PluginHelper = new AiPluginHelper();

        #region override method
        // The population page is the tool's own wizard step, so no panel is given here.
        public override AiCustomStepUI Get_PopParametersUI()
        {
            return null;
        }

        //---------------------------------------------------------------
        // funcname : CSAlgorithmSettings
        // usage    : 构造函数
        // date     : 2014-05-01
        //---------------------------------------------------------------
        public CSAlgorithmSettings()
            : base()
        {
            // The read and write methods cast TerminateCondition back to CSTerminateCondition, so
            // it must hold that type; any other type makes those casts throw into their catch
            // blocks.
            CSTerminateCondition condition = new CSTerminateCondition();
            // Both folders end in a backslash so that ReadAlgorithmStepsInfo can append a library
            // name and ".dll" directly, for example OperatorFolder + "Lib1" + ".dll" gives a path
            // ending in \Operators\Lib1.dll.
            this.TerminateCondition = condition;
            // 问题文件夹
            this.ProblemFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Problems\\";
            // 算子文件夹
            this.OperatorFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Operators\\";
        }

        //---------------------------------------------------------------
        // funcname : ReadAlgorithmStepsInfo
        // usage    : 读取算法操作过程信息
        // date     : 2014-05-01
        //---------------------------------------------------------------
        public override bool ReadAlgorithmStepsInfo(XmlElement nStepsInfoNode, ref string nErrorStr)
        {
            // Steps are built in document order and appended to m_OperateSteps. Every failure
            // path, explicit or by exception, clears the list, so afterwards it holds either the
            // complete validated list or nothing. Earlier content is discarded at the start in any
            // case.
            try
            {
                // 清空操作过程列表
                m_OperateSteps.Clear();
                // 记录六种算子数
                int selectAbNum = 0;
                // Each counter must end at exactly one. For example, two Clone steps give cloneNum
                // 2, which is rejected with the same NotSetCloneOperator text as a missing Clone
                // step.
                int cloneNum = 0;
                int evaluateAbNum = 0;
                int mutateNum = 0;
                int reselectNum = 0;
                int replaceNum = 0;
                // Walks the child elements of the steps node; comments and text among them are
                // passed over.
                foreach (XmlElement stepElement in nStepsInfoNode.SelectNodes("*"))
                {
                    // 读操作过程节点信息
                    string stepTypeStr = stepElement.GetAttribute("StepType");
                    // Absent attributes do not throw here. Only Library and Class are checked, and
                    // only indirectly, by the file and load checks below.
                    string nameStr = stepElement.GetAttribute("Name");
                    string caption = stepElement.GetAttribute("Caption");
                    string comment = stepElement.GetAttribute("Description");
                    string orderStr = stepElement.GetAttribute("Order");
                    string libName = stepElement.GetAttribute("Library");
                    string className = stepElement.GetAttribute("Class");
                    string functionName = stepElement.GetAttribute("Function");

                    // 是否使用自定义算子
                    bool isCustom = stepElement.HasAttribute("CustomOperator");
                    string customName = "";
                    // The custom flag depends only on the attribute being present, not on its
                    // value.
                    if (isCustom)
                    {
                        customName = stepElement.GetAttribute("CustomOperator");
                    }
                    // 读取算子动态库库
                    string filePath = this.OperatorFolder + libName + ".dll";
                    // The DLL is looked up by file name in OperatorFolder alone, so a library
                    // placed in any other folder is reported as a missing plugin.
                    if (!File.Exists(filePath))
                    {
                        nErrorStr = TextString.ErrorOperatorPluginnotexist;
                        m_OperateSteps.Clear();
                        return false;
                    }
                    // 加载操作动态运算库
                    object libObject = m_PluginHelper.LoadLibrary(filePath, className);
                    // A null result from the plugin helper gets its own error text, distinct from
                    // the missing-file error above.
                    if (libObject == null)
                    {
                        nErrorStr = TextString.ErrorOperatorNotExist;
                        m_OperateSteps.Clear();
                        return false;
                    }
                    // The loaded class must implement IOperator, otherwise this cast throws and
                    // the catch shows the message.
                    IOperator curOperator = (IOperator)libObject;
                    // Reading m_Problem.CustomOperators needs m_Problem to be set; if it is null
                    // the exception goes to the catch and the message box. A name absent from
                    // CustomOperators is passed over silently, and the step is kept with no custom
                    // operator assigned.
                    if (isCustom)
                    {
                        // 使用自定义算子
                        if (this.m_Problem.CustomOperators.Contains(customName))
                        {
                            // The stored entry is cast to AiFuntionInfo, so an entry of another
                            // type throws into the catch.
                            curOperator.CustomAntibodyOperator = (AiFuntionInfo)this.m_Problem.CustomOperators[customName];
                        }
                    }
                    // 读取动态库参数设置值
                    foreach (DictionaryEntry de in curOperator.Get_Parameters(functionName))
                    {
                        // Every parameter the operator reports for this function must be accepted
                        // by Get_ParametersSetting for this step element. The first one that fails
                        // stops the read, and nErrorStr names both the operator and the parameter,
                        // joined with ":" and "-".
                        AiParameter parameter = (AiParameter)de.Value;
                        if (!this.Get_ParametersSetting(stepElement, parameter))
                        {
                            // 缺少必要动态参数
                            nErrorStr = TextString.Operator + ":" + curOperator.Name + "-"
                                     + TextString.Parameter + ":" + parameter.Name + "-" + TextString.ErrorNotSet;
                            m_OperateSteps.Clear();
                            return false;
                        }
                    }
                    // 添加操作过程节点信息
                    AiStepInfo stepInfo = new AiStepInfo();
                    // Caption, Name and Description are copied as read, and empty values are
                    // accepted.
                    stepInfo.Caption = caption;
                    stepInfo.Name = nameStr;
                    stepInfo.Description = comment;
                    // The function name is kept so that GenerateConfigureXml can ask the operator
                    // for the same parameter set when saving.
                    stepInfo.CurOperateFunctionName = functionName;
                    int order = 0;
                    // A missing or non-numeric Order attribute leaves order at 0 rather than
                    // failing.
                    int.TryParse(orderStr, out order);
                    // Steps are not sorted by Order here; m_OperateSteps keeps document order
                    // whatever the Order values are.
                    stepInfo.Order = order;
                    // The loaded operator instance is stored on the step, and GenerateConfigureXml
                    // later reads its Library, Name and parameters from it.
                    stepInfo.OperatorInfo = curOperator;
                    // 操作过程类型
                    OperatorType operateType = OperatorType.BaseOperator;
                    // The numeric StepType codes here must match the reverse mapping in
                    // GenerateConfigureXml. Code "3" maps to ReClone and is counted in mutateNum.
                    // Code "9" and any unknown code become BaseOperator, which is not counted and
                    // so may appear any number of times.
                    switch (stepTypeStr)
                    {
                        // Code "1" is ReSelectAb; when it is missing or repeated, the error given
                        // is NotSetSelectionOperator.
                        case "1":
                            operateType = OperatorType.ReSelectAb;
                            selectAbNum++;
                            break;
                        case "2":
                            operateType = OperatorType.Clone;
                            cloneNum++;
                            break;
                        case "3":
                            operateType = OperatorType.ReClone;
                            mutateNum++;
                            break;
                        case "4":
                            evaluateAbNum++;
                            operateType = OperatorType.Evaluation;
                            break;
                        case "5":
                            reselectNum++;
                            operateType = OperatorType.ReSelection;
                            break;
                        case "6":
                            replaceNum++;
                            operateType = OperatorType.Replace;
                            break;
                        case "9":
                            operateType = OperatorType.BaseOperator;
                            break;
                        default:
                            operateType = OperatorType.BaseOperator;
                            break;
                    }
                    stepInfo.OperatorType = operateType;
                    // 添加操作过程算子
                    m_OperateSteps.Add(stepInfo);
                }
                // 控制算法过程必须包含一个Clone、Evaluation、ReSelection、ReClone、ReSelectAb、Replace操作过程
                if (cloneNum != 1)
                {
                    // The checks run in this order and only the first failure is reported, so a
                    // list missing both Clone and Replace returns only the Clone message.
                    nErrorStr = TextString.NotSetCloneOperator;
                    this.m_OperateSteps.Clear();
                    return false;
                }
                if (selectAbNum != 1)
                {
                    nErrorStr = TextString.NotSetSelectionOperator;
                    this.m_OperateSteps.Clear();
                    return false;
                }
                if (evaluateAbNum != 1)
                {
                    nErrorStr = TextString.NotSetEvaluationOperator;
                    this.m_OperateSteps.Clear();
                    return false;
                }
                if (mutateNum != 1)
                {
                    nErrorStr = TextString.NotSetMutateOperator;
                    this.m_OperateSteps.Clear();
                    return false;
                }
                if (reselectNum != 1)
                {
                    nErrorStr = TextString.NotSetReSelectOperator;
                    this.m_OperateSteps.Clear();
                    return false;
                }
                if (replaceNum != 1)
                {
                    nErrorStr = TextString.NotSetReplaceOperator;
                    this.m_OperateSteps.Clear();
                    return false;
                }

                // Reached only when each of the six counted types appeared exactly once.
                // BaseOperator steps are unlimited, so a valid list has at least six steps.
                return true;
            }
            catch (Exception ex)
            {
                // Errors here are shown in a message box and nErrorStr is left unchanged, unlike
                // the explicit failure paths above.
                MessageBox.Show(ex.Message);
                m_OperateSteps.Clear();
                return false;
            }
        }

        //---------------------------------------------------------------
        // funcname : ReadParametersInfo
        // usage    : 读取算法参数信息
        // date     : 2014-05-01
        //---------------------------------------------------------------
        public override bool ReadParametersInfo(XmlElement nParasInfoNode, ref string nErrorStr)
        {
            // Stop conditions are read first, and if they fail the population values are not
            // touched. Condition fields set before a failure stay set, because they are written
            // straight into the shared object.
            try
            {
                // 读取算法终止条件参数
                CSTerminateCondition condition = (CSTerminateCondition)this.TerminateCondition;
                // A missing Terminate node gives null here, which makes ReadTerminateConditions
                // throw internally and report ErrorCfgFile with a message box.
                XmlElement terminateNode = (XmlElement)nParasInfoNode.SelectSingleNode("./Terminate");
                // condition is the same object as TerminateCondition, so it is updated in place
                // rather than replaced.
                bool res = ReadTerminateConditions(terminateNode, ref nErrorStr, condition);
                if (!res)
                {
                    // nErrorStr has already been set by ReadTerminateConditions.
                    return false;
                }

                // 读取算法测试参数
                XmlElement populationParas = (XmlElement)nParasInfoNode.SelectSingleNode("./Population");
                // A missing Population node returns false without setting nErrorStr.
                if (populationParas == null)
                {
                    return false;
                }
                // Parsing uses the current culture. The attribute name MemotryAb must match the
                // name written in GenerateConfigureXml. A malformed number throws and is reported
                // through the catch.
                m_PopSize = int.Parse(populationParas.GetAttribute("size"));
                // m_PopSize is assigned before this parse, so a bad ratio leaves the new size in
                // place with the old ratio while the method returns false.
                m_MemoryAbRatio = float.Parse(populationParas.GetAttribute("MemotryAb"));
                return true;
            }
            catch (Exception ex)
            {
                // The exception text is appended directly to the fixed prefix.
                nErrorStr = TextString.Readparamtersfaild + ex.Message;
                return false;
            }
        }

        /// 读取算法终止条件
        public override bool ReadTerminateConditions(XmlElement nTerminateInfo, ref string nErrorStr, AiTerminateCondition nTerminateCondition)
        {
            // MaxGeneration is required and read outside the inner try blocks. MaxTime,
            // MaxAffinity and Stagnation are optional, and each sits in its own try whose errors
            // are swallowed, so one bad section does not stop the others. The three use flags are
            // only set to true here and never back to false, so a flag already true on the passed
            // condition stays true when the file says false or leaves the section out.
            try
            {
                // A condition of any other type throws here and is handled by the outer catch.
                CSTerminateCondition condition = (CSTerminateCondition)nTerminateCondition;
                // 读取最大迭代次数
                XmlElement maxGen = (XmlElement)nTerminateInfo.SelectSingleNode("./MaxGeneration");
                if (maxGen == null)
                {
                    // This path sets nErrorStr but shows no message box, unlike the exception path
                    // below.
                    nErrorStr = TextString.ErrorCfgFile;
                    return false;
                }
                string useStr = maxGen.GetAttribute("use");
                int maxGenValue = 100;
                // TryParse writes 0 on failure, so an unparsable value gives MaxGeneration 0, not
                // the initial 100.
                int.TryParse(maxGen.GetAttribute("value"), out maxGenValue);
                // The value is stored without a range check, so 0 or a negative count is accepted.
                condition.MaxGeneration = maxGenValue;

                // 读取最大执行时间
                try
                {
                    XmlElement maxTime = (XmlElement)nTerminateInfo.SelectSingleNode("./MaxTime");
                    if (maxTime != null)
                    {
                        useStr = maxTime.GetAttribute("use");
                        // The comparison ignores case, so "true", "True" and "TRUE" all enable the
                        // limit.
                        if (useStr.ToUpper() == "TRUE")
                        {
                            condition.UseTimelimit = true;
                        }
                        int maxTimeValue = 100;
                        // As with MaxGeneration, an unparsable value yields 0 rather than the
                        // initial 100. The value is read and stored even when use is not true.
                        int.TryParse(maxTime.GetAttribute("value"), out maxTimeValue);
                        condition.MaxExecuteTime = maxTimeValue;
                    }
                }
                catch
                {
                }
                // 读取最大亲和度
                try
                {
                    XmlElement maxAffinity = (XmlElement)nTerminateInfo.SelectSingleNode("./MaxAffinity");
                    if (maxAffinity != null)
                    {
                        useStr = maxAffinity.GetAttribute("use");
                        if (useStr.ToUpper() == "TRUE")
                        {
                            condition.UseAffinityLimit = true;
                        }
                        double maxAffinityValue = 100;
                        // A missing or invalid value gives 0.
                        double.TryParse(maxAffinity.GetAttribute("value"), out maxAffinityValue);
                        condition.MaxAffinity = maxAffinityValue;
                    }
                }
                catch
                {
                }
                // 读取平均亲和度停滞迭代次数参数
                try
                {
                    XmlElement stagnation = (XmlElement)nTerminateInfo.SelectSingleNode("./Stagnation");
                    if (stagnation != null)
                    {
                        string useStallStr = stagnation.GetAttribute("use");
                        if (useStallStr.ToUpper() == "TRUE")
                        {
                            condition.UseStallGeneration = true;
                        }
                        // 停滞代数
                        int stallGenValue = 100;
                        // An unparsable StallGeneration gives 0, not the initial 100. Like the
                        // other values, it is stored even when use is not true.
                        int.TryParse(stagnation.GetAttribute("StallGeneration"), out stallGenValue);
                        condition.StallGeneration = stallGenValue;
                        // 亲和度差异容差
                        double affinityTolerance = 0;
                        // A missing or invalid tolerance gives 0.
                        double.TryParse(stagnation.GetAttribute("AffinityTolerance"), out affinityTolerance);
                        condition.AffinityTolerance = affinityTolerance;
                    }
                }
                catch
                {
                }
                // true is returned even when an optional section threw and was skipped.
                return true;
            }
            catch (Exception ex)
            {
                // Reached only when the node is null or the cast fails. The optional sections
                // cannot get here.
                nErrorStr = TextString.ErrorCfgFile;
                // nErrorStr is set before the box is shown, so the caller gets the fixed text and
                // the user sees the exception message.
                MessageBox.Show(ex.Message);
                return false;
            }
        }
        
        //---------------------------------------------------------------
        // funcname : GenerateConfigureXml
        // usage    : 生成当前算法参数配置文件
        // date     : 2014-05-01
        //---------------------------------------------------------------
        public override XmlDocument GenerateConfigureXml(ref string nErrorStr)
        {
            // A new document is built on each call. The root AIS.ZENRATOR holds ProblemDef,
            // AlgorithmDef and Parameters in that order. ProblemDef receives Encode,
            // EvaluationFunction and Output from the problem's writers, an optional
            // MultiObjectiveProcessor, and an Operators node that lists custom operators.
            // AlgorithmDef receives one StepInfo per step, and Parameters receives Population,
            // Terminate and an empty ConvergenceCurve.
            try
            {
                CSTerminateCondition condition = (CSTerminateCondition)this.TerminateCondition;
                // 配置文件XML
                XmlDocument doc = new XmlDocument();
                // Declares XML version 1.0, UTF-8 encoding and standalone="yes"; the declaration
                // has to be appended before the root element.
                XmlNode node = doc.CreateXmlDeclaration("1.0", "utf-8", "yes");
                doc.AppendChild(node);
                // The root element name and the child names below must match what the settings
                // reader expects when this file is loaded back.
                XmlNode algorithmInfo = doc.CreateElement("AIS.ZENRATOR");
                // XmlDocument accepts a single root element, so all further content is placed
                // below this one.
                doc.AppendChild(algorithmInfo);
                // 问题名称
                XmlAttribute proAttribute = doc.CreateAttribute("name");
                // This is the first place m_Problem is dereferenced, so after ClearSetting the
                // method fails here and returns null with the exception message.
                proAttribute.Value = m_Problem.Name;
                algorithmInfo.Attributes.Append(proAttribute);
                // 问题显示名称
                XmlAttribute nameAttribute = doc.CreateAttribute("Caption");
                nameAttribute.Value = m_Problem.Caption;
                algorithmInfo.Attributes.Append(nameAttribute);
                // 是否显示算法每次迭代额外操作过程
                XmlAttribute logAttribute = doc.CreateAttribute("ShowStepsLog");
                // ShowStepsLog is always written as false, whatever the current setting is.
                logAttribute.Value = "false";
                algorithmInfo.Attributes.Append(logAttribute);

                // 问题定义基本信息
                XmlNode problemInfo = doc.CreateElement("ProblemDef");
                // 算法定义基本信息
                XmlNode algorithmdefInfo = doc.CreateElement("AlgorithmDef");
                // 算法参数信息
                XmlNode paraInfo = doc.CreateElement("Parameters");

                // The three sections are attached in this fixed order before any content is
                // written, and later children are added to them through the held references.
                algorithmInfo.AppendChild(problemInfo);
                algorithmInfo.AppendChild(algorithmdefInfo);
                algorithmInfo.AppendChild(paraInfo);

                // 问题编码
                XmlAttribute libraryAttribute = doc.CreateAttribute("Library");
                libraryAttribute.Value = m_Problem.LibraryName;
                problemInfo.Attributes.Append(libraryAttribute);
                XmlAttribute classAttribute = doc.CreateAttribute("Class");
                classAttribute.Value = m_Problem.ClassName;
                problemInfo.Attributes.Append(classAttribute);

                // 编码参数
                XmlNode encodeNode = doc.CreateElement("Encode");
                // Each section node is attached before its writer runs, so the writer fills a node
                // that is already in the document. A writer failure returns null and drops the
                // whole partial document.
                problemInfo.AppendChild(encodeNode);
                // Each problem writer may fail. Any failure returns null, and its error text has
                // already been placed in nErrorStr.
                bool res = m_Problem.WriteEncodeParameters(encodeNode as XmlElement, ref nErrorStr);
                if (!res)
                {
                    return null;
                }
                // 评估参数
                XmlNode evaluationNode = doc.CreateElement("EvaluationFunction");
                problemInfo.AppendChild(evaluationNode);
                res = m_Problem.WriteEvaluationParameters(evaluationNode as XmlElement, ref nErrorStr);
                if (!res)
                {
                    return null;
                }
                // 输出参数
                XmlNode outputNode = doc.CreateElement("Output");
                problemInfo.AppendChild(outputNode);
                res = m_Problem.WriteOutputParameters(outputNode as XmlElement, ref nErrorStr);
                if (!res)
                {
                    return null;
                }

                //是否需要多目标转换为单目标
                if (m_Problem.Objectives.Count > 1)
                {
                    // 转换算子
                    XmlNode moProcessorNode = doc.CreateElement("MultiObjectiveProcessor");
                    problemInfo.AppendChild(moProcessorNode);
                    // The processor block is written only when there is more than one objective;
                    // with one objective or none the element is left out.
                    AiMOProcessor process = m_Problem.MultiObjectiveProcessor;
                    // 算子编码
                    XmlAttribute lAttribute = doc.CreateAttribute("Library");
                    lAttribute.Value = process.Library;
                    moProcessorNode.Attributes.Append(lAttribute);
                    XmlAttribute cAttribute = doc.CreateAttribute("Class");
                    // The processor's Name goes into Class and its MethodName into Function, the
                    // same Library/Class/Function trio that each step uses.
                    cAttribute.Value = process.Name;
                    moProcessorNode.Attributes.Append(cAttribute);
                    XmlAttribute fAttribute = doc.CreateAttribute("Function");
                    fAttribute.Value = process.MethodName;
                    moProcessorNode.Attributes.Append(fAttribute);
                    // 算子参数
                    foreach (DictionaryEntry de in process.Get_Parameters(process.MethodName))
                    {
                        AiParameter parameter = (AiParameter)de.Value;
                        // write parameter to file
                        XmlNode node1 = doc.CreateElement(parameter.Name);
                        moProcessorNode.AppendChild(node1);
                        XmlAttribute node2 = doc.CreateAttribute("value");
                        // Every parameter value is written as its ToString() result in the current
                        // culture, so the reader must parse it back the same way.
                        node2.Value = parameter.Value.ToString();
                        node1.Attributes.Append(node2);
                    }
                }
                // 算子过程节点
                XmlNode stepNode = doc.CreateElement("Operators");
                // Operators sits inside ProblemDef and receives only the CustomOperator entries,
                // which are written after the step loop; the StepInfo elements go into
                // AlgorithmDef.
                problemInfo.AppendChild(stepNode);
                // 记录新自定义算子
                List<AiFuntionInfo> newFuncs = new List<AiFuntionInfo>();
                // 设置每个算子数据
                for (int i = 0; i < m_OperateSteps.Count; i++)
                {
                    AiStepInfo stepInfo = m_OperateSteps[i];
                    IOperator curOperator = stepInfo.OperatorInfo;
                    AiFuntionInfo customOperatorInfo = null;
                    // 使用自定义算子
                    if (curOperator.UseCustomAntibodyOperator && curOperator.CustomAntibodyOperator != null)
                    {
                        // A custom operator is collected only when both conditions hold. One
                        // shared by two steps is added twice, which gives two CustomOperator
                        // entries with the same Name.
                        newFuncs.Add(curOperator.CustomAntibodyOperator);
                        customOperatorInfo = curOperator.CustomAntibodyOperator;
                    }
                    // 记录操作过程信息
                    XmlNode infoNode = doc.CreateElement("StepInfo");
                    // StepInfo elements follow m_OperateSteps order, so reading the file back
                    // gives the same step sequence.
                    algorithmdefInfo.AppendChild(infoNode);
                    // This is the reverse of the StepType codes in ReadAlgorithmStepsInfo. Keep
                    // the two switches in step when a type is added.
                    string stepTypeStr = "9";
                    switch (stepInfo.OperatorType)
                    {
                        case OperatorType.ReSelectAb:
                            stepTypeStr = "1";
                            break;
                        case OperatorType.Clone:
                            stepTypeStr = "2";
                            break;
                        case OperatorType.ReClone:
                            stepTypeStr = "3";
                            break;
                        case OperatorType.Evaluation:
                            stepTypeStr = "4";
                            break;
                        case OperatorType.ReSelection:
                            stepTypeStr = "5";
                            break;
                        case OperatorType.Replace:
                            stepTypeStr = "6";
                            break;
                        case OperatorType.BaseOperator:
                            stepTypeStr = "9";
                            break;
                        default:
                            stepTypeStr = "9";
                            break;
                    }
                    string nameStr = stepInfo.Name;
                    string caption = stepInfo.Caption;
                    string comment = stepInfo.Description;
                    int order = stepInfo.Order;
                    // Library and Class come from the operator itself, so a reload looks for
                    // OperatorFolder + Library + ".dll" and the class given by the operator's
                    // Name.
                    string libName = curOperator.Library;
                    string className = curOperator.Name;
                    string functionName = stepInfo.CurOperateFunctionName;
                    XmlAttribute node1 = doc.CreateAttribute("StepType");
                    node1.Value = stepTypeStr;
                    infoNode.Attributes.Append(node1);

                    XmlAttribute node2 = doc.CreateAttribute("Name");
                    node2.Value = nameStr;
                    infoNode.Attributes.Append(node2);

                    XmlAttribute node3 = doc.CreateAttribute("Caption");
                    node3.Value = caption;
                    infoNode.Attributes.Append(node3);

                    XmlAttribute node4 = doc.CreateAttribute("Description");
                    node4.Value = comment;
                    infoNode.Attributes.Append(node4);

                    XmlAttribute node5 = doc.CreateAttribute("Order");
                    // Order is written as a plain integer, which int.TryParse reads back on load.
                    node5.Value = order.ToString();
                    infoNode.Attributes.Append(node5);

                    XmlAttribute node6 = doc.CreateAttribute("Library");
                    node6.Value = libName;
                    infoNode.Attributes.Append(node6);

                    XmlAttribute node7 = doc.CreateAttribute("Class");
                    node7.Value = className;
                    infoNode.Attributes.Append(node7);

                    XmlAttribute node8 = doc.CreateAttribute("Function");
                    node8.Value = functionName;
                    infoNode.Attributes.Append(node8);

                    // 自定义算子名称
                    if (customOperatorInfo != null)
                    {
                        // The attribute is written only when a custom operator is attached. On
                        // reading, its presence alone marks the step as custom, and the name is
                        // looked up in the problem's CustomOperators.
                        XmlAttribute node9 = doc.CreateAttribute("CustomOperator");
                        node9.Value = customOperatorInfo.Name;
                        infoNode.Attributes.Append(node9);
                    }

                    // 记录算子参数
                    foreach (DictionaryEntry de in curOperator.Get_Parameters(functionName))
                    {
                        AiParameter parameter = (AiParameter)de.Value;
                        // write parameter to file
                        XmlNode node10 = doc.CreateElement(de.Key.ToString());
                        infoNode.AppendChild(node10);
                        XmlAttribute att2 = doc.CreateAttribute("value");
                        att2.Value = parameter.Value.ToString();
                        node10.Attributes.Append(att2);
                    }
                }

                // 记录算子自动义算子
                for (int i = 0; i < newFuncs.Count; i++)
                {
                    // One element is written per collected custom operator, in step order, with
                    // its parameters as child elements.
                    XmlNode operatorNode = doc.CreateElement("CustomOperator");
                    stepNode.AppendChild(operatorNode);
                    XmlAttribute lAttribute = doc.CreateAttribute("Name");
                    AiFuntionInfo info = newFuncs[i];
                    lAttribute.Value = info.Name;
                    operatorNode.Attributes.Append(lAttribute);
                    foreach (DictionaryEntry de in info.Parameters)
                    {
                        AiParameter parameter = (AiParameter)de.Value;
                        // write parameter to file
                        XmlNode paraNode = doc.CreateElement(de.Key.ToString());
                        operatorNode.AppendChild(paraNode);
                        XmlAttribute paraAttribute = doc.CreateAttribute("value");
                        paraAttribute.Value = parameter.Value.ToString();
                        paraNode.Attributes.Append(paraAttribute);
                    }
                }

                // 算法初始化参数
                XmlNode popNode = doc.CreateElement("Population");
                // 终止条件参数
                XmlNode terminateNode = doc.CreateElement("Terminate");
                // 收敛曲线参数
                XmlNode convergeNode = doc.CreateElement("ConvergenceCurve");
                // ConvergenceCurve is added with no content.
                paraInfo.AppendChild(popNode);
                paraInfo.AppendChild(terminateNode);
                paraInfo.AppendChild(convergeNode);
                // 算法种群参数
                XmlAttribute attSize = doc.CreateAttribute("size");
                // size is written with int.ToString and read back with int.Parse in
                // ReadParametersInfo.
                attSize.Value = m_PopSize.ToString();
                popNode.Attributes.Append(attSize);
                // The attribute spelling matches the name read in ReadParametersInfo.
                XmlAttribute attAb = doc.CreateAttribute("MemotryAb");
                attAb.Value = m_MemoryAbRatio.ToString();
                popNode.Attributes.Append(attAb);

                // 终止参数
                XmlNode itemNode = doc.CreateElement("MaxGeneration");
                terminateNode.AppendChild(itemNode);
                XmlAttribute attUse = doc.CreateAttribute("use");
                // MaxGeneration is always written with use="true". The optional conditions are
                // written only when enabled, so a disabled limit is omitted rather than saved as
                // false.
                attUse.Value = "true";
                itemNode.Attributes.Append(attUse);
                XmlAttribute attValue = doc.CreateAttribute("value");
                // MaxGeneration is written even when it is 0, because ReadTerminateConditions
                // fails without this element.
                attValue.Value = condition.MaxGeneration.ToString();
                itemNode.Attributes.Append(attValue);

                // Each optional limit is written, with use="true" and its value, only when it is
                // enabled.
                if (condition.UseTimelimit)
                {
                    XmlNode itemNode2 = doc.CreateElement("MaxTime");
                    terminateNode.AppendChild(itemNode2);
                    XmlAttribute attUse2 = doc.CreateAttribute("use");
                    attUse2.Value = "true";
                    itemNode2.Attributes.Append(attUse2);

                    XmlAttribute attValue2 = doc.CreateAttribute("value");
                    attValue2.Value = condition.MaxExecuteTime.ToString();
                    itemNode2.Attributes.Append(attValue2);
                }

                if (condition.UseAffinityLimit)
                {
                    XmlNode itemNode3 = doc.CreateElement("MaxAffinity");
                    terminateNode.AppendChild(itemNode3);
                    XmlAttribute attUse3 = doc.CreateAttribute("use");
                    attUse3.Value = "true";
                    itemNode3.Attributes.Append(attUse3);

                    XmlAttribute attValue3 = doc.CreateAttribute("value");
                    // Doubles here and in AffinityTolerance are written with ToString in the
                    // current culture; the reader uses double.TryParse, which gives 0 on text it
                    // cannot read.
                    attValue3.Value = condition.MaxAffinity.ToString();
                    itemNode3.Attributes.Append(attValue3);
                }

                if (condition.UseStallGeneration)
                {
                    XmlNode itemNode4 = doc.CreateElement("Stagnation");
                    terminateNode.AppendChild(itemNode4);
                    XmlAttribute attUse4 = doc.CreateAttribute("use");
                    attUse4.Value = "true";
                    itemNode4.Attributes.Append(attUse4);

                    XmlAttribute attValue4 = doc.CreateAttribute("StallGeneration");
                    attValue4.Value = condition.StallGeneration.ToString();
                    itemNode4.Attributes.Append(attValue4);

                    XmlAttribute attValue5 = doc.CreateAttribute("AffinityTolerance");
                    attValue5.Value = condition.AffinityTolerance.ToString();
                    itemNode4.Attributes.Append(attValue5);
                }
                return doc;
            }
            catch (Exception ex)
            {
                // Any exception, including a null m_Problem, is returned as a null document with
                // its message in nErrorStr.
                nErrorStr = ex.Message;
                return null;
            }
        }

        //---------------------------------------------------------------
        // funcname : LoadDefulatSetting
        // usage    : 加载默认算法参数
        // date     : 2014-05-01
        //---------------------------------------------------------------
        public override void LoadDefulatSetting()
        {
            // These are the same defaults as the field initializers. The new condition object
            // below replaces the old one, so references to the previous object held elsewhere keep
            // their old values.
            m_PopSize = 100;
            m_MemoryAbRatio = 0.15f;
            // Only the population values and the stop conditions are reset. The steps and the
            // problem are kept.
            this.TerminateCondition = new CSTerminateCondition();
        }
        
        //---------------------------------------------------------------
        // funcname : ClearSetting
        // usage    : 清空当前设置
        // date     : 2014-05-01
        //---------------------------------------------------------------
        public override void ClearSetting()
        {
            // Unlike LoadDefulatSetting, this also drops the problem and the step list.
            m_Problem = null;
            // After this, GenerateConfigureXml returns null because m_Problem is null, and
            // ReadAlgorithmStepsInfo fails on any step with a custom operator until a problem is
            // set again.
            m_OperateSteps.Clear();
            m_PopSize = 100;
            m_MemoryAbRatio = 0.15f;
            // A fresh CSTerminateCondition keeps the casts in the read and write methods valid.
            this.TerminateCondition = new CSTerminateCondition();
        }

        #endregion
    }
}
