Public Class FormEventTests
    ''' <summary>
    ''' Read through Host on each use, because Host.Open builds a new dropdown form for every test.
    ''' </summary>
    Private Shared ReadOnly Property Dropdown As WinForm.DropDownBox
        Get
            Return Host.Dropdown.DropDownBox
        End Get
    End Property

    <Fact>
    Public Sub GuideTreeHasProvincesWithTheirNamesAndIsNotDoubled()
        ' The bare tree command rebuilds nothing and only prints the nodes the handler built, so
        ' 江苏 appearing once shows that neither the two rows holding it nor the second handler call
        ' doubled it.
        Dim output = Project.Open("open 导游", "new", "set 省份 江苏", "set 姓名 王", "new", "set 省份 江苏", "set 姓名 李",
                                  "AfterLoad_e21f53f7", "AfterLoad_e21f53f7", "tree")
        ' Each node prints as its full path, parent before children, and the final empty string
        ' stands for the newline after the last line.
        Assert.EndsWith(String.Join(Environment.NewLine, "江苏", "江苏\王", "江苏\李", ""), output)
    End Sub

    <Fact>
    Public Sub HotelPickFillsTheBookingAndClosesWithItsName()
        ' set stores text, which System.Data converts to each column's type, so the expected array
        ' holds 4 and 300D as typed values that must match exactly.
        Project.Open("open 酒店", "new", "set 省份 江苏", "set 公司名 O'Hara", "set 星级 4", "set 标间_价 300", "set 司陪床_价 80",
                     "set 酒店id 7", "set 挂账 1000", "open 地接", "new", "open 地接.预定酒店", "new",
                     "MouseHover_2d73d7cb", "NodeMouseClick_2d73d7cb 江苏\O'Hara")
        Dim row = Current("地接.预定酒店")
        Assert.Equal({"O'Hara", 4, 300D, 80D, 7, 1000D}, {row("公司名"), row("星级"), row("标间_价"), row("司陪床_价"), row("酒店id"), row("挂账")})
        Assert.Equal("O'Hara", Dropdown.Value)
        Assert.True(Dropdown.Closed)
    End Sub

    <Fact>
    Public Sub ProvinceNodeOrVanishedSightLeavesTheRow()
        Project.Open("open 景区", "new", "set 省份 江苏", "set 公司名 中山陵", "AfterLoad_1507aac0",
                     "open 地接", "new", "open 地接.预定景区", "new", "NodeMouseClick_87bc44f3 江苏")
        ' Closed was reset just before the click, so False means the province node did not close
        ' the dropdown.
        Assert.False(Dropdown.Closed)
        ' Renaming the sight leaves the tree as built, so the next click picks a node that no row
        ' holds any more.
        Host.Run("open 景区")
        Host.Run("set 公司名 明孝陵")
        Host.Run("open 地接.预定景区")
        Host.Run("NodeMouseClick_87bc44f3 江苏\中山陵")
        Assert.Null(Current("地接.预定景区")("公司名"))
        Assert.True(Dropdown.Closed)
    End Sub

    <Fact>
    Public Sub PicksWriteToTheirOwnTables()
        ' Two companies share the name 大众, so getting id 4 shows the pick matched on the province
        ' too.
        Project.Open("open 车队", "new", "set 省份 上海", "set 公司名 大众", "set 车队id 3", "new", "set 省份 江苏", "set 公司名 大众",
                     "set 车队id 4", "AfterLoad_4fb3b747", "open 地接", "new", "open 预定车辆", "new", "open 地接",
                     "NodeMouseClick_aa4b0ed9 江苏\大众")
        Assert.Equal({"大众", 4}, {Current("预定车辆")("公司名"), Current("预定车辆")("车队id")})
        ' 地接 was the current table at the click, yet only 预定车辆 was written.
        Assert.Null(Current("地接")("公司名"))

        For Each typed In {"open 旅行社", "new", "set 省份 北京", "set 公司名 国旅", "set 旅行社id 9", "AfterLoad_01963087",
                           "open 预定车辆", "NodeMouseClick_a13f6d3c 北京\国旅", "open 地接"}
            Host.Run(typed)
        Next
        Assert.Null(Current("地接")("旅行社id"))
        ' The same click that left 地接 untouched while 预定车辆 was current fills it once 地接 is
        ' current.
        Host.Run("NodeMouseClick_a13f6d3c 北京\国旅")
        Assert.Equal({"国旅", 9}, {Current("地接")("公司名"), Current("地接")("旅行社id")})

        For Each typed In {"open 行政区域", "new", "set 省市 江苏", "set 县市 南京", "set 区号 025", "set 邮编 210000",
                           "tree 行政区域 省市|县市", "open 客户", "new", "open 地接", "NodeMouseClick_d908fd43 江苏\南京"}
            Host.Run(typed)
        Next
        Dim customer = Current("客户")
        Assert.Equal({"江苏", "南京", "025", "210000"}, {customer("省市"), customer("县市"), customer("区号"), customer("邮编")})
        Assert.Equal("南京", Dropdown.Value)
    End Sub

    <Fact>
    Public Sub ViewButtonShowsJustThatViewsColumns()
        Dim output = Project.Open("Click_ed77ceb7", "show 地接")
        ' Only the view's columns are listed, and [Yellow on Red] is Show's fore colour on back
        ' colour for 总费用.
        Assert.Contains("地接: 公司名 | 接团日期 | 送团日期 | 人数_大 | 总费用 [Yellow on Red]" & Environment.NewLine, output)
    End Sub

    <Fact>
    Public Sub NextDayFollowsTheCurrentRowOrStartsOnArrival()
        ' The dates go on the second 地接 row, which AddNew made current, so 地接.预定导游 shows that
        ' row's children.
        Project.Open("open 地接", "new", "new", "set 接团日期 2026-05-01", "set 送团日期 2026-05-06", "open 地接.预定导游",
                     "Click_822071c3", "Click_822071c3")
        Dim guides = GlobalProperties.Tables("地接.预定导游").Rows()
        ' The first click, with no guide row yet, starts on arrival, 1 May; the second follows the
        ' current row, giving 2 May.
        Assert.Equal({#5/1/2026#, #5/2/2026#}, guides.Select(Function(r) r("日期")))
        Assert.Equal(#5/6/2026#, guides(1)("送团日期"))
        ' Rows builds new wrappers on every call, so only the underlying System.Data rows can be
        ' compared by identity.
        Assert.Same(guides(1).DataRow.Base, Current("地接.预定导游").DataRow.Base)

        Host.Run("open 地接.预定行程")
        Host.Run("Click_822071c3")
        Assert.Equal(#5/1/2026#, Current("地接.预定行程")("日期"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheCurrentRow()
        Project.Open("open 地接", "new", "set 公司名 甲", "new", "set 公司名 乙", "row 0", "Click_c111ac22")
        ' Select with no arguments skips deleted rows, so 甲, made current by row 0 and then
        ' deleted, is gone from Rows.
        Assert.Equal({"乙"}, GlobalProperties.Tables("地接").Rows().Select(Function(r) r("公司名")))
    End Sub

    <Fact>
    Public Sub ReportHoldsTheTablesRowsAndIsRewritten()
        Dim output = Project.Open("open 地接", "new", "open 地接.预定地接", "new", "open 地接.预定行程", "new", "set 日期 2026-05-01",
                                  "set 接待安排 接机", "new", "set 日期 2026-05-02", "set 接待安排 送机", "Click_e94c2bc1", "Click_e94c2bc1")
        Dim report = Path.Combine(Project.Folder, "Reports", "cttz.xls")
        Assert.Contains("Excel shows " & Project.Folder & "/Reports\cttz.xls", output)
        Using file = IO.File.OpenRead(report)
            Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(file).GetSheetAt(0)
            Dim text = Function(r As Integer, c As Integer) sheet.GetRow(r).GetCell(c).StringCellValue
            ' The table-name cell is cleared, row 1 keeps its header text, and rows 2 and 3 hold
            ' the two itinerary rows.
            Assert.Equal({"", "日期", "2026-05-01", "2026-05-02"}, {text(0, 0), text(1, 0), text(2, 0), text(3, 0)})
            Assert.Equal({"接待安排", "接机", "送机"}, {text(1, 1), text(2, 1), text(3, 1)})
            ' GetRow gives null for a row never created, so the second click left no data row
            ' below the two.
            Assert.Null(sheet.GetRow(4))
        End Using
    End Sub
End Class
