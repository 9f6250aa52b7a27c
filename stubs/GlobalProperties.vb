' Stand-in for the host program's global properties and event arguments, with only the members
' that the project's code calls. Not the real host.

Public Module GlobalProperties
    Public ProjectPath As String
    Public CurrentTable, MainTable As Table
    Public ReadOnly DataTables As New Named(Of DataTable)
    Public ReadOnly Tables As New Named(Of Table)
    Public BaseMainForm As WinForm.Form
    Friend ReadOnly FormList As New Dictionary(Of String, WinForm.Form)

    ''' <summary>A form is made on first use: its design is the host's data.</summary>
    Public ReadOnly Property Forms(name As String) As WinForm.Form
        Get
            If Not FormList.ContainsKey(name) Then FormList(name) = New WinForm.Form With {.Name = name}
            Return FormList(name)
        End Get
    End Property
End Module

Public Class FormEventArgs
    Public Form As WinForm.Form
End Class

Public Class ControlEventArgs
    Inherits FormEventArgs
End Class

Public Class TreeViewEventArgs
    Inherits FormEventArgs
    Public Node As System.Windows.Forms.TreeNode
End Class

Public Class LoadEventArgs
    Public Table As Table
End Class

Public Class DataColEventArgs
    Public DataCol As DataCol
    Public DataRow As DataRow
End Class

Public Class RowColEventArgs
    Public Table As Table
End Class

Public Class DrawCellEventArgs
    Public Col As Col
    Public Row As Row
    Public Style As String
End Class

Public Class ChangeEditEventArgs
    Public Col As Col
    Public Row As Row
    Public Text As String
End Class

Public Class BeforeConnectOuterDataSourceEventArgs
    Public Name, ProjectPath, ConnectionString As String
End Class
