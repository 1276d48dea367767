#Region "Enumeration"

''' <summary>
''' Operator type enumeration
''' </summary>
Public Enum OperatorType
    ''' <summary>
    ''' Members are numbered from 0 in declaration order. Inserting a member renumbers every
    ''' later one and changes any stored numeric value.
    ''' </summary>
    enumSelectionOperator
    enumClonalOperator
    enumMutationOperator
    enumCrossOverOperator
    enumEvaluationOperator
    enumReSelectOperator
    enumReplacementPopOperator
    enumUpdatePopulationOperator
    enumCustomOperator
    enumMultiObjectiveProcesscor
    enumUpdateParticlePos
    enumUpdatePara
    ''' <summary>
    ''' Other names of the same step types, as the operator plug-ins and the settings file use them.
    ''' </summary>
    Selection = enumSelectionOperator
    ReSelectAb = enumSelectionOperator
    Cloning = enumClonalOperator
    Clone = enumClonalOperator
    Mutation = enumMutationOperator
    Mutator = enumMutationOperator
    ReClone = enumMutationOperator
    Evaluation = enumEvaluationOperator
    Evaluator = enumEvaluationOperator
    ReSelection = enumReSelectOperator
    PopulationRegeneration = enumReplacementPopOperator
    Replace = enumReplacementPopOperator
    Custom = enumCustomOperator
    UserDefined = enumCustomOperator
    BaseOperator = enumCustomOperator
End Enum

#End Region

#Region "IOperator Interface"
''' <summary>
''' IAQOperator interface, all the operator inherited from this interface, overload showing dialog
''' </summary>
''' <remarks></remarks>
Public Interface IOperator

    ''' <summary>
    ''' Get the Operator Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Get the short description of the operator
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Caption() As String

    ''' <summary>
    ''' Get The Operator Description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Description() As String

    ''' <summary>
    ''' Get the Operator library
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Library() As String

    ''' <summary>
    ''' Get the Operator Type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property OperatorType() As OperatorType

    ''' <summary>
    ''' Get Operator obligatory parameters, Depends on the specific problem
    ''' </summary>
    ''' <param name="nFunctionName"></param>
    ''' <returns>保存参数信息的List，由于当前体系下还存在某些支持子类型，如目标函数在子类型情况下，需要输入function的名字来获得相应的Parameters信息</returns>
    ''' <remarks></remarks>
    Function Get_Parameters(nFunctionName As String) As Hashtable

    ''' <summary>
    ''' Get the Operatorspeficic parameters
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property FunctionNames As Hashtable

    ''' <summary>
    ''' 某些算法，如Enumeration，主要用到的Operator为调用其他Operator，这类型的Operator必须设置为两种操作，
    ''' 运行过程使用的Antibody操作方式: Alternate and Enumerate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property UseCustomAntibodyOperator() As Boolean

    ''' <summary>
    ''' Operator used for antibody processing by operators that call other operators.
    ''' </summary>
    Property CustomAntibodyOperator() As AiFuntionInfo
    ''' <summary>
    ''' 表示Operator的依赖标识，如geneticalgorithm，不同的optimization algorithm支持不同的optimization算法，不能一概而论
    ''' 若operator不属于特定的algorithm，则设置为空
    ''' </summary>
    ReadOnly Property AlgorithmIdentifier As String
    ''' <summary>
    ''' operate to change population(individual) state, overload function, Only one antibody as input
    ''' </summary>
    ''' <param name="nOperatePopulation"></param>
    ''' <param name="nErrorStr"></param>
    ''' <param name="nMethodName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Execute(nOperatePopulation As Population, ByRef nErrorStr As String, Optional nMethodName As String = "") As Boolean

    ''' <summary>
    ''' initial parameters of to extern parameters from solution setting xml file
    ''' </summary>
    ''' <remarks></remarks>
    Sub InitialParameters()

End Interface
#End Region
