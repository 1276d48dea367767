''' <summary>
''' Result from data statistic.
''' </summary>
Public Class DataStatisticResult
    Dim m_Name As String
    Dim m_Mean As Double
    Dim m_Minimum As Double
    Dim m_Maximum As Double
    Dim m_Sum As Double
    Dim m_StandardDeviation As Double
    Dim m_Count As Integer

#Region "Construction"
    ''' <summary>
    ''' The numeric fields stay at zero until they are set.
    ''' </summary>
    Public Sub New(ByVal nName As String)
        m_Name = nName
    End Sub
    ''' <summary>
    ''' The argument order is max, min, mean, sum, count, std dev, which differs from the field
    ''' order. Positional calls must follow this order.
    ''' </summary>
    Public Sub New(ByVal nName As String, ByVal nMax As Double, ByVal nMin As Double, ByVal nMean As Double, ByVal nSum As Double, ByVal nCount As Integer, ByVal nStdDev As Double)
        m_Name = nName
        m_Mean = nMean
        m_Minimum = nMin
        m_Maximum = nMax
        m_StandardDeviation = nStdDev
        m_Sum = nSum
        m_Count = nCount
    End Sub
#End Region

    ''' <summary>
    ''' Name of the result.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            ' The name is fixed at construction because the property has no setter.
            Return Me.m_Name
        End Get
    End Property
    ''' <summary>
    ''' Mean value of the result.
    ''' </summary>
    Public Property Mean() As Double
        Get
            Return Me.m_Mean
        End Get
        Set(ByVal value As Double)
            ' Setters store values as given. For example, Mean is not recomputed from Sum and
            ' Count.
            Me.m_Mean = value
        End Set
    End Property
    ''' <summary>
    ''' Sum value of the result.
    ''' </summary>
    Public Property Sum() As Double
        Get
            Return Me.m_Sum
        End Get
        Set(ByVal value As Double)
            Me.m_Sum = value
        End Set
    End Property
    ''' <summary>
    ''' Count of the result.
    ''' </summary>
    Public Property Count() As Integer
        Get
            Return Me.m_Count
        End Get
        Set(ByVal value As Integer)
            Me.m_Count = value
        End Set
    End Property
    ''' <summary>
    ''' Minimum value of the result.
    ''' </summary>
    Public Property Minimum() As Double
        Get
            Return Me.m_Minimum
        End Get
        Set(ByVal value As Double)
            Me.m_Minimum = value
        End Set
    End Property
    ''' <summary>
    ''' Maximum value of the result.
    ''' </summary>
    Public Property Maximum() As Double
        Get
            Return Me.m_Maximum
        End Get
        Set(ByVal value As Double)
            Me.m_Maximum = value
        End Set
    End Property
    ''' <summary>
    ''' Standard deviation of the result.
    ''' </summary>
    Public Property StandardDeviation() As Double
        Get
            Return Me.m_StandardDeviation
        End Get
        Set(ByVal value As Double)
            Me.m_StandardDeviation = value
        End Set
    End Property

End Class
