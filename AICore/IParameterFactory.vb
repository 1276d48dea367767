#Region "Enumeration"

''' <summary>
''' 参数类型定义
''' </summary>
''' <remarks></remarks>
Public Enum ParameterType
    ''' <summary>
    ''' enumFloat is 0, so an unset ParameterType field reads as enumFloat, not enumString.
    ''' </summary>
    enumFloat
    enumInt
    enumDouble
    enumString
    enumObject
End Enum

''' <summary>
''' 参数域定义类型，定义参数域的取值范围，包括一个范围或者枚举值
''' </summary>
''' <remarks></remarks>
Public Enum enumParasDomain
    ''' <summary>
    ''' enumDomainEnumeration domains are read as a minimum and maximum, and enumDomainExtent
    ''' domains as a list of choices.
    ''' </summary>
    enumDomainNone = 0
    enumDomainEnumeration = 1
    enumDomainExtent = 2
End Enum

#End Region
