''' <summary>
''' 定义操作算法类型
''' </summary>
Public Enum enumMOToolType
    ''' <summary>
    ''' MultiObjective is 0 and is therefore the default for an unset field.
    ''' </summary>
    MultiObjective = 0
    SingleObjective = 1
End Enum
