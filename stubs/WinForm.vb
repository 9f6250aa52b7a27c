' Stand-in for the host program's form controls, with only the members that the project's code
' calls. Not the real host.

Namespace WinForm
    Public Class Form
        Public Name As String
        Public Visible As Boolean
        Public ReadOnly Controls As New Dictionary(Of String, Object)
        Public ReadOnly DropDownBox As New DropDownBox

        Public Sub Open(left As Integer, top As Integer)
            Visible = True
            Console.WriteLine("form " & Name & " opened")
        End Sub
    End Class

    Public Class DropDownBox
        Public Value As Object
        Public Closed As Boolean

        Public Sub CloseDropdown()
            Closed = True
            Console.WriteLine("dropdown closed: " & Host.Shown(Value))
        End Sub
    End Class

    Public Class TreeView
        Inherits System.Windows.Forms.TreeView

        ''' <summary>One level per column of "a|b"; each node is keyed by its full path.</summary>
        Public Sub BuildTree(table As String, cols As String, filter As String, sort As String)
            Nodes.Clear()
            For Each r As System.Data.DataRow In GlobalProperties.DataTables(table).Base.Select(filter, sort)
                Dim level = Nodes, path = ""
                For Each col In cols.Split("|"c)
                    path &= If(path = "", "", PathSeparator) & r(col).ToString()
                    If Not level.ContainsKey(path) Then level.Add(path, r(col).ToString())
                    level = level(path).Nodes
                Next
            Next
        End Sub
    End Class
End Namespace
