#Region "Enumeration"

''' <summary>
''' 任务执行的过程中状态
''' </summary>
''' <remarks></remarks>
Public Enum TaskStatus
    ''' <summary>
    ''' Values are set explicitly; none has the value 8, and Finished is 9.
    ''' </summary>
    Ready = 0
    Executing = 1
    Canceling = 2
    Canceled = 3
    Pausing = 4
    Paused = 5
    StepByStep = 6
    ModifyParameters = 7
    Finished = 9
    Free = 10
    Browse = 11
    Running = 12
    Done = 13
    Completed = 14
    [Error] = 15
    ''' <summary>
    ''' Continue through Pause (16 to 20) are values separate from similarly named members such as
    ''' Paused (5) and Canceled (3).
    ''' </summary>
    [Continue] = 16
    Cancel = 17
    ModifyParameter = 18
    NextStep = 19
    Pause = 20
End Enum

#End Region

#Region "TrackCancel Interface"

''' <summary>
''' 操作状态的控制接口定义，定义了进度更新，操作暂停，修改参数，继续操作，取消操作及单步执行四个基本得动作控制
''' </summary>
''' <remarks></remarks>
Public Interface ITrackCancel
    ''' <summary>
    ''' 获取设置宿主数据
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Host() As AiHost
    ''' <summary>
    ''' Task 状态控制，默认的情况下只发生状态改变，由所依赖的Algorithm实现
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property TaskStatus() As TaskStatus
    Sub Cancel()
    Sub NextStep()
    Sub [Continue]()
    Sub Pause()
    Sub ModifiyParameter()
    Sub Reset()
    Property CancelOnClick() As Boolean
    Property CancelOnKeyPress() As Boolean
    Property Progressor As IProgressor
    ''' <summary>
    ''' A plain EventHandler, so the new status is not carried in the event arguments.
    ''' </summary>
    Event TaskStatusChaned As EventHandler
End Interface
#End Region
