Imports System.Xml

#Region "OptimizationProblem Interface"

''' <summary>
''' Optimization problem interface
''' </summary>
''' <remarks></remarks>
Public Interface IOptimizationProblem

    ''' <summary>
    ''' Get encoded Optimization problem length
    ''' </summary>
    ReadOnly Property AntibodyLength As Integer

    ''' <summary>
    ''' Objectives optimized by the problem.
    ''' </summary>
    ReadOnly Property Objectives As List(Of ObjectiveInfo)

    ''' <summary>
    ''' Return False and set nErrorInfo on failure.
    ''' </summary>
    Function InitialProblem(ByRef nErrorInfo As String) As Boolean

    ''' <summary>
    ''' Return False and set nErrorInfo on failure.
    ''' </summary>
    Function Initialization(ByRef nErrorInfo As String) As Boolean

    ''' <summary>
    ''' Get or set Antibody Population corresponding to current problem
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Population() As Population

    ''' <summary>
    ''' Get the optimization problem name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' get classname
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ClassName() As String

    ''' <summary>
    ''' Get the antibody gene data type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property GeneDataType() As String

    ''' <summary>
    ''' Get the optimization problem caption
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Caption() As String

    ''' <summary>
    ''' Get the optimization problem description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Description() As String

    ''' <summary>
    ''' Get the library of current optimization problem
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LibraryName() As String

    ''' <summary>
    ''' Get the Input Information by string pair, string is the name of the input data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Inputs() As Hashtable

    ''' <summary>
    ''' Get the Output Information by string pair, string is the name of the input data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Outputs() As Hashtable

    ''' <summary>
    ''' 定义可选的Operator，以Hashtable返回可选的Operator名称及相应的参数信息
    ''' 
    ''' </summary>
    ReadOnly Property CustomOperators As Hashtable

    ''' <summary>
    ''' Create unencoded antibody
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CreateAb() As Antibody

    ''' <summary>
    ''' evaluate the antibody Fitness
    ''' </summary>
    ''' <param name="Antibody">nAntibody need to be fitness evaluation</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function EvaluateAb(ByRef Antibody As Antibody) As Double

    ''' <summary>
    ''' 根据变异概率对抗体进行变异操作
    ''' </summary>
    ''' <param name="Antibody">变异的抗体</param>
    ''' <param name="nMuatorRate">变异的概率</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MutateAb(ByRef Antibody As Antibody, ByVal nMuatorRate As Double) As Boolean

    ''' <summary>
    ''' 自定义Operator, 由用户定义具体的操作类型
    ''' </summary>
    ''' <param name="Antibody"></param>
    ''' <param name="nOperatorName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CustomOperator(ByRef Antibody As Antibody, nOperatorName As String) As Boolean

    ''' <summary>
    ''' Cross ver operators---------Modifiy following para
    ''' </summary>
    ''' <param name="Antibody1"></param>
    ''' <param name="Antibody2"></param>
    ''' <param name="nCrossTemplate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CrossoverAb(ByRef Antibody1 As Antibody, ByRef Antibody2 As Antibody, nCrossTemplate As List(Of Boolean)) As Boolean

    ''' <summary>
    ''' write antibody to output data,Overload for different output
    ''' </summary>
    ''' <param name="BestAntibodies">antibodies</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function WriteOptimalResult(BestAntibodies As List(Of Antibody)) As Boolean

    ''' <summary>
    ''' AiAlgorithmSettings calls the three Read methods in the order encode, evaluation,
    ''' output, with the Encode, EvaluationFunction and Output elements of ProblemDef. A False
    ''' result stops the load, and nErrorInfo is shown to the user.
    ''' </summary>
    Function ReadEncodeParameters(nEncodeNode As XmlElement, ByRef nErrorInfo As String) As Boolean
    ''' <summary>
    ''' Counterpart of ReadEncodeParameters for writing the same element.
    ''' </summary>
    Function WriteEncodeParameters(nEncodeNode As XmlElement, ByRef nErrorInfo As String) As Boolean

    Function ReadEvaluationParameters(nEvaluationNode As XmlElement, ByRef nErrorInfo As String) As Boolean
    Function WriteEvaluationParameters(nEvaluationNode As XmlElement, ByRef nErrorInfo As String) As Boolean

    Function ReadOutputParameters(nOutputNode As XmlElement, ByRef nErrorInfo As String) As Boolean
    Function WriteOutputParameters(nOutputNode As XmlElement, ByRef nErrorInfo As String) As Boolean

    Function GetCustomEncodeUI() As AiCustomStepUI
    Function GetCustomObjectFuntionUI() As AiCustomStepUI
    Function GetCustomOutputConfigUI() As AiCustomStepUI

    ''' <summary>
    ''' Return False with a message in nErrorStr when the current configuration cannot run.
    ''' </summary>
    Function ValidateConfigure(ByRef nErrorStr As String) As Boolean

    Function UniversalEvolve(ByRef Ab As Antibody, nParas As List(Of Double)) As Boolean

    ''' <summary>
    ''' 定义多目标优化中的多目标加权方法，不需要多目标加权方法的问题不需要设置
    ''' </summary>
    Property MultiObjectiveProcessor As AiMOProcessor

End Interface
#End Region
