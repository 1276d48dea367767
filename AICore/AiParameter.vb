''' <summary>
''' A plain data holder for one algorithm parameter: its name, caption, description, value type,
''' domain kind, domain values and current value. The value is kept as Object. Each property is a
''' direct get/set over its backing field with no checks. Strings start empty, Value starts as
''' Nothing and DomainValues starts as an empty list. DomainValues returns the list itself rather
''' than a copy, so anything that edits the returned list changes this parameter's domain.
''' AiParameterProperty reads these fields when it is built and writes Value back through this
''' class.
''' </summary>
Public Class AiParameter
    Private m_Value As Object = Nothing

    Private m_Name As String = ""
    Private m_Caption As String = ""
    Private m_Description As String = ""
    Private m_ParasDomain As New List(Of String)
    Private m_ParameterType As ParameterType

    Private m_ParasDomainType As enumParasDomain

    Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Property Caption() As String
        Get
            Return m_Caption
        End Get
        Set(ByVal value As String)
            m_Caption = value
        End Set
    End Property

    Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    Property DomainValues() As List(Of String)
        Get
            Return m_ParasDomain
        End Get
        Set(ByVal value As List(Of String))
            m_ParasDomain = value
        End Set
    End Property

    Property Type() As ParameterType
        Get
            Return m_ParameterType
        End Get
        Set(ByVal value As ParameterType)
            m_ParameterType = value
        End Set
    End Property

    Property DomainType() As enumParasDomain
        Get
            Return m_ParasDomainType
        End Get
        Set(ByVal value As enumParasDomain)
            m_ParasDomainType = value
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(ByVal value As Object)
            m_Value = value
        End Set
    End Property

    Public Sub New()

    End Sub
End Class
