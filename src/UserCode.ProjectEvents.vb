' Event handlers for this project; Option Compare Text makes the column-name string comparisons
' below case-insensitive. Initialize switches on the global ChangeEdit, DrawCell, AfterLoad,
' DoubleClick and DataColChanged events for every table, so those handlers run for all tables and
' each one filters by column name. AfterOpenProject and AfterLoad mark computed or read-only
' columns, ChangeEdit recomputes totals while a list is typed, and DrawCell styles totals and past
' dates.
Option Compare Text
Imports System.Drawing
Imports Foxtable

Partial Public Module UserCode
    Public Sub AfterOpenProject()
        ' The login form is opened before the main form is hidden.
        GlobalProperties.Forms("用户登录").Open(Int32.MaxValue, Int32.MaxValue)
        GlobalProperties.BaseMainForm.Visible = False

        Dim T As Table = GlobalProperties.Tables("地接")
        Dim c As Col
        For Each c In T.Cols
            ' A header is coloured when the column has an expression or is not editable.
            If c.DataCol.Expression <> Nothing Or c.DataCol.AllowEdit = False Then
                T.SetHeaderCellBackColor(c.Name, Color.Red, 0)
                T.SetHeaderCellForeColor(c.Name, Color.Yellow, 0)
            End If
        Next
    End Sub

    Public Sub MainTableChanged()
        '根据主表来绑定'
        If GlobalProperties.MainTable.Name = "地接.预定导游" Then
            ' Each time 预定导游 becomes the main table, its 日期 choices are rebuilt from the current
            ' 日期 values in 预定行程.
            GlobalProperties.Tables("地接.预定导游").Cols("日期").ComboList = GlobalProperties.DataTables("地接.预定行程").GetComboListString("日期", "", "")
        End If
    End Sub

    Public Sub DataColChanged(ByVal e As Foxtable.DataColEventArgs)
        If e.DataCol.Name = "接待安排" Then
            ' The link id comes from whichever 预定地接 row is current when 接待安排 changes, so editing
            ' with another row selected stores that row's id.
            e.DataRow("接待id") = GlobalProperties.Tables("地接.预定地接").Current("id")
        End If
    End Sub

    '双击打开行内数据窗口。'
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
        ' The form opened is the one named exactly like the double-clicked table.
        GlobalProperties.Forms(e.Table.Name).Open(Int32.MaxValue, Int32.MaxValue)
    End Sub


    Public Sub DrawCell(ByVal e As Foxtable.DrawCellEventArgs)
        Select Case e.Col.Name
            Case "总票费", "总车费", "总住费", "总景费", "总导费", "总地费", "总其他", "总费用"
                ' These total columns always get 样式1, whatever their value.
                e.Style = "样式1"
        End Select
        If e.Col.Name = "接团日期" Then
            ' Only strictly earlier dates are styled; a group received today is not.
            If e.Row("接团日期") < Date.Today Then e.Style = "样式1"
        End If
    End Sub


    '打开链接外部数据源时，修改链接字符串属性'
    Public Sub BeforeConnectOuterDataSource(ByVal e As Foxtable.BeforeConnectOuterDataSourceEventArgs)
        ' Only the source named "user" is redirected, to user.mdb in the project folder.
        If e.Name = "user" Then e.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & e.ProjectPath & "user.mdb;Persist Security Info=False"
    End Sub

    '所有表载入方案前，初始化表的全局事件属性'
    Public Sub Initialize()
        For Each T As DataTable In GlobalProperties.DataTables
            ' /*'
            '* 如下代码行将指定的事件指派给所有的表，您可以按需要复制代码，然后
            '* 指定其他事件，或删除不需要的事件。
            '*'/'
            T.GlobalHandler.ChangeEdit = True
            T.GlobalHandler.DrawCell = True
            T.GlobalHandler.AfterLoad = True
            T.GlobalHandler.DoubleClick = True
            T.GlobalHandler.DataColChanged = True
        Next
    End Sub


    Public Sub ChangeEdit(ByVal e As Foxtable.ChangeEditEventArgs)
        If e.Col.Name = "选择景点" Then
            Dim ss() As String
            Dim str As String = e.Text
            Dim result As Integer
            ' Each comma-separated item is read as name-price, and the price is multiplied by
            ' 人数_大. For example, "A-50,B-30" with 人数_大 of 4 gives (50+30)*4 = 320. Items without a
            ' dash add nothing, so an empty text gives 0, and a price still being typed counts as its
            ' leading digits ("B-" as 0).
            For Each s As String In str.Split(",")
                ss = s.Split("-")
                If ss.Length > 1 Then
                    result = result + CInt(Val(ss(1))) * e.Row("人数_大")
                End If
            Next
            ' The total is overwritten on every keystroke, including with 0 once the list is
            ' cleared.
            e.Row("预总景费") = result
        End If
        ' Same name-price parsing, written to 总回扣.
        If e.Col.Name = "导游_购物" Then
            Dim ss() As String
            Dim str As String = e.Text
            Dim result As Integer
            For Each s As String In str.Split(",")
                ss = s.Split("-")
                If ss.Length > 1 Then
                    result = result + CInt(Val(ss(1))) * e.Row("人数_大")
                End If
            Next
            e.Row("总回扣") = result
        End If
        ' Same parsing again, written to 总加点.
        If e.Col.Name = "导游_加点" Then
            Dim ss() As String
            Dim str As String = e.Text

            Dim result As Integer
            For Each s As String In str.Split(",")
                ss = s.Split("-")
                If ss.Length > 1 Then
                    result = result + CInt(Val(ss(1))) * e.Row("人数_大")
                End If
            Next
            e.Row("总加点") = result
        End If
    End Sub

    Public Sub AfterLoad(ByVal e As Foxtable.LoadEventArgs)
        Dim T As Table = e.Table
        Dim c As Col
        For Each c In T.Cols
            ' Same header rule, applied to the loaded table after each load.
            If c.DataCol.Expression <> Nothing Or c.DataCol.AllowEdit = False Then
                T.SetHeaderCellBackColor(c.Name, Color.Red, 0)
                T.SetHeaderCellForeColor(c.Name, Color.Yellow, 0)
            End If
        Next
    End Sub

End Module
