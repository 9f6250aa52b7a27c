' Stand-in for the host program's start: it opens a project folder, raises the project's events in
' UserCode by name, and reads the user's acts as typed commands. Not the real host.
Imports System.Reflection

Public Module Host
    Public Dropdown As WinForm.Form

    Sub Main(args As String())
        Open(args(0))
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            Console.WriteLine("> " & line)
            Try
                Run(line)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.GetBaseException().Message)
            End Try
            line = Console.ReadLine()
        Loop
    End Sub

    Private ReadOnly Property UserCode As Type
        Get
            Return Assembly.Load("App").GetType("UserCode")
        End Get
    End Property

    ''' <summary>Calls the handler of that name, only if UserCode has one.</summary>
    Public Sub Raise(name As String, ParamArray args As Object())
        UserCode.GetMethod(name)?.Invoke(Nothing, args)
    End Sub

    Public Function Shown(value As Object) As String
        Return If(TypeOf value Is Date, Format(value, "yyyy-MM-dd"), Convert.ToString(value))
    End Function

    Public Sub Open(folder As String)
        ProjectPath = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim data As New DataSet
        data.ReadXml(ProjectPath & "Project.xml", XmlReadMode.ReadSchema)
        DataTables.Clear()
        Tables.Clear()
        FormList.Clear()
        CurrentTable = Nothing
        MainTable = Nothing
        For Each base As System.Data.DataTable In data.Tables
            Dim table As New DataTable(base)
            DataTables.Add(table)
            Tables.Add(New Table(table))
            AddHandler base.ColumnChanged,
                Sub(sender, e)
                    If table.GlobalHandler.DataColChanged Then Raise("DataColChanged", New DataColEventArgs With {.DataCol = New DataCol(e.Column), .DataRow = New DataRow(e.Row)})
                End Sub
        Next
        BaseMainForm = New WinForm.Form With {.Name = "main", .Visible = True}
        Dropdown = New WinForm.Form With {.Name = "dropdown"}
        Dropdown.Controls("TreeView1") = New WinForm.TreeView
        Raise("Initialize")
        For Each name In CStr(data.ExtendedProperties("OuterDataSources")).Split(","c)
            Dim e As New BeforeConnectOuterDataSourceEventArgs With {.Name = name, .ProjectPath = ProjectPath}
            Raise("BeforeConnectOuterDataSource", e)
            Console.WriteLine("data source " & name & ": " & e.ConnectionString)
        Next
        Raise("AfterOpenProject")
        Console.WriteLine("main form visible: " & BaseMainForm.Visible)
    End Sub

    ''' <summary>One typed command: the user's act in the host.</summary>
    Public Sub Run(line As String)
        Dim words = line.Split({" "c}, 3)
        Dim arg = line.Substring(words(0).Length).TrimStart()
        Dim table = CurrentTable
        Dim tree As WinForm.TreeView = Dropdown.Controls("TreeView1")
        Select Case words(0)
            Case "open"
                table = Tables(arg)
                CurrentTable = table
                If table.DataTable.GlobalHandler.AfterLoad Then Raise("AfterLoad", New LoadEventArgs With {.Table = table})
                If MainTable IsNot table Then
                    MainTable = table
                    Raise("MainTableChanged")
                End If
            Case "row"
                table.Position = CInt(arg)
            Case "new"
                table.AddNew()
            Case "set"
                Dim text = If(words.Length > 2, words(2), "")
                If table.DataTable.GlobalHandler.ChangeEdit Then Raise("ChangeEdit", New ChangeEditEventArgs With {.Col = table.Cols(words(1)), .Row = table.Current, .Text = text})
                table.Current(words(1)) = If(text = "", Nothing, text)
            Case "dbl"
                If table.DataTable.GlobalHandler.DoubleClick Then Raise("DoubleClick", New RowColEventArgs With {.Table = table})
            Case "show"
                Show(If(arg = "", table, Tables(arg)))
            Case "tree"
                If words.Length > 2 Then tree.BuildTree(words(1), words(2), "", "")
                PrintNodes(tree.Nodes)
            Case Else
                Dim handler = UserCode.GetMethod(words(0))
                If handler Is Nothing Then Throw New ArgumentException("unknown command " & words(0))
                Dim e As Object = Activator.CreateInstance(handler.GetParameters()(0).ParameterType)
                e.Form = Dropdown
                If TypeOf e Is TreeViewEventArgs Then e.Node = tree.Nodes.Find(arg, True).Single()
                Dropdown.DropDownBox.Closed = False
                handler.Invoke(Nothing, {e})
        End Select
    End Sub

    ''' <summary>Columns with header colours and combo lists, then each row with its cells' styles.</summary>
    Private Sub Show(table As Table)
        Console.WriteLine(table.Name & ": " & String.Join(" | ", table.Cols.Select(Function(c) c.Name &
            If(c.HeaderBackColor.IsEmpty, "", " [" & c.HeaderForeColor.Name & " on " & c.HeaderBackColor.Name & "]") &
            If(c.ComboList Is Nothing, "", " {" & c.ComboList & "}"))))
        Dim rows = table.Rows()
        For i = 0 To rows.Count - 1
            Dim cells As New List(Of String)
            For Each col In table.Cols
                Dim e As New DrawCellEventArgs With {.Col = col, .Row = rows(i)}
                If table.DataTable.GlobalHandler.DrawCell Then Raise("DrawCell", e)
                cells.Add(Shown(rows(i)(col.Name)) & If(e.Style Is Nothing, "", " <" & e.Style & ">"))
            Next
            Console.WriteLine(If(i = table.Position, "*", " ") & i & ": " & String.Join(" | ", cells))
        Next
    End Sub

    Private Sub PrintNodes(nodes As System.Windows.Forms.TreeNodeCollection)
        For Each node As System.Windows.Forms.TreeNode In nodes
            Console.WriteLine(node.FullPath)
            PrintNodes(node.Nodes)
        Next
    End Sub
End Module
