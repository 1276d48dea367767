''' <summary>
''' Spatial optimization tool(can be MultiObjectiveSpatialOptimization tool or SingleObjectiveSpatialOptimization Tool), Inherited from ssitool in solution framework
''' </summary>
''' <remarks></remarks>
Public Interface ISOTool

    ''' <summary>
    ''' Get The MultiObjectiveSpatialOptimization Tool Name which should be the classname
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' get or set Extension class name 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property AlgorithmName As String

    ''' <summary>
    ''' Get the MultiObjectiveSpatialOptimization Tool Classname
    ''' </summary>
    ReadOnly Property Caption As String

    ''' <summary>
    ''' Get The MultiObjectiveSpatialOptimization Tool Company
    ''' </summary>
    ReadOnly Property Company As String

    ''' <summary>
    ''' Get the MultiObjectiveSpatialOptimization Tool Identifier
    ''' </summary>
    ReadOnly Property Identifier As String

    ''' <summary>
    ''' Get The MultiObjectiveSpatialOptimization Tool Author
    ''' </summary>
    ReadOnly Property Author As String

    ''' <summary>
    ''' Get the MultiObjectiveSpatialOptimization Tool Category
    ''' </summary>
    ReadOnly Property Category As String

    ''' <summary>
    ''' Get the MultiObjectiveSpatialOptimization Tool Version
    ''' </summary>
    ReadOnly Property Version As String

    ''' <summary>
    ''' Get the MultiObjectiveSpatialOptimization Tool Icon
    ''' </summary>
    ReadOnly Property Icon As System.Drawing.Image

    ''' <summary>
    ''' Get the MultiObjectiveSpatialOptimization Tool Description
    ''' </summary>
    ReadOnly Property Description As String

    ''' <summary>
    ''' Get or set tag class name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Tag() As Object

    ''' <summary>
    ''' Get or Set the Tool Host for current MultiObjectiveSpatialOptimization tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Host As AiHost

    ''' <summary>
    ''' Get the steps of current MultiObjectiveSpatialOptimization Algorithms
    ''' </summary>
    ReadOnly Property AlgorithmSteps() As List(Of AiStepInfo)

    ''' <summary>
    ''' 销毁MultiObjectiveSpatialOptimization (Destroy the extension)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DestroyTool() As Boolean

    ''' <summary>
    ''' 启动MultiObjectiveSpatialOptimization (Start the extension)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function StartISOTool(nToolHost As AiHost) As Boolean

    ''' <summary>
    ''' Function to initialize the extension
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function InitializeTool() As Boolean
End Interface
