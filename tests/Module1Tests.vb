<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Module1's data jobs, each on a fresh myfjsjk.mdb (an SQLite file made from src/myfjsjk.sql) in
''' its own working directory. Module1 keeps its state in module fields, so these run one at a time.
''' </summary>
Public Class Module1Tests

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test builds its own database in a fresh temp
    ''' folder; Run's relative myfjsjk.mdb then lands there.
    ''' </summary>
    Public Sub New()
        Dim schema As String = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "myfjsjk.sql"))
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Directory.SetCurrentDirectory(folder)
        ' The script must hold semicolons only between statements; blank pieces, such as the one
        ' after the last semicolon, are skipped.
        For Each statement As String In schema.Split(";"c)
            If statement.Trim() <> "" Then Run(statement)
        Next
    End Sub

    Private Shared Sub Run(sql As String)
        ' With pooling off, the file is closed with the connection, so a test can move it.
        Using connection As New SqliteConnection("Data Source=myfjsjk.mdb;Pooling=False")
            connection.Open()
            Using command As New SqliteCommand(sql, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Sub AddFormula(bianhao As String, mingcheng As String, zhuzhi As String)
        ' Values are pasted into the SQL text, so they must hold no single quote; number 10 gets
        ' 方剂简码 jm10.
        Run("INSERT INTO 方剂 (方剂系统编号, 方剂名, 方剂简码, 主治) VALUES ('" & bianhao & "', '" & mingcheng & "', 'jm" & bianhao & "', '" & zhuzhi & "')")
    End Sub

    <Fact>
    Public Sub Fillsj_LoadsEveryFormulaKeyedBySystemNumber()
        ' As at start: no table filled yet, and the database file is missing.
        SJDset.Tables.Clear()
        datavfj = New DataView
        ' Opening a missing SQLite path can create an empty file, so the move back must overwrite;
        ' Fillsj must give an empty view here, not fail.
        File.Move("myfjsjk.mdb", "myfjsjk.bak")
        Fillsj()
        Assert.Equal(0, datavfj.Count)
        File.Move("myfjsjk.bak", "myfjsjk.mdb", True)

        AddFormula("2", "麻黄汤", "外感风寒")
        AddFormula("10", "桂枝汤", "营卫不和")

        Fillsj()

        Assert.Equal(2, datavfj.Count)
        Assert.Equal("桂枝汤", SJDset.Tables(0).Rows.Find("10")("方剂名").ToString)
        ' Row 0 is formula 2, so no text sort on the number applies yet ('10' would come before
        ' '2'); column 10 is 主治.
        Assert.Equal("外感风寒", datavfj(0)(10).ToString)
        datavfj.Sort = "方剂系统编号"
        ' Find needs Sort on the key column; column 4 is 方剂名.
        Assert.Equal("麻黄汤", datavfj(datavfj.Find("2"))(4).ToString)
        Assert.Equal(-1, datavfj.Find("3"))
    End Sub

    <Fact>
    Public Sub SelectOneStr_ReturnsColumnOfMatchingRowOrEmpty()
        Run("UPDATE 信息设置 SET 设置内容1='2.0' WHERE 设置项目='BANBENXX'")
        Run("UPDATE 信息设置 SET 设置内容1=NULL WHERE 设置项目='WLM'")

        Assert.Equal("2.0", SelectOneStr("信息设置", "设置项目", "BANBENXX", 2))
        ' NULL, no match and an unknown table all give '' rather than throwing; index 2 is 设置内容1.
        Assert.Equal("", SelectOneStr("信息设置", "设置项目", "WLM", 2))
        Assert.Equal("", SelectOneStr("信息设置", "设置项目", "XX", 2))
        Assert.Equal("", SelectOneStr("没有的表", "设置项目", "WLM", 2))
    End Sub

    <Fact>
    Public Sub UpdateRow_SavesRegistrationCodeInItsRowOnly()
        ' Names and values split on '^' pair in order; the 设置项目 pair picks the WLM row, so the
        ' BANBENXX row stays empty.
        UpdateRow("信息设置", "设置内容1,设置项目", "1024^WLM", "^")

        Assert.Equal("1024", SelectOneStr("信息设置", "设置项目", "WLM", 2))
        Assert.Equal("", SelectOneStr("信息设置", "设置项目", "BANBENXX", 2))
    End Sub

    <Fact>
    Public Sub UpdateSJK_WritesEditedAddedAndDeletedFormulas()
        AddFormula("1", "麻黄汤", "外感风寒")
        AddFormula("2", "桂枝汤", "营卫不和")
        Fillsj()
        Dim table As DataTable = SJDset.Tables(0)
        table.Rows.Find("1")("主治") = "风寒表实"
        table.Rows.Find("2").Delete()
        Dim added As DataRow = table.NewRow()
        added("方剂系统编号") = "3"
        added("方剂名") = "小柴胡汤"
        table.Rows.Add(added)

        UpdateSJK()
        ' Reloading from the file shows that all three row states were written: 3 rows minus 1
        ' deleted leaves 2.
        Fillsj()

        Assert.Equal(2, datavfj.Count)
        Assert.Equal("风寒表实", SJDset.Tables(0).Rows.Find("1")("主治").ToString)
        Assert.Null(SJDset.Tables(0).Rows.Find("2"))
        Assert.Equal("小柴胡汤", SJDset.Tables(0).Rows.Find("3")("方剂名").ToString)
    End Sub

    <Fact>
    Public Sub DaoRuAccessSJ_LoadsTheNamedTable()
        AddFormula("7", "四君子汤", "脾胃气虚")
        Dim sjbiao As New DataTable

        DaoRuAccessSJ("方剂", sjbiao)

        Assert.Equal(1, sjbiao.Rows.Count)
        Assert.Equal("四君子汤", sjbiao.Rows(0)("方剂名").ToString)
        ' Every column of 方剂 comes back, not only the four that AddFormula fills.
        Assert.Equal(17, sjbiao.Columns.Count)
    End Sub

End Class
