' Creates and maintains a Jet database of site records (name, URL, in-use flag, delete flag) and a
' settings table, and mirrors their rows into shared in-memory records. Connect must run before
' any query. Each write method wraps its statements in BeginTransaction and CommitTransaction
' through the shared _trn field, which ExecuteSql and ExecuteSqlParams attach to every command.
' The site write methods read their input from m_DBSaveData, change 管理データ, then rebuild m_DBData
' with the same reset-and-reload steps DCheckLoad uses, so the cache matches the table after each
' change. Settings pass between 設定データ and m_DBUseData.
Imports System.Data.OleDb
Imports ADOX

Namespace DataCheck
Public Class DB_Class

    ''' <summary>
    ''' Shared by every query. Connect reuses this instance rather than creating a new one, so it
    ''' must be closed before Connect is called again, because the connection string cannot be
    ''' changed while the connection is open.
    ''' </summary>
    Private _con As OleDbConnection = Nothing   ' コネクション
    ''' <summary>
    ''' Pending transaction, or Nothing. Each command built between BeginTransaction and Commit or
    ''' Rollback receives it and so joins it, and both end methods reset it to Nothing.
    ''' </summary>
    Private _trn As OleDbTransaction = Nothing  ' トランザクション


    '------------------------------------------------------------------------------
    ' DB作成
    '------------------------------------------------------------------------------

    Public Function MDB_CRTDATABASE(ByVal PistrMakPath As String) As Boolean

        ' Builds a new database file at the given path holding an empty 管理データ table with an
        ' auto-numbered ID primary key. Returns True only when every step succeeds; any exception
        ' is caught and gives False, and a file already written by Create stays on disk even if a
        ' later step fails.
        Dim d_catParent As ADOX.Catalog
        Dim d_tabChild As ADOX.Table
        Dim d_colNew As ADOX.Column
        Dim d_IndexNew As ADOX.Index
        Dim strDBFile As String
        Dim strTableName As String
        MDB_CRTDATABASE = False

        ' The engine type in this string selects the file format that Catalog.Create writes. The
        ' provider is the same one Connect uses, so a file made here can be opened there.
        strDBFile = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + PistrMakPath + ";Jet OLEDB:Engine Type=5;"

        Try

            '新規にデータベースの作成
            Dim catalogClsid As New Guid("00000602-0000-0010-8000-00AA006D2EA4")
            ' The catalog is created from its COM class ID through late binding and then used
            ' through the ADOX interop type.
            d_catParent = System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(catalogClsid))

            'CatalogオブジェクトのCreateメソッドを実行
            d_catParent.Create(strDBFile)

            'カタログに表作成


            '表の設定定義
            strTableName = "管理データ"

            ' テーブルのインスタンス作成
            Dim tableClsid As New Guid("00000609-0000-0010-8000-00AA006D2EA4")
            ' The table is created the same way as the catalog. It is only a definition until it
            ' is appended to the catalog's Tables collection below.
            d_tabChild = System.Activator.CreateInstance(System.Type.GetTypeFromCLSID(tableClsid))

            With d_tabChild
                .Name = strTableName
                ' ParentCatalog has to be set before the column properties are touched, because
                ' provider-specific properties such as AutoIncrement are only reachable once the
                ' table is bound to a provider.
                .ParentCatalog = d_catParent


                ''''新規のデータベースに必要な列を追加''''
                '主キー指定

                .Columns.Append("ID", ADOX.DataTypeEnum.adInteger, 0)

                ' Lets Jet assign ID values itself, which is why the insert in Add_DCheckDB lists
                ' every column except ID.
                .Columns("ID").Properties("AutoIncrement").Value = True


                ' Text columns hold up to 255 characters. The two flag columns are plain integers
                ' that the methods below compare with 1.
                .Columns.Append("サイト名", ADOX.DataTypeEnum.adVarWChar, 255)
                .Columns.Append("URL", ADOX.DataTypeEnum.adVarWChar, 255)
                .Columns.Append("使用フラグ", ADOX.DataTypeEnum.adInteger, 0)
                .Columns.Append("削除フラグ", ADOX.DataTypeEnum.adInteger, 0)

                'カラムごとのプロパティ設定　ここでは、Nullを許可するカラムに対して、属性Optional(adColNullable)
                .Columns("サイト名").Attributes = ADOX.ColumnAttributesEnum.adColNullable
                .Columns("URL").Attributes = ADOX.ColumnAttributesEnum.adColNullable
                .Columns("使用フラグ").Attributes = ADOX.ColumnAttributesEnum.adColNullable
                .Columns("削除フラグ").Attributes = ADOX.ColumnAttributesEnum.adColNullable


            End With


            'Tablesコレクションをセットすることにより、ADOの実テーブルが作成される。
            d_catParent.Tables.Append(d_tabChild)

            ' ｲﾝﾃﾞｯｸｽの作成　主キーを設定
            'Keysコレクションをセットすることにより自動的にJetエンジンが該当するカラムにインデックスを作成する。
            d_catParent.Tables(strTableName).Keys.Append("keyname", ADOX.KeyTypeEnum.adKeyPrimary, "ID", "", "")

            MDB_CRTDATABASE = True


        Catch ex As Exception

        End Try

        d_catParent = Nothing
        d_IndexNew = Nothing
        d_colNew = Nothing

    End Function


    ''' <summary>
    ''' 接続する
    ''' </summary>
    ''' <param name="dsn">DBファイル名</param>
    ''' <param name="tot">接続タイムアウト時間(秒)</param>
    Public Sub Connect(ByVal dsn As String, Optional ByVal tot As Integer = -1)

        ' Builds the string from pieces. For dsn db.mdb and tot 30 it yields
        ' Provider=Microsoft.Jet.OLEDB.4.0;Data Source=db.mdb;Connect Timeout=30. With the default
        ' -1 the timeout part is left out, so the provider default applies.
        Try
            If (_con Is Nothing) Then _con = New OleDbConnection()

            Dim sb As String = ""
            sb += "Provider=Microsoft.Jet.OLEDB.4.0"
            sb += ";Data Source=" & dsn
            If (tot > -1) Then sb += ";Connect Timeout=" & tot.ToString()
            _con.ConnectionString = sb

            _con.Open()
        Catch ex As Exception
            ' Any failure, including setting the string on a connection that is already open,
            ' comes back as one wrapped exception with the original kept as InnerException.
            Throw New Exception("Connect Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' 切断する
    ''' </summary>
    Public Sub Disconnect()
        Try
            If (_con IsNot Nothing) Then
                ' Close keeps the object in _con so that a later Connect reuses it; _trn is not
                ' reset here.
                _con.Close()
            End If
        Catch ex As Exception
            Throw New Exception("Disconnect Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' SQL文の実行
    ''' </summary>
    ''' <param name="sql">実行したいSQL文</param>
    ''' <param name="tot">実行タイムアウト時間(秒)</param>
    ''' <returns>取得データ</returns>
    Public Function ExecuteSql(ByVal sql As String, Optional ByVal tot As Integer = -1) As DataTable

        ' Fill runs any statement. A select yields its rows, while update, insert or delete yield
        ' an empty table, which the write methods ignore.
        Dim dt As New DataTable()

        Try
            ' Passing _trn is needed while a transaction is pending, because OleDb rejects a
            ' command on a connection with an open local transaction unless the command carries
            ' it. With no transaction pending the value is Nothing.
            Dim cmd As New OleDbCommand(sql, _con, _trn)
            ' Applied only for zero or more, so the default -1 keeps the command's own timeout.
            If (tot > -1) Then cmd.CommandTimeout = tot
            Dim da As New OleDbDataAdapter(cmd)
            da.Fill(dt)
            da.Dispose()
            cmd.Dispose()
        Catch ex As Exception
            ' A failed statement ends the pending transaction, so the next write on the
            ' connection is not left inside it.
            RollbackTransaction()
            Throw New Exception("ExecuteSql Error", ex)
        End Try

        Return dt

    End Function

    ''' <summary>
    ''' パラメータ付きSQL文の実行
    ''' </summary>
    ''' <param name="sql">実行したいSQL文(パラメータは ? で指定)</param>
    ''' <param name="values">パラメータ値(順番通り)</param>
    ''' <returns>取得データ</returns>
    Private Function ExecuteSqlParams(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable

        ' Works like ExecuteSql but binds values in order. OleDb ignores parameter names and
        ' matches each ? by position, so the values must follow the placeholders exactly. This
        ' method has no timeout argument.
        Dim dt As New DataTable()

        Try
            Dim cmd As New OleDbCommand(sql, _con, _trn)
            For Each v As Object In values
                ' A Nothing value is bound as an empty string rather than as a database Null.
                cmd.Parameters.AddWithValue("?", If(v Is Nothing, "", v))
            Next
            Dim da As New OleDbDataAdapter(cmd)
            da.Fill(dt)
            da.Dispose()
            cmd.Dispose()
        Catch ex As Exception
            ' A failed statement ends the pending transaction, so the next write on the
            ' connection is not left inside it.
            RollbackTransaction()
            Throw New Exception("ExecuteSql Error", ex)
        End Try

        Return dt

    End Function

    ''' <summary>
    ''' トランザクション開始
    ''' </summary>
    Public Sub BeginTransaction()
        Try
            ' Requires Connect to have opened _con. If _con is Nothing, the NullReferenceException
            ' comes back wrapped as BeginTransaction Error.
            _trn = _con.BeginTransaction()
        Catch ex As Exception
            Throw New Exception("BeginTransaction Error", ex)
        End Try
    End Sub

    ''' <summary>
    ''' トランザクションコミット
    ''' </summary>
    Public Sub CommitTransaction()
        Try
            ' When no transaction is pending, the call does nothing.
            If (_trn IsNot Nothing) Then _trn.Commit()
        Catch ex As Exception
            Throw New Exception("CommitTransaction Error", ex)
        Finally
            ' Cleared even when Commit throws, so the next BeginTransaction starts from a clean
            ' field.
            _trn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' トランザクションロールバック
    ''' </summary>
    Public Sub RollbackTransaction()
        Try
            If (_trn IsNot Nothing) Then _trn.Rollback()
        Catch ex As Exception
            Throw New Exception("RollbackTransaction Error", ex)
        Finally
            ' Cleared in Finally for the same reason as in CommitTransaction. This also lets
            ' ExecuteSql call it when no transaction is pending.
            _trn = Nothing
        End Try
    End Sub


    Public Sub DCheckLoad()

        ' Fills the shared m_DBData arrays from each 管理データ row that is not marked deleted. HPID of
        ' -1 marks an unused slot, and IDCount ends as the number of rows loaded. Use_flg ends as
        ' the ID of the last loaded row whose in-use flag is 1, or -1 when there is none.
        Dim _class As DataCheckClass

        Dim sqlString As String

        Dim sID As String
        Dim sHP_Name As String
        Dim sHP_URL As String
        Dim sHP_Use As String
        Dim sHP_del As String

        _class = New DataCheckClass

        '初期化

        m_DBData.IDCount = 0

        ' ReDim with 500 gives indexes 0 to 500. Rows are copied to consecutive indexes starting
        ' at 0, so a result with more rows than that makes the assignment throw.
        ReDim m_DBData.HPID(500)
        ReDim m_DBData.HPName(500)
        ReDim m_DBData.HPURL(500)
        ReDim m_DBData.HPUse(500)
        ReDim m_DBData.HPDel(500)

        m_DBData.Use_flg = -1


        Dim i As Integer = 0

        For i = 0 To 500 - 1

            m_DBData.HPID(i) = -1
            m_DBData.HPName(i) = ""
            m_DBData.HPURL(i) = ""
            m_DBData.HPUse(i) = 0
            m_DBData.HPDel(i) = 0

        Next

        ' Rows whose 削除フラグ is Null are also left out, because a comparison with Null is not true.
        sqlString = "select * from 管理データ where 削除フラグ <> 1"

        Dim dt As DataTable
        dt = ExecuteSql(sqlString)

        i = 0

        ' Rows fill slots in result order, so a slot index is not tied to an ID; HPID holds each
        ' row's key.
        For i = 0 To dt.Rows.Count - 1

            sID = dt.Rows(i)("ID").ToString
            sHP_Name = dt.Rows(i)("サイト名").ToString
            sHP_URL = dt.Rows(i)("URL").ToString
            sHP_Use = dt.Rows(i)("使用フラグ").ToString
            sHP_del = dt.Rows(i)("削除フラグ").ToString


            m_DBData.HPID(i) = sID
            m_DBData.HPName(i) = sHP_Name
            m_DBData.HPURL(i) = sHP_URL
            m_DBData.HPUse(i) = sHP_Use
            m_DBData.HPDel(i) = sHP_del

            m_DBData.IDCount = m_DBData.IDCount + 1

            ' This string-to-number comparison relies on implicit conversion. Example: rows ID 3
            ' (flag 0) then ID 7 (flag 1) leave Use_flg as 7, and when two rows are flagged the
            ' later one wins.
            If sHP_Use = 1 Then
                m_DBData.Use_flg = sID
            End If

        Next

        _class = Nothing

        Exit Sub

    End Sub

    Public Sub DCheckUseLoad()

        ' Copies 設定データ into m_DBUseData. Each row overwrites the same fields, so only the last
        ' row's values remain, and an empty table leaves the previous values unchanged.
        Dim _class As DataCheckClass

        _class = New DataCheckClass


        Dim i As Integer = 0


        Dim dt As DataTable
        dt = ExecuteSql("select * from 設定データ")

        For i = 0 To dt.Rows.Count - 1
            m_DBUseData.ID_flg = dt.Rows(i)("ID").ToString
            m_DBUseData.Install_flg = dt.Rows(i)("インストールフラグ")
            m_DBUseData.Application_flg = dt.Rows(i)("アプリケーションフラグ")
            m_DBUseData.Process_flg = dt.Rows(i)("プロセスフラグ")
            m_DBUseData.PrinterFont_flg = dt.Rows(i)("プリンタフォントフラグ")
        Next i

        _class = Nothing

        Exit Sub

    End Sub


    Public Sub Add_DCheckDB()

        ' Inserts the record held in m_DBSaveData as a new 管理データ row, then rebuilds m_DBData the
        ' same way DCheckLoad does. m_DBSaveData.HPID is not read, because Jet numbers the new
        ' row.
        Dim _class As DataCheckClass

        Dim i As Integer
        Dim sqlString As String

        Dim sID As String
        Dim sHP_Name As String
        Dim sHP_URL As String
        Dim sHP_Use As Integer
        Dim sHP_del As Integer

        _class = New DataCheckClass

        m_DBData.IDCount = 0

        sHP_Name = m_DBSaveData.HPName
        sHP_URL = m_DBSaveData.HPURL
        sHP_Use = m_DBSaveData.HPUse
        sHP_del = m_DBSaveData.HPDel

        sqlString = "insert into 管理データ(サイト名,URL,使用フラグ,削除フラグ) values(?, ?, ?, ?)"


        ' The flag reset and the insert share one transaction. If the insert fails,
        ' ExecuteSqlParams rolls back the reset as well, and the exception skips
        ' CommitTransaction.
        BeginTransaction()
        ' As in Edit_DCheckDB, a site added in use takes the flag from all the others first.
        If sHP_Use = 1 Then ExecuteSql("update 管理データ set 使用フラグ = 0")
        ExecuteSqlParams(sqlString, sHP_Name, sHP_URL, sHP_Use, sHP_del)
        CommitTransaction()


        ReDim m_DBData.HPID(500)
        ReDim m_DBData.HPName(500)
        ReDim m_DBData.HPURL(500)
        ReDim m_DBData.HPUse(500)
        ReDim m_DBData.HPDel(500)

        m_DBData.Use_flg = -1

        i = 0

        For i = 0 To 500 - 1

            m_DBData.HPID(i) = -1
            m_DBData.HPName(i) = ""
            m_DBData.HPURL(i) = ""
            m_DBData.HPUse(i) = 0
            m_DBData.HPDel(i) = 0

        Next


        sqlString = "select * from 管理データ where 削除フラグ <> 1"

        Dim dt As DataTable
        dt = ExecuteSql(sqlString)


        i = 0

        For i = 0 To dt.Rows.Count - 1


            sID = dt.Rows(i)("ID").ToString
            sHP_Name = dt.Rows(i)("サイト名").ToString
            sHP_URL = dt.Rows(i)("URL").ToString
            sHP_Use = dt.Rows(i)("使用フラグ").ToString
            sHP_del = dt.Rows(i)("削除フラグ").ToString


            m_DBData.HPID(i) = sID
            m_DBData.HPName(i) = sHP_Name
            m_DBData.HPURL(i) = sHP_URL
            m_DBData.HPUse(i) = sHP_Use
            m_DBData.HPDel(i) = sHP_del

            m_DBData.IDCount = m_DBData.IDCount + 1

            If sHP_Use = 1 Then
                m_DBData.Use_flg = sID
            End If

        Next

        _class = Nothing

        Exit Sub

    End Sub


    Public Sub Edit_DCheckDB()

        ' Overwrites the row whose ID is m_DBSaveData.HPID with the other m_DBSaveData fields,
        ' then rebuilds m_DBData.
        Dim _class As DataCheckClass

        Dim i As Integer
        Dim sqlString As String

        Dim sID As String
        Dim sHP_Name As String
        Dim sHP_URL As String
        Dim sHP_Use As Integer
        Dim sHP_del As Integer

        _class = New DataCheckClass

        sID = m_DBSaveData.HPID
        sHP_Name = m_DBSaveData.HPName
        sHP_URL = m_DBSaveData.HPURL
        sHP_Use = m_DBSaveData.HPUse
        sHP_del = m_DBSaveData.HPDel

        sqlString = "update 管理データ set サイト名 = ?, " _
                             & "URL = ?, " _
                             & "使用フラグ = ?, " _
                             & "削除フラグ = ? where ID = " & sID & ""

        ' Unlike Add_DCheckDB, the row update and the clearing of the other in-use flags are
        ' committed separately. If the second step fails, the first stays committed.
        BeginTransaction()
        ExecuteSqlParams(sqlString, sHP_Name, sHP_URL, sHP_Use, sHP_del)
        CommitTransaction()


        If sHP_Use = 1 Then

            ' Excludes the edited row so that only it keeps flag 1. For example, editing ID 7 with
            ' the flag set clears 使用フラグ on every other ID.
            sqlString = "update 管理データ set 使用フラグ = 0 where ID <> " & sID & ""
            BeginTransaction()
            ExecuteSql(sqlString)
            CommitTransaction()

        End If


        m_DBData.IDCount = 0

        ReDim m_DBData.HPID(500)
        ReDim m_DBData.HPName(500)
        ReDim m_DBData.HPURL(500)
        ReDim m_DBData.HPUse(500)
        ReDim m_DBData.HPDel(500)

        m_DBData.Use_flg = -1

        i = 0

        For i = 0 To 500 - 1

            m_DBData.HPID(i) = -1
            m_DBData.HPName(i) = ""
            m_DBData.HPURL(i) = ""
            m_DBData.HPUse(i) = 0
            m_DBData.HPDel(i) = 0

        Next


        sqlString = "select * from 管理データ where 削除フラグ <> 1"

        Dim dt As DataTable
        dt = ExecuteSql(sqlString)


        i = 0

        For i = 0 To dt.Rows.Count - 1


            sID = dt.Rows(i)("ID").ToString
            sHP_Name = dt.Rows(i)("サイト名").ToString
            sHP_URL = dt.Rows(i)("URL").ToString
            sHP_Use = dt.Rows(i)("使用フラグ").ToString
            sHP_del = dt.Rows(i)("削除フラグ").ToString


            m_DBData.HPID(i) = sID
            m_DBData.HPName(i) = sHP_Name
            m_DBData.HPURL(i) = sHP_URL
            m_DBData.HPUse(i) = sHP_Use
            m_DBData.HPDel(i) = sHP_del

            m_DBData.IDCount = m_DBData.IDCount + 1

            If sHP_Use = 1 Then
                m_DBData.Use_flg = sID
            End If

        Next


        _class = Nothing


        Exit Sub

    End Sub


    Public Sub Edit_DCheckUseDB()

        ' Writes the four m_DBUseData flags back to the 設定データ row whose ID is m_DBUseData.ID_flg.
        ' Each flag is placed in the statement as a quoted text literal, while the ID is placed
        ' unquoted.
        Dim _class As DataCheckClass
        Dim sqlString As String

        _class = New DataCheckClass

        sqlString = "update 設定データ set インストールフラグ = " _
                             & "'" & m_DBUseData.Install_flg & "', " _
                             & "アプリケーションフラグ = '" & m_DBUseData.Application_flg & "', " _
                             & "プロセスフラグ = '" & m_DBUseData.Process_flg & "', " _
                             & "プリンタフォントフラグ = '" & m_DBUseData.PrinterFont_flg & "' where ID = " & m_DBUseData.ID_flg & ""

        BeginTransaction()
        ExecuteSql(sqlString)
        CommitTransaction()

        _class = Nothing

        Exit Sub

    End Sub


    Public Sub EditDel_DCheckDB()

        ' Marks the row whose ID is m_DBSaveData.HPID as deleted without removing it. The reload
        ' below filters on 削除フラグ <> 1, so the row drops out of m_DBData but stays in the file. If
        ' that row held the in-use flag, Use_flg falls back to -1 unless another loaded row is
        ' flagged.
        Dim _class As DataCheckClass

        Dim i As Integer
        Dim sqlString As String

        Dim sID As String
        Dim sHP_Name As String
        Dim sHP_URL As String
        Dim sHP_Use As Integer
        Dim sHP_del As Integer

        _class = New DataCheckClass

        sID = m_DBSaveData.HPID
        sHP_Name = m_DBSaveData.HPName
        sHP_URL = m_DBSaveData.HPURL
        sHP_Use = m_DBSaveData.HPUse
        sHP_del = m_DBSaveData.HPDel

        sqlString = "update 管理データ set 削除フラグ = 1 where ID = " & sID & ""

        BeginTransaction()
        ExecuteSql(sqlString)
        CommitTransaction()


        m_DBData.IDCount = 0

        ReDim m_DBData.HPID(500)
        ReDim m_DBData.HPName(500)
        ReDim m_DBData.HPURL(500)
        ReDim m_DBData.HPUse(500)
        ReDim m_DBData.HPDel(500)

        m_DBData.Use_flg = -1

        i = 0

        For i = 0 To 500 - 1

            m_DBData.HPID(i) = -1
            m_DBData.HPName(i) = ""
            m_DBData.HPURL(i) = ""
            m_DBData.HPUse(i) = 0
            m_DBData.HPDel(i) = 0

        Next


        sqlString = "select * from 管理データ where 削除フラグ <> 1"

        Dim dt As DataTable
        dt = ExecuteSql(sqlString)


        i = 0

        For i = 0 To dt.Rows.Count - 1


            sID = dt.Rows(i)("ID").ToString
            sHP_Name = dt.Rows(i)("サイト名").ToString
            sHP_URL = dt.Rows(i)("URL").ToString
            sHP_Use = dt.Rows(i)("使用フラグ").ToString
            sHP_del = dt.Rows(i)("削除フラグ").ToString


            m_DBData.HPID(i) = sID
            m_DBData.HPName(i) = sHP_Name
            m_DBData.HPURL(i) = sHP_URL
            m_DBData.HPUse(i) = sHP_Use
            m_DBData.HPDel(i) = sHP_del

            m_DBData.IDCount = m_DBData.IDCount + 1

            If sHP_Use = 1 Then
                m_DBData.Use_flg = sID
            End If

        Next


        _class = Nothing


        Exit Sub

    End Sub


    Public Sub Delete_DCheckDB()

        ' Removes the row whose ID is m_DBSaveData.HPID from 管理データ outright, unlike
        ' EditDel_DCheckDB, then rebuilds m_DBData. An ID that matches no row deletes nothing, and
        ' the transaction still commits.
        Dim _class As DataCheckClass

        Dim i As Integer
        Dim sqlString As String

        Dim sID As String
        Dim sHP_Name As String
        Dim sHP_URL As String
        Dim sHP_Use As Integer
        Dim sHP_del As Integer

        _class = New DataCheckClass

        sID = m_DBSaveData.HPID
        sHP_Name = m_DBSaveData.HPName
        sHP_URL = m_DBSaveData.HPURL
        sHP_Use = m_DBSaveData.HPUse
        sHP_del = m_DBSaveData.HPDel

        sqlString = "delete from 管理データ where ID = " & sID & ""

        BeginTransaction()
        ExecuteSql(sqlString)
        CommitTransaction()


        m_DBData.IDCount = 0

        ReDim m_DBData.HPID(500)
        ReDim m_DBData.HPName(500)
        ReDim m_DBData.HPURL(500)
        ReDim m_DBData.HPUse(500)
        ReDim m_DBData.HPDel(500)

        m_DBData.Use_flg = -1

        i = 0

        For i = 0 To 500 - 1

            m_DBData.HPID(i) = -1
            m_DBData.HPName(i) = ""
            m_DBData.HPURL(i) = ""
            m_DBData.HPUse(i) = 0
            m_DBData.HPDel(i) = 0

        Next


        sqlString = "select * from 管理データ where 削除フラグ <> 1"

        Dim dt As DataTable
        dt = ExecuteSql(sqlString)


        i = 0

        For i = 0 To dt.Rows.Count - 1


            sID = dt.Rows(i)("ID").ToString
            sHP_Name = dt.Rows(i)("サイト名").ToString
            sHP_URL = dt.Rows(i)("URL").ToString
            sHP_Use = dt.Rows(i)("使用フラグ").ToString
            sHP_del = dt.Rows(i)("削除フラグ").ToString


            m_DBData.HPID(i) = sID
            m_DBData.HPName(i) = sHP_Name
            m_DBData.HPURL(i) = sHP_URL
            m_DBData.HPUse(i) = sHP_Use
            m_DBData.HPDel(i) = sHP_del

            m_DBData.IDCount = m_DBData.IDCount + 1

            If sHP_Use = 1 Then
                m_DBData.Use_flg = sID
            End If

        Next

        _class = Nothing

        Exit Sub

    End Sub

End Class

End Namespace
