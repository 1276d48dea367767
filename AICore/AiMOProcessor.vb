''' <summary>
''' 定义多目标优化中的多目标加权方法
''' </summary>
''' <remarks></remarks>
Public Interface AiMOProcessor
    ReadOnly Property Name As String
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
    '''  是否为基于权重的加权算法，若为基于权重的加权算法，则在Xml中可见权重输入，否则不可见
    ''' </summary>
    ReadOnly Property WeightBased() As Boolean

    ''' <summary>
    ''' Returns the parameters for the named function, keyed like IOperator.Get_Parameters.
    ''' </summary>
    Function Get_Parameters(nFunctionName As String) As Hashtable
    ''' <summary>
    ''' 返回多目标加权算法中需要注册的目标函数Hashtable, 以functionName-ObjectiveInfo返回
    ''' 若不存在需要注册的Objective,返回Nothing，否则返回要优化的目标名字列表
    ''' </summary>
    ReadOnly Property FunctionNames As Hashtable

    ''' <summary>
    ''' Selects the weighting method. Unlike IOperator.Execute, Execute takes no method name
    ''' argument.
    ''' </summary>
    Property MethodName As String
    Function Execute(nOperatePopulation As Population, ByRef nErrorStr As String) As Boolean

    ''' <summary>
    ''' Receives the problem whose objectives are to be weighted.
    ''' </summary>
    Sub InitialParameters(nMOProblem As IOptimizationProblem)

End Interface
