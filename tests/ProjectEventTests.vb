''' <summary>
''' Checks the project-level handlers the same way: Project.Open with no commands only opens the
''' project, so its output holds just what opening printed, while later commands test loading,
''' editing and drawing. Show with no argument prints the current table, each cell followed by its
''' DrawCell style in angle brackets, so counting &lt;样式1&gt; per line counts the styled cells in
''' that row. The totals are summed prices times adults: with 人数_大 4, A-50,B-30 gives (50+30)×4 =
''' 320, x-5,y gives 20, an emptied field gives 0, and A-50,B- gives 200, so a missing price adds
''' nothing.
''' </summary>
Public Class ProjectEventTests
    <Fact>
    Public Sub OpeningConnectsUserShowsLoginAndMarksComputedHeaders()
        Dim output = Project.Open()
        Assert.Contains("Data Source=" & Project.Folder & "/user.mdb;", output)
        Assert.Contains("form 用户登录 opened", output)
        Assert.False(GlobalProperties.BaseMainForm.Visible)
        Dim marked = GlobalProperties.Tables("地接").Cols.Where(Function(c) c.HeaderBackColor = Color.Red AndAlso c.HeaderForeColor = Color.Yellow)
        Assert.Equal({"id", "预总景费", "总回扣", "总加点", "总费用"}, marked.Select(Function(c) c.Name))
    End Sub

    <Fact>
    Public Sub LoadingATableMarksItsNonEditableHeaders()
        Project.Open("open 地接.预定地接")
        Dim cols = GlobalProperties.Tables("地接.预定地接").Cols
        Assert.Equal(Color.Red, cols("id").HeaderBackColor)
        Assert.True(cols("公司名").HeaderBackColor.IsEmpty)
    End Sub

    <Fact>
    Public Sub GuideDatesOfferTheItineraryDates()
        Project.Open("open 地接", "new", "open 地接.预定行程", "new", "set 日期 2026-05-01", "new", "set 日期 2026-05-02",
                     "new", "set 日期 2026-05-01", "open 地接.预定导游")
        Assert.Equal("2026-05-01|2026-05-02", GlobalProperties.Tables("地接.预定导游").Cols("日期").ComboList)
    End Sub

    <Fact>
    Public Sub ReceptionTakesTheCurrentLocalAgencysId()
        Project.Open("open 地接", "new", "open 地接.预定地接", "new", "new", "row 0", "open 地接.预定行程", "new", "set 接待安排 接机")
        Assert.Equal(0, Current("地接.预定行程")("接待id"))
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheTablesForm()
        Assert.Contains("form 地接 opened", Project.Open("open 地接", "new", "dbl"))
    End Sub

    <Fact>
    Public Sub TotalsAndPastArrivalsAreDrawnInStyle1()
        Dim lines = Project.Open("open 地接", "new", "set 接团日期 2000-01-01", "new", "set 接团日期 2999-01-01", "show").Split(ChrW(10))
        Dim past = lines.Single(Function(l) l.Contains("2000-01-01")), future = lines.Single(Function(l) l.Contains("2999-01-01"))
        Assert.Contains("2000-01-01 <样式1>", past)
        Assert.Equal(9, past.Split({"<样式1>"}, StringSplitOptions.None).Length - 1)
        Assert.Equal(8, future.Split({"<样式1>"}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact>
    Public Sub PricedItemsAreSummedTimesAdults()
        Project.Open("open 地接", "new", "set 人数_大 4", "set 选择景点 A-50,B-30", "set 导游_购物 x-5,y", "set 导游_加点 A-10,B-20")
        Dim tour = Current("地接")
        Assert.Equal({320D, 20D, 120D}, {tour("预总景费"), tour("总回扣"), tour("总加点")})
        Host.Run("set 选择景点")
        Assert.Equal(0D, tour("预总景费"))
        Host.Run("set 选择景点 A-50,B-")
        Assert.Equal(200D, tour("预总景费"))
    End Sub
End Class
