''' <summary>
''' Base for stop rules of an iterative run: a subclass decides in Terminate, from the current
''' generation and affinity, whether to stop, using the limits held here. The defaults are 100
''' generations and 60 for the time limit, with the time limit switched off.
''' </summary>
Public MustInherit Class AiTerminateCondition
#Region "Private Variables"
    Private m_MaxGeneration As Integer = 100
    Private m_MaxExecuteTime As Integer = 60
    Private m_UseMaxGeneration As Boolean = True
    Private m_UseMaxTime As Boolean = False
#End Region
#Region "Interfaces"
    ''' <summary>
    ''' Terminate the tasks based on the properties.
    ''' </summary>
    ''' <returns>True or false.</returns>
    Public MustOverride Function Terminate(ByVal nCurGeneration As Integer, ByVal nCurAff As Double) As Boolean
    ''' <summary>
    ''' Neither limit is range-checked, so zero or negative values are stored as given.
    ''' </summary>
    Public Property MaxGeneration() As Integer
        Get
            Return Me.m_MaxGeneration
        End Get
        Set(ByVal value As Integer)
            Me.m_MaxGeneration = value
        End Set
    End Property
    Public Property MaxExecuteTime() As Integer
        Get
            Return Me.m_MaxExecuteTime
        End Get
        Set(ByVal value As Integer)
            Me.m_MaxExecuteTime = value
        End Set
    End Property
    ''' <summary>
    ''' Reports True in every case, whatever m_UseMaxGeneration holds.
    ''' </summary>
    Public ReadOnly Property UseMaxGeneration() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Property UseTimelimit() As Boolean
        Get
            Return Me.m_UseMaxTime
        End Get
        Set(ByVal value As Boolean)
            Me.m_UseMaxTime = value
        End Set
    End Property
#End Region

End Class
