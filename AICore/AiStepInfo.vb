''' <summary>
''' Holds one configured step: an operator, the name of the function it should run, display text, an
''' order value and a step type. Execute hands a population to the operator together with that
''' function name. Each time OperatorInfo is set, the Parameters table is refilled from the operator
''' using whatever CurOperateFunctionName holds at that moment, so the function name must be set
''' before the operator.
''' </summary>
Public Class AiStepInfo
    Private m_OperateMethod As AI.Core.IOperator

    Public Property OperatorInfo() As AI.Core.IOperator
        Get
            Return Me.m_OperateMethod
        End Get
        Set(ByVal value As AI.Core.IOperator)
            Me.m_OperateMethod = value
            ' Replaces the parameter table with the one the operator reports for the current
            ' function name. Assigning Nothing raises an exception here after the field has
            ' already been stored, because the call runs on the new value.
            Me.m_Parameters = Me.m_OperateMethod.Get_Parameters(Me.m_CurOperateFunctionName)
        End Set
    End Property

    ''' <summary>
    ''' Starts empty and is replaced by the table from Get_Parameters on each OperatorInfo
    ''' assignment, so a reference taken before that no longer matches Parameters.
    ''' </summary>
    Private m_Parameters As New Hashtable()
    Public ReadOnly Property Parameters() As Hashtable
        Get
            Return Me.m_Parameters
        End Get
    End Property

    Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal value As String)
            Me.m_Name = value
        End Set
    End Property
    Private m_Name As String = ""

    Public Property Caption() As String
        Get
            Return Me.m_Caption
        End Get
        Set(ByVal value As String)
            Me.m_Caption = value
        End Set
    End Property
    Private m_Caption As String = ""

    Public Property Description() As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal value As String)
            Me.m_Description = value
        End Set
    End Property
    Private m_Description As String = ""

    Public Property CurOperateFunctionName() As String
        Get
            Return Me.m_CurOperateFunctionName
        End Get
        Set(ByVal value As String)
            Me.m_CurOperateFunctionName = value
        End Set
    End Property

    Public Property Order() As Integer
        Get
            Return Me.m_Order
        End Get
        Set(ByVal value As Integer)
            Me.m_Order = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0; this class stores the value and never sorts by it or checks it.
    ''' </summary>
    Private m_Order As Integer = 0
    Private m_CurOperateFunctionName As String = ""

    ''' <summary>
    ''' Step type of the step.
    ''' </summary>
    Private m_StepType As OperatorType = OperatorType.enumCustomOperator
    Public Property OperatorType() As OperatorType
        Get
            Return Me.m_StepType
        End Get
        Set(ByVal value As OperatorType)
            Me.m_StepType = value
        End Set
    End Property

    ''' <summary>
    ''' Execute current step
    ''' </summary>
    ''' <param name="nOperatePopulation">Population</param>
    ''' <param name="nErrorStr">Error string</param>
    ''' <returns>True, false</returns>
    Public Function Execute(ByVal nOperatePopulation As AI.Core.Population, ByRef nErrorStr As String) As Boolean
        ' Returns False without calling the operator when either the population or the operator is
        ' missing, and turns any exception into False. The early returns leave nErrorStr as the
        ' caller passed it.
        Try
            Dim bFinish As Boolean = False
            If nOperatePopulation Is Nothing Then
                Return False
            End If
            If m_OperateMethod Is Nothing Then
                Return False
            End If
            ' The operator's own return value becomes the step's result, and the function name
            ' selects which of its functions runs.
            bFinish = m_OperateMethod.Execute(nOperatePopulation, nErrorStr, Me.m_CurOperateFunctionName)
            Return bFinish
        Catch
            Return False
        End Try
    End Function


    Public Sub New()
        MyBase.New()
    End Sub
End Class
