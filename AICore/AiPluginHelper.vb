' Loads an assembly from a file path through reflection and creates instances of its types with
' their parameterless constructors. Types are chosen either by exact simple type name or by the
' name of an interface they implement.
Imports System.Collections
Imports System.Reflection
Public Class AiPluginHelper

    ''' <summary>
    ''' Returns an instance of the first type whose simple Name equals nClassName. It returns
    ''' Nothing if no type matches or if loading or creation fails; on failure the error message is
    ''' also shown in a message box.
    ''' </summary>
    Public Function LoadLibrary(ByVal nLibrary As String, ByVal nClassName As String) As Object
        Dim obj As Object = Nothing

        Try
            Dim assem As Assembly = System.Reflection.Assembly.LoadFrom(nLibrary)
            Dim objTypes As Type() = assem.GetTypes()
            For Each t As Type In objTypes
                If t.Name <> nClassName Then
                    Continue For
                End If
                obj = Activator.CreateInstance(t)
                Exit For
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Return obj
    End Function

    ''' <summary>
    ''' Maps each type's simple Name to a new instance for every type that implements
    ''' nInterfaceName. Errors are swallowed, so on a failure, including a repeated type name, the
    ''' table holds only the entries added before it.
    ''' </summary>
    Public Function FindClasses(ByVal nLibrary As String, ByVal nInterfaceName As String) As Hashtable
        Dim iHTable As New Hashtable

        Try
            Dim assem As Assembly = System.Reflection.Assembly.LoadFrom(nLibrary)
            Dim objTypes As Type() = assem.GetTypes()
            For Each t As Type In objTypes
                Dim nInterefaceType As Type = t.GetInterface(nInterfaceName)
                If nInterefaceType Is Nothing Then
                    Continue For
                End If
                Dim obj As Object = Activator.CreateInstance(t)
                iHTable.Add(t.Name, obj)
            Next
        Catch
        End Try
        Return iHTable
    End Function

End Class
