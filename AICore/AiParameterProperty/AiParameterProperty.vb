' Wraps an AiParameter as a display entry under a named category. It copies the caption, value,
' description, domain list and type when it is constructed. The domain kind is turned into an
' integer code: 0 for none, 1 for extent and 2 for enumeration. Value is the only writable member,
' and setting it updates both the local copy and the wrapped parameter.
Imports System.ComponentModel
Namespace AiParameterProperty
Public Class AiParameterProperty
    Private m_Parameters As AiParameter
    Private m_ParametersType As ParameterType

    ''' <summary>
    ''' nParameters is dereferenced straight away, so it must not be Nothing; the caption becomes
    ''' Name.
    ''' </summary>
    Public Sub New(ByVal nParameters As AiParameter, ByVal nCategroy As String)
        m_Parameters = nParameters
        m_Catagroy = nCategroy
        sName = m_Parameters.Caption
        objValue = m_Parameters.Value
        ' No setter exists for these two flags, so every instance reports writable and visible.
        bReadOnly = False
        bVisible = True
        m_Description = m_Parameters.Description

        ' The same list instance as the parameter's DomainValues, so changes through either one
        ' show in both.
        m_Domains = m_Parameters.DomainValues

        ' A DomainType that none of these cases match leaves the code at its default of 0.
        Select Case m_Parameters.DomainType
            Case enumParasDomain.enumDomainNone
                m_DomainType = 0
            Case enumParasDomain.enumDomainExtent
                m_DomainType = 1
            Case enumParasDomain.enumDomainEnumeration
                m_DomainType = 2
        End Select
        m_ParametersType = m_Parameters.Type
    End Sub

    Private sName As String = String.Empty
    Private bReadOnly As Boolean = False
    Private bVisible As Boolean = True
    Private m_Description As String = String.Empty
    Private objValue As Object = Nothing
    Private m_Catagroy As String = String.Empty
    Private m_Domains As New List(Of String)
    Private m_DomainType As Integer = 0


    Public ReadOnly Property [ReadOnly]() As Boolean
        Get
            Return bReadOnly
        End Get
    End Property

    Public ReadOnly Property DomainType() As Integer
        Get
            Return m_DomainType
        End Get
    End Property

    Public ReadOnly Property Domains() As List(Of String)
        Get
            Return m_Domains
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return sName
        End Get
    End Property

    Public ReadOnly Property Visible() As Boolean
        Get
            Return bVisible
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return m_Description
        End Get
    End Property

    Public ReadOnly Property Catagroy() As String
        Get
            Return m_Catagroy
        End Get
    End Property


    Public Property Value() As Object
        Get
            Return objValue
        End Get
        Set(ByVal value As Object)
            ' Writes through to the wrapped AiParameter so the edit reaches the parameter itself,
            ' not only this view.
            objValue = value
            m_Parameters.Value = value
        End Set
    End Property


    Public ReadOnly Property ParametersValueType() As ParameterType
        Get
            Return m_ParametersType
        End Get
    End Property
End Class
End Namespace
