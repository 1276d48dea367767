''' <summary>
''' Holds a function's name, caption, description and a table of parameters. Every field starts
''' filled, with strings set to "" and a new Hashtable, so reading them needs no setup.
''' </summary>
Public Class AiFuntionInfo
  Private m_Name As String = ""
  Public Property Name() As String
    Get
      Return m_Name
    End Get
    Set(ByVal Value As String)
      m_Name = Value
    End Set
  End Property

  Private m_Caption As String = ""
  Public Property Caption() As String
    Get
      Return m_Caption
    End Get
    Set(ByVal Value As String)
      m_Caption = Value
    End Set
  End Property

  Private m_Description As String = ""
  Public Property Description() As String
    Get
      Return m_Description
    End Get
    Set(ByVal Value As String)
      m_Description = Value
    End Set
  End Property

  Private m_Paras As Hashtable = New Hashtable
  Public Property Parameters() As Hashtable
    Get
      Return m_Paras
    End Get
    Set(ByVal Value As Hashtable)
      ' The given table itself is kept, so later changes made through the caller's reference show
      ' here.
      m_Paras = Value
    End Set
  End Property

End Class
