' Event handlers for Foxtable forms, in four groups: AfterLoad handlers fill a TreeView,
' NodeMouseClick handlers copy a picked record into a row, Click handlers export Excel reports,
' and small Click handlers open views of 地接 or add and delete rows. Each tree has two levels, 省份
' above a company or person name. Its click handler splits the clicked node's path back into those
' two keys, finds the matching source row, copies selected columns into the target row, then
' closes the dropdown. With Option Compare Text, string comparisons in this file, such as the
' table-name test, ignore case.
Option Compare Text
Imports Foxtable

Partial Public Module UserCode

    Public Sub AfterLoad_01963087(ByVal e As Foxtable.FormEventArgs)
        '自动搜索显示旅行社
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        ' BuildTree makes one root per distinct 省份 and one child per 公司名 under it, and
        ' NodeMouseClick_a13f6d3c expects that two-level path when it splits a 旅行社 node.
        treeView1.BuildTree("旅行社", "省份|公司名", "", "")
    End Sub

    ''' <summary>
    ''' Fills the 订车单 template, saves the result under Reports, then opens that copy in a new Excel
    ''' instance so the user can see and edit it.
    ''' </summary>
    Public Sub Click_04983972(ByVal e As Foxtable.ControlEventArgs)
        ' Lets pending window messages, such as the button repaint, run before the template build
        ' blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\订车单.xls"
        OutPutFile = GlobalProperties.ProjectPath & "Reports\订车单.xls"

        ' Reads the template from Attachments and writes the built copy elsewhere, so the template
        ' itself stays unfilled and can be reused on the next click.
        book = New Foxtable.XLS.Book(FileName)
        ' Build fills the template with current data, and Save must follow it, because Excel opens
        ' the saved file rather than this in-memory book.
        book.Build()
        ' An existing report with the same name in Reports is replaced, so each click shows the
        ' latest data.
        book.Save(OutPutFile)

        ' Each click starts its own Excel instance, so several exports leave several Excel
        ' windows.
        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        ' Excel interop collections are 1-based, so index 1 is the first worksheet of the saved
        ' report.
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        ' Sizes every column and row to the generated contents, whose lengths depend on the data.
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        ' Excel starts hidden through interop, and only this line shows the formatted workbook.
        oExcel.Visible = True

    End Sub

    ''' <summary>
    ''' Same export sequence as Click_04983972, using the 陪同计划 template and output name.
    ''' </summary>
    Public Sub Click_0553011d(ByVal e As Foxtable.ControlEventArgs)
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\陪同计划.xls"
        OutPutFile = GlobalProperties.ProjectPath & "Reports\陪同计划.xls"
        book = New Foxtable.XLS.Book(FileName)
        book.Build()
        book.Save(OutPutFile)

        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        oExcel.Visible = True
    End Sub

    ''' <summary>
    ''' Fills the current row of the focused table from the 票务 row matching the clicked node, then
    ''' sets and closes the dropdown.
    ''' </summary>
    Public Sub NodeMouseClick_14d52754(ByVal e As TreeViewEventArgs)
        ' Root nodes (provinces) are level 0, so only a company node copies data, and a province
        ' click leaves the dropdown open.
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            ' A path such as A\B splits into strs(0) = A, the province, and strs(1) = B, the
            ' company, which match the two levels built by BuildTree.
            strs = str.Split("\")    '分解字符串，变为数组
            ' The values go into whichever row is current in the table that has focus, meaning the
            ' row being edited.
            r = GlobalProperties.CurrentTable.Current   '获取当前行对象
            ' Single quotes are doubled so a name like O'Hara becomes 'O''Hara' inside the filter,
            ' and with index 0 Find returns the first matching row.
            dr = GlobalProperties.DataTables("票务").Find("省份 = '" & strs(0).Replace("'", "''") & "' And 公司名 = '" & strs(1).Replace("'", "''") & "'", "", 0)
            ' When nothing matches, the row keeps its old values but the dropdown still closes
            ' below.
            If dr IsNot Nothing Then
                r("公司名") = dr("公司名")
                r("人头") = dr("人头")
                r("提成") = dr("提成")
                r("购物id") = dr("购物id")
                e.Form.DropDownBox.Value = r("公司名")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    Public Sub AfterLoad_1507aac0(ByVal e As Foxtable.FormEventArgs)
        '自动搜索显示景区
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        treeView1.BuildTree("景区", "省份|公司名", "", "")
    End Sub

    Public Sub AfterLoad_29609bf7(ByVal e As Foxtable.FormEventArgs)
        '自动搜索显示票务
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        treeView1.BuildTree("票务", "省份|公司名", "", "")
    End Sub

    ''' <summary>
    ''' Same pattern for 导游, except the second tree level and the match column are 姓名, and four
    ''' fields are copied.
    ''' </summary>
    Public Sub NodeMouseClick_29ae3c22(ByVal e As TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            strs = str.Split("\")    '分解字符串，变为数组
            r = GlobalProperties.CurrentTable.Current   '获取当前行对象
            ' The 姓名 column here must match the second level given to BuildTree in
            ' AfterLoad_e21f53f7.
            dr = GlobalProperties.DataTables("导游").Find("省份 = '" & strs(0).Replace("'", "''") & "' And 姓名 = '" & strs(1).Replace("'", "''") & "'", "", 0)
            If dr IsNot Nothing Then
                r("姓名") = dr("姓名")
                r("挂账") = dr("挂账")
                r("手机") = dr("手机")
                r("导游id") = dr("导游id")
                e.Form.DropDownBox.Value = r("姓名")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for 酒店, copying its star rating, both prices, id and 挂账 into the current row.
    ''' </summary>
    Public Sub NodeMouseClick_2d73d7cb(ByVal e As TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            strs = str.Split("\")    '分解字符串，变为数组
            r = GlobalProperties.CurrentTable.Current   '获取当前行对象
            dr = GlobalProperties.DataTables("酒店").Find("省份 = '" & strs(0).Replace("'", "''") & "' And 公司名 = '" & strs(1).Replace("'", "''") & "'", "", 0)
            If dr IsNot Nothing Then
                r("公司名") = dr("公司名")
                r("星级") = dr("星级")
                r("标间_价") = dr("标间_价")
                r("司陪床_价") = dr("司陪床_价")
                r("酒店id") = dr("酒店id")
                r("挂账") = dr("挂账")
                e.Form.DropDownBox.Value = r("公司名")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    ''' <summary>
    ''' Runs on hover instead of form load, so the hotel tree is rebuilt from 酒店 each time the mouse
    ''' rests on the control.
    ''' </summary>
    Public Sub MouseHover_2d73d7cb(ByVal e As Foxtable.ControlEventArgs)
        '自动搜索显示酒店
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        treeView1.BuildTree("酒店", "省份|公司名", "", "")

    End Sub

    ''' <summary>
    ''' Switches the 地接 table to its saved 实际利润 view, and the other OpenView buttons below switch to
    ''' 全部, 快速报价 and 统计.
    ''' </summary>
    Public Sub Click_4b1666ef(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("地接").OpenView("实际利润")
    End Sub

    Public Sub AfterLoad_4fb3b747(ByVal e As Foxtable.FormEventArgs)
        '自动搜索显示车队
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        treeView1.BuildTree("车队", "省份|公司名", "", "")
    End Sub

    Public Sub Click_57150252(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("地接").OpenView("全部")
    End Sub

    Public Sub AfterLoad_6a64e1de(ByVal e As Foxtable.FormEventArgs)
        '自动搜索显示餐厅
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        treeView1.BuildTree("餐厅", "省份|公司名", "", "")
    End Sub

    ''' <summary>
    ''' Adds a row to the focused table and sets its 日期 from the previous current row, or from the
    ''' parent 地接 record when no row is current.
    ''' </summary>
    Public Sub Click_822071c3(ByVal e As Foxtable.ControlEventArgs)
        ' Read before AddNew, so r is the row that was current at the click, which may differ from
        ' the new row afterwards.
        Dim r As Row = GlobalProperties.CurrentTable.Current
        Dim nr As Row = GlobalProperties.CurrentTable.AddNew()
        Dim pr, sr As DataRow

        If r IsNot Nothing Then
            ' A current row dated D gives the new row D plus one day, so adding rows repeatedly
            ' fills consecutive days.
            nr("日期") = r("日期").AddDays(1)

        Else
            ' With no current row, the date comes from the 地接 parent's 接团日期, so the first row
            ' starts on the tour's arrival day.
            pr = nr.DataRow.GetParentRow("地接")
            nr("日期") = pr("接团日期")
        End If

        ' Only tables with a 送团日期 column get the parent's 送团日期, so the same button works on tables
        ' without that column.
        If GlobalProperties.CurrentTable.Cols.Contains("送团日期") Then
            sr = nr.DataRow.GetParentRow("地接")
            nr("送团日期") = sr("送团日期")
        End If

    End Sub

    ''' <summary>
    ''' Same pattern for 景区, copying only the name and 景区id.
    ''' </summary>
    Public Sub NodeMouseClick_87bc44f3(ByVal e As TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            strs = str.Split("\")    '分解字符串，变为数组
            r = GlobalProperties.CurrentTable.Current   '获取当前行对象
            dr = GlobalProperties.DataTables("景区").Find("省份 = '" & strs(0).Replace("'", "''") & "' And 公司名 = '" & strs(1).Replace("'", "''") & "'", "", 0)
            If dr IsNot Nothing Then
                r("公司名") = dr("公司名")
                r("景区id") = dr("景区id")
                e.Form.DropDownBox.Value = r("公司名")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    Public Sub NodeMouseClick_a13f6d3c(ByVal e As TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            strs = str.Split("\")    '分解字符串，变为数组
            r = GlobalProperties.CurrentTable.Current   '获取当前行对象
            ' The lookup runs whichever table has focus, but the test below decides whether
            ' anything is written.
            dr = GlobalProperties.DataTables("旅行社").Find("省份 = '" & strs(0).Replace("'", "''") & "' And 公司名 = '" & strs(1).Replace("'", "''") & "'", "", 0)
            ' Fields are written only when the current table is 地接 and the agency is found; otherwise
            ' the click just closes the dropdown.
            If GlobalProperties.CurrentTable.Name = "地接" AndAlso dr IsNot Nothing Then
                r("公司名") = dr("公司名")
                r("旅行社id") = dr("旅行社id")
                e.Form.DropDownBox.Value = r("公司名")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for 车队, but it always writes to the current row of 预定车辆, whatever table has
    ''' focus.
    ''' </summary>
    Public Sub NodeMouseClick_aa4b0ed9(ByVal e As TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            strs = str.Split("\")    '分解字符串，变为数组
            ' Uses a fixed table instead of CurrentTable, so the dropdown fills 预定车辆 even when a
            ' different table has focus.
            r = GlobalProperties.Tables("预定车辆").Current   '获取当前行对象
            dr = GlobalProperties.DataTables("车队").Find("省份 = '" & strs(0).Replace("'", "''") & "' And 公司名 ='" & strs(1).Replace("'", "''") & "'", "", 0)
            If dr IsNot Nothing Then
                r("公司名") = dr("公司名")
                r("车队id") = dr("车队id")
                e.Form.DropDownBox.Value = r("公司名")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub


    Public Sub Click_b9c3a054(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("地接").OpenView("快速报价")
    End Sub

    ''' <summary>
    ''' Same export sequence as Click_04983972, using the 陪同支付 template and output name.
    ''' </summary>
    Public Sub Click_ba2a5195(ByVal e As Foxtable.ControlEventArgs)
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\陪同支付.xls"
        OutPutFile = GlobalProperties.ProjectPath & "Reports\陪同支付.xls"
        book = New Foxtable.XLS.Book(FileName)
        book.Build()
        book.Save(OutPutFile)

        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        oExcel.Visible = True
    End Sub

    ''' <summary>
    ''' Deletes the focused table's current row only when one exists, so a click with no selection
    ''' does nothing.
    ''' </summary>
    Public Sub Click_c111ac22(ByVal e As Foxtable.ControlEventArgs)
        If GlobalProperties.CurrentTable.Current IsNot Nothing Then GlobalProperties.CurrentTable.Current.Delete()
    End Sub

    ''' <summary>
    ''' Same export sequence as Click_04983972, using the 确认单 template and output name.
    ''' </summary>
    Public Sub Click_ce94573a(ByVal e As Foxtable.ControlEventArgs)
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\确认单.xls"
        OutPutFile = GlobalProperties.ProjectPath & "Reports\确认单.xls"

        book = New Foxtable.XLS.Book(FileName)
        book.Build()
        book.Save(OutPutFile)

        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        oExcel.Visible = True
    End Sub


    ''' <summary>
    ''' Same export sequence as Click_04983972, using the 票款结算 template and output name.
    ''' </summary>
    Public Sub Click_d6123cf3(ByVal e As Foxtable.ControlEventArgs)
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\票款结算.xls"
        OutPutFile = GlobalProperties.ProjectPath & "Reports\票款结算.xls"
        book = New Foxtable.XLS.Book(FileName)
        book.Build()
        book.Save(OutPutFile)

        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        oExcel.Visible = True
    End Sub

    ''' <summary>
    ''' Fills the 客户 current row from 行政区域, matching the two path parts against 省市 and 县市 instead of
    ''' 省份 and 公司名.
    ''' </summary>
    Public Sub NodeMouseClick_d908fd43(ByVal e As TreeViewEventArgs)
        If e.Node.Level = 1 Then
            Dim str As String = e.Node.FullPath      '获取节点的全路径
            Dim dr As DataRow
            Dim strs() As String
            Dim r As Row
            strs = str.Split("\")    '分解字符串，变为数组
            r = GlobalProperties.Tables("客户").Current   '获取当前行对象
            ' The node path must be 省市\县市 for this lookup to find a row.
            dr = GlobalProperties.DataTables("行政区域").Find("省市 = '" & strs(0).Replace("'", "''") & "' And 县市 = '" & strs(1).Replace("'", "''") & "'", "", 0)
            If dr IsNot Nothing Then
                r("省市") = dr("省市")
                r("县市") = dr("县市")
                r("区号") = dr("区号")
                r("邮编") = dr("邮编")

                ' The dropdown shows the 县市 value, not the province, although both are copied into
                ' the row.
                e.Form.DropDownBox.Value = r("县市")   '为下拉控件赋值，在这设置TreeView的值可以自动绑定到表格中
            End If
            e.Form.DropDownBox.CloseDropdown()
        End If
    End Sub

    ''' <summary>
    ''' Same export sequence as Click_04983972, using the 团款结算 template and output name.
    ''' </summary>
    Public Sub Click_e1af8596(ByVal e As Foxtable.ControlEventArgs)
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\团款结算.xls"
        OutPutFile = GlobalProperties.ProjectPath & "Reports\团款结算.xls"

        book = New Foxtable.XLS.Book(FileName)
        book.Build()
        book.Save(OutPutFile)

        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        oExcel.Visible = True

    End Sub

    Public Sub AfterLoad_e21f53f7(ByVal e As Foxtable.FormEventArgs)
        '自动搜索显示导游
        Dim treeView1 As WinForm.TreeView = e.Form.Controls("TreeView1")
        ' This tree uses 姓名 as its second level, which NodeMouseClick_29ae3c22 relies on when it
        ' matches the clicked node.
        treeView1.BuildTree("导游", "省份|姓名", "", "")
    End Sub

    ''' <summary>
    ''' Same export sequence as Click_04983972, using the 出团通知 template.
    ''' </summary>
    Public Sub Click_e94c2bc1(ByVal e As Foxtable.ControlEventArgs)
        System.Windows.Forms.Application.DoEvents()

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim book As Foxtable.XLS.Book
        Dim Cel As Microsoft.Office.Interop.Excel.Range
        Dim OutPutFile As String
        Dim FileName As String = GlobalProperties.ProjectPath & "Attachments\出团通知.xls"
        ' The output name differs from the template name, so Excel opens Reports\cttz.xls rather
        ' than a file named after the template.
        OutPutFile = GlobalProperties.ProjectPath & "Reports\cttz.xls"

        book = New Foxtable.XLS.Book(FileName)
        book.Build()
        book.Save(OutPutFile)

        oExcel = New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(OutPutFile)
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet = oBook.Worksheets(1)

        Cel = oSheet.Cells
        Cel.EntireColumn.AutoFit()
        Cel.EntireRow.AutoFit()

        oExcel.Visible = True
    End Sub

    Public Sub Click_ed77ceb7(ByVal e As Foxtable.ControlEventArgs)
        GlobalProperties.Tables("地接").OpenView("统计")
    End Sub

End Module
