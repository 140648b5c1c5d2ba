' Gives the rest of the program its access to the Access (Jet) database. A shared DataSet and
' DataView hold the 方剂 table. Fillsj loads that table and sets up the shared adapter's insert,
' update and delete commands, and UpdateSJK writes DataSet changes back through the same adapter,
' so Fillsj must run before UpdateSJK or XiuGaiFJ. The other helpers open their own connection per
' call: DaoRuAccessSJ loads a whole table into a caller's DataTable, SelectOneStr reads one text
' field, and UpdateRow builds an UPDATE whose names and values SaveShuJu binds and runs.
Imports System.Data.OleDb
Imports System.Windows
Module Module1
    ''' <summary>
    ''' Every connection in this module, shared or per call, is built from this one string, so the
    ''' database file is chosen here only.
    ''' </summary>
    Dim MyConnectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=myfjsjk.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"

    '将一宝鉴方剂的数据库
    Public SJDset As New DataSet    '用于读取数据库所有数据信息
    ''' <summary>
    ''' Starts as an empty view attached to no table and only shows rows once Fillsj has built a
    ''' view over the loaded 方剂 table.
    ''' </summary>
    Public datavfj As New DataView
    ''' <summary>
    ''' Holds the commands set up in Fillsj and is reused by UpdateSJK; until Fillsj has run it has
    ''' no commands to send changes with.
    ''' </summary>
    Dim AccessAdapter As New OleDbDataAdapter
    ''' <summary>
    ''' Used only through AccessAdapter; Fillsj and UpdateSJK open it themselves and close it in
    ''' Finally, so it is closed again after each of those calls.
    ''' </summary>
    Dim ConnectionA As New OleDbConnection(MyConnectString)

    ''' <summary>
    ''' 判断网络连接是否正常
    ''' </summary>
    Public Function PanDuanWLLJ() As Boolean
        ' True when any network interface is up; it does not test whether a particular remote host
        ' can be reached.
        Return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable
    End Function

    '*****************以下代码均为导入方剂数据库时使用的*******************************************************************
    Public Sub DaoRuAccessSJ(ByVal BiaoMing As String, ByVal sjbiao As DataTable)

        ' A separate connection for each call; the Using block disposes it even when the query or
        ' Load throws, and such exceptions reach the caller.
        Using dbConnection As OleDbConnection = New OleDbConnection(MyConnectString)
            dbConnection.Open()

            '获取数据库中表的信息
            Dim dbSchemaTable As DataTable = dbConnection.GetSchema("Tables")

            ' The table read is the one named by BiaoMing, which is concatenated into the format
            ' string; the first schema row's TABLE_NAME only replaces a {0} if BiaoMing contains
            ' one, yet Rows(0) still throws when the database reports no tables.
            Dim selectSql As String = String.Format("SELECT * FROM " & BiaoMing, dbSchemaTable.Rows(0)("TABLE_NAME"))
            '导出数据
            Using dbCommand As OleDbCommand = New OleDbCommand(selectSql, dbConnection)
                Using dataReader As OleDbDataReader = dbCommand.ExecuteReader()
                    ' Load merges the reader's rows into sjbiao as it stands, creating columns
                    ' when it has none; existing rows are not removed first.
                    sjbiao.Load(dataReader)

                End Using
            End Using

            dbConnection.Close()

        End Using
    End Sub

    ''' <summary>
    ''' Reloads the whole 方剂 table and rebuilds the adapter's four commands on each call, so calling
    ''' it again discards any changes not yet saved by UpdateSJK.
    ''' </summary>
    Public Sub Fillsj()
        '先对表进行清空操作，以防止重复载入数据
        SJDset.Clear()


        '为DataSetCommand对象的SELECT、INSERT、UPDATE、DELETE命令指定SQL语句  

        '定义Select语句  
        Dim strSelectCmd As String = "select * from 方剂"
        '定义Update语句  
        Dim strUpdateCmd As String = "Update 方剂 Set 科室1=@keshi1,病症索引1=@bingzsy1,标码=@biaoma,方剂名=@fangjim,方剂简码=@fangjijm,方剂全拼=@fangjiqp,方源=@fangyuan,组成=@zucheng,功用=@gongy,主治=@zhuzhi,禁忌=@jinji,病症索引=@bingzsy,科室=@keshi,分类=@fenlei,二级分类=@erjifenlei,常用=@changy Where (方剂系统编号=@xitongbh)"
        '定义Insert语句  
        Dim strInsertCmd As String = "Insert Into 方剂 (方剂系统编号,科室1,病症索引1,标码,方剂名,方剂简码,方剂全拼,方源,组成,功用,主治,禁忌,病症索引,科室,分类,二级分类,常用)  " _
                                   & "VALUES (@xitongbh,@keshi1,@bingzsy1,@biaoma,@fangjim,@fangjijm,@fangjiqp,@fangyuan,@zucheng,@gongy,@zhuzhi,@jinji,@bingzsy,@keshi,@fenlei,@erjifenlei,@changy)"
        '定义Delete语句  
        Dim strDeleteCmd As String = "Delete From 方剂 Where (方剂系统编号=@xitongbh)"

        '定义Command对象  
        Dim dbcSelectCmd As New OleDbCommand
        With dbcSelectCmd
            .Connection = ConnectionA
            .CommandType = CommandType.Text
            .CommandText = strSelectCmd
        End With


        '为OleDbDataAdapter对象的SELECT、INSERT、UPDATE、DELETE命令指定相应的Command对象  
        AccessAdapter.SelectCommand = dbcSelectCmd
        ' The OLE DB provider binds parameters by position, not by name, so each Add below must
        ' follow the order its placeholders appear in the SQL text; the @ names only document the
        ' pairing.
        AccessAdapter.DeleteCommand = New OleDbCommand(strDeleteCmd, ConnectionA)

        '对DeleteCommand.Parameters集合元素进行初始化，使之与数据源表的各字段对应起来  
        With AccessAdapter.DeleteCommand.Parameters
            Dim parDeleteA As OleDbParameter = .Add("@xitongbh", OleDbType.VarChar, 255, "方剂系统编号")
            ' Original takes the key from the row as loaded, so a deleted row, which has no
            ' current values, is still matched by its stored key.
            parDeleteA.SourceVersion = DataRowVersion.Original
        End With

        AccessAdapter.InsertCommand = New OleDbCommand(strInsertCmd, ConnectionA)
        With AccessAdapter.InsertCommand.Parameters
            ' Order matches the INSERT column list exactly, starting with the key column 方剂系统编号.
            .Add("@xitongbh", OleDbType.VarChar, 255, "方剂系统编号")
            .Add("@keshi1", OleDbType.VarChar, 255, "科室1")
            .Add("@bingzsy1", OleDbType.VarChar, 255, "病症索引1")
            .Add("@biaoma", OleDbType.VarChar, 255, "标码")
            .Add("@fangjim", OleDbType.VarChar, 255, "方剂名")
            .Add("@fangjijm", OleDbType.VarChar, 255, "方剂简码")
            .Add("@fangjiqp", OleDbType.VarChar, 255, "方剂全拼")
            .Add("@fangyuan", OleDbType.VarChar, 255, "方源")
            .Add("@zucheng", OleDbType.VarChar, 255, "组成")
            .Add("@gongy", OleDbType.VarChar, 255, "功用")
            .Add("@zhuzhi", OleDbType.VarChar, 255, "主治")
            .Add("@jinji", OleDbType.VarChar, 255, "禁忌")
            .Add("@bingzsy", OleDbType.VarChar, 255, "病症索引")
            .Add("@keshi", OleDbType.VarChar, 255, "科室")
            .Add("@fenlei", OleDbType.VarChar, 255, "分类")
            .Add("@erjifenlei", OleDbType.VarChar, 255, "二级分类")
            .Add("@changy", OleDbType.VarChar, 255, "常用")


        End With

        AccessAdapter.UpdateCommand = New OleDbCommand(strUpdateCmd, ConnectionA)
        With AccessAdapter.UpdateCommand.Parameters
            ' The sixteen SET parameters come first, in SET clause order; the key is added last
            ' because its placeholder sits last, in the WHERE clause.
            .Add("@keshi1", OleDbType.VarChar, 255, "科室1")
            .Add("@bingzsy1", OleDbType.VarChar, 255, "病症索引1")
            .Add("@biaoma", OleDbType.VarChar, 255, "标码")
            .Add("@fangjim", OleDbType.VarChar, 255, "方剂名")
            .Add("@fangjijm", OleDbType.VarChar, 255, "方剂简码")
            .Add("@fangjiqp", OleDbType.VarChar, 255, "方剂全拼")
            .Add("@fangyuan", OleDbType.VarChar, 255, "方源")
            .Add("@zucheng", OleDbType.VarChar, 255, "组成")
            .Add("@gongy", OleDbType.VarChar, 255, "功用")
            .Add("@zhuzhi", OleDbType.VarChar, 255, "主治")
            .Add("@jinji", OleDbType.VarChar, 255, "禁忌")
            .Add("@bingzsy", OleDbType.VarChar, 255, "病症索引")
            .Add("@keshi", OleDbType.VarChar, 255, "科室")
            .Add("@fenlei", OleDbType.VarChar, 255, "分类")
            .Add("@erjifenlei", OleDbType.VarChar, 255, "二级分类")
            .Add("@changy", OleDbType.VarChar, 255, "常用")
            Dim parUpdateA As OleDbParameter = .Add("@xitongbh", OleDbType.VarChar, 255, "方剂系统编号")
            ' With the original key, an edit that changes 方剂系统编号 still finds the stored row by its
            ' old value.
            parUpdateA.SourceVersion = DataRowVersion.Original
        End With

        '使用DataSetCommand对象访问数据源时，可以指定下列参数。 
        Try
            ' Opening here keeps Fill from opening and closing the connection itself; Finally
            ' closes it on success and on failure.
            ConnectionA.Open()
            '使用DataSetCommand对象为DataSet对象填充数据 
            AccessAdapter.Fill(SJDset, "方剂")

            '设置主键列信息（将第一列设置为主键） 
            Dim dcPks(0) As DataColumn
            ' Assumes 方剂 is the first table in SJDset; the key lets Rows.Find work, as XiuGaiFJ
            ' needs.
            dcPks(0) = SJDset.Tables(0).Columns(0)
            SJDset.Tables(0).PrimaryKey = dcPks
        Catch ex As Exception
            ' After the message, Return still passes through Finally, so ConnectionA is closed
            ' before the method exits.
            MsgBox(ex.Message)
            Return
        Finally
            ConnectionA.Close()
        End Try
        ' A new DataView is made on each fill that succeeds, so callers must read datavfj again after
        ' Fillsj. When the fill fails, datavfj keeps its earlier view.
        datavfj = New DataView(SJDset.Tables(0))  '将 DataTable 对象作为参数传递给 DataView 构造函数，重新创建一个与 DataTable 关联的 DataView 对象

    End Sub

    ''' <summary>
    ''' Sends every added, changed and deleted row of 方剂 through the commands Fillsj set up, then
    ''' shows how many rows were affected; for example, one edit plus one deletion shows 2.
    ''' </summary>
    Public Sub UpdateSJK()

        Try
            ConnectionA.Open()
            Dim l As Integer = AccessAdapter.Update(SJDset, "方剂")
            ' Update already accepts each row it sends successfully; this call accepts whatever is
            ' left. It is skipped when Update throws, so unsent rows stay pending.
            SJDset.Tables(0).AcceptChanges()
            MessageBox.Show(l.ToString)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

            ConnectionA.Close()
        End Try
    End Sub
    Private Sub XiuGaiFJ()
        ' Rows.Find throws unless Fillsj has set the primary key, and it returns Nothing when no
        ' row has key "1", which makes BeginEdit throw.
        Dim row1 As DataRow = SJDset.Tables(0).Rows.Find("1")
        row1.BeginEdit()
        row1.EndEdit()
        UpdateSJK()
    End Sub

    ''' <summary>
    ''' Returns column fd (zero-based, in SELECT * order) of the last row whose LieMing equals Cans;
    ''' if two rows hold "A" then "B", the result is "B". No match or a NULL gives "", and any outer
    ''' error returns what was set so far.
    ''' </summary>
    Public Function SelectOneStr(ByVal BiaoMing As String, ByVal LieMing As String, ByVal Cans As String, ByVal fd As Integer) As String
        '根据表名、列名和参数值返回相应的一个文本值
        SelectOneStr = ""
        ' Only the value is a parameter; table and column names go in as text, so they must be
        ' valid Access identifiers as written.
        Dim MySQL = "SELECT * FROM " & BiaoMing & " WHERE " & LieMing & "=@cans"

        Try
            Using MyConnectionA As New OleDbConnection(MyConnectString)
                Dim MyCommand As New OleDbCommand
                MyCommand.Connection = MyConnectionA
                MyCommand.CommandText = MySQL
                MyCommand.Parameters.AddWithValue("@cans", Cans)
                MyConnectionA.Open()
                Dim MyDataReader1 As OleDbDataReader = MyCommand.ExecuteReader
                Do While MyDataReader1.Read()
                    '用循环的话，最后只有一行，因为每一讲只有一个文件

                    Try
                        If MyDataReader1.IsDBNull(fd) Then
                            SelectOneStr = ""
                        Else
                            SelectOneStr = MyDataReader1.GetString(fd)
                        End If
                    Catch ex As Exception
                        ' Skips only this row, for example when column fd is not text; the result
                        ' keeps its previous value.
                        Continue Do
                    End Try
                Loop
                MyConnectionA.Close()
            End Using
        Catch ex As Exception
            Exit Function
        End Try

    End Function

    Public Sub UpdateRow(ByVal BiaoMing As String, ByVal LieMings As String, ByVal Zhis As String, ByVal jgf As String)
        Dim MySQL(1) As String
        Dim CanShu As String = ""
        Dim ss As String = ","
        Dim ss0 As String()
        MySQL(0) = "UPDATE " & BiaoMing & " SET "
        ss0 = LieMings.Split(",")

        For j As Integer = 0 To ss0.Length - 1
            If j = ss0.Length - 1 Then ss = " WHERE "
            ' MySQL(1) starts as Nothing, which concatenates as an empty string, so every pass
            ' prepends a separator and the first comma must be removed after the loop.
            MySQL(1) = MySQL(1) & ss & ss0(j) & "=@cans" & j.ToString

            CanShu = CanShu & ",@cans" & j.ToString
        Next
        ' Precondition: LieMings needs at least two names, since with one the text starts with "
        ' WHERE " and no SET column exists.
        MySQL(1) = MySQL(1).Remove(0, 1)
        ' Produces the "names|values" form SaveShuJu expects, e.g. "@cans0,@cans1,@cans2|1;2;3".
        CanShu = CanShu.Remove(0, 1) & "|" & Zhis

        SaveShuJu(String.Join("", MySQL), CanShu, jgf)

    End Sub

    ''' <summary>
    ''' Runs one non-query on its own connection; CanShu is names split by "," then "|" then values
    ''' split by jgf, bound in listed order because the provider matches them by position. An empty
    ''' CanShu runs MySQL unparameterised.
    ''' </summary>
    Public Sub SaveShuJu(ByVal MySQL As String, ByVal CanShu As String, ByVal jgf As String)
        Dim commandSQL As OleDbCommand
        Dim textsx As String()
        Dim ziduan As String()
        Dim neirong As String()
        Using dbConnect As OleDbConnection = New OleDbConnection(MyConnectString)
            dbConnect.Open()

            commandSQL = New OleDbCommand(MySQL, dbConnect)
            If CanShu <> "" Then
                textsx = CanShu.Split("|")
                ' Values containing "|" give more than two parts, and unequal name and value
                ' counts fail the next check; either way nothing is bound and the statement still
                ' runs.
                If textsx.Length = 2 Then
                    ziduan = textsx(0).Split(",")
                    neirong = textsx(1).Split(jgf)

                    If ziduan.Length = neirong.Length Then
                        For i As Integer = 0 To ziduan.Length - 1
                            commandSQL.Parameters.AddWithValue(ziduan(i), neirong(i))
                        Next
                    End If
                End If
            End If

            ' Exceptions from opening or executing reach the caller; the Using block still
            ' disposes the connection.
            commandSQL.ExecuteNonQuery()

            dbConnect.Close()
        End Using

    End Sub
End Module
