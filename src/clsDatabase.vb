' Keeps one lazily opened SQLite connection, either in memory or to a file in the application data
' folder, holding imported source documents with their VCO rows, links and assets. Most operations
' first make sure the schema exists through f_GetTables. They then open one transaction by reading
' StartTransaction and commit it by assigning to StartTransaction, so these calls cannot overlap.
' A query session clears the dset table, adds document ids to it, and then runs queries against
' the v1 view, which limits VCO rows to those documents. Results come back as a VCO tree, a
' DataTable or a manifest of documents and counts, and most methods report failures through
' p_HandleError or an error string instead of throwing.
Imports System.Data.SQLite

Friend Class clsDatabase
    ''' <summary>
    ''' SQLite treats this name as a private in-memory database that lasts only while the connection
    ''' stays open, so nothing survives Destroy.
    ''' </summary>
    Private Const T_MemoryFileName As String = ":memory:"
    ''' <summary>
    ''' Used only when PersistDatabaseFile is on, combined with the application data folder by
    ''' FilePath.
    ''' </summary>
    Private Const T_DiskFileName As String = "rm3.sqlite3"
    ''' <summary>
    ''' The single connection shared by every method. GetConnection creates it on first use, and
    ''' only Destroy releases it.
    ''' </summary>
    Private o__Connection As SQLiteConnection = Nothing
    ''' <summary>
    ''' Empty means not yet resolved. Once set, the path stays fixed for this instance, so a later
    ''' change to PersistDatabaseFile has no effect on it.
    ''' </summary>
    Private s__FilePath As String = String.Empty
    ''' <summary>
    ''' Set after the schema has been created so f_GetTables does no further work. StartQuerySession
    ''' resets it on error, which makes the next f_GetTables run the schema script again.
    ''' </summary>
    Private b__HasTables As Boolean = False
    ''' <summary>
    ''' Holds at most one open transaction. Any value other than Nothing means a method has begun a
    ''' transaction and not yet committed it.
    ''' </summary>
    Private o__Transaction As SQLiteTransaction = Nothing

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Closes and drops the shared connection. The next GetConnection opens a fresh one, which for
    ''' the in-memory name is an empty database.
    ''' </summary>
    Friend Sub Destroy()

        If o__Connection IsNot Nothing Then
            o__Connection.Close()
            o__Connection.Dispose()
            o__Connection = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Decides the data source on first use: the disk file when PersistDatabaseFile is set,
    ''' otherwise the in-memory name.
    ''' </summary>
    Private ReadOnly Property FilePath As String
        Get
            If s__FilePath.Length = 0 Then
                If o_G.Options.PersistDatabaseFile Then
                    s__FilePath = IO.Path.Combine(o_G.AppDataFolder, T_DiskFileName)
                Else
                    s__FilePath = T_MemoryFileName
                End If
            End If
            Return s__FilePath
        End Get
    End Property

    ''' <summary>
    ''' Opens the connection on first access. If opening fails, the error is reported, the
    ''' half-built connection is disposed and Nothing is returned, so the next access tries again.
    ''' Callers that use the result directly get an exception, which their own Try blocks catch.
    ''' </summary>
    Private ReadOnly Property GetConnection As SQLiteConnection
        Get
            If o__Connection Is Nothing Then

                Try
                    o__Connection = New SQLiteConnection
                    o__Connection.ConnectionString = String.Format("Data Source='{0}'", FilePath)
                    o__Connection.Open()
                Catch ex As Exception
                    p_HandleError("While connecting to SQLite database", "Exception", ex)
                    If o__Connection IsNot Nothing Then
                        o__Connection.Dispose()
                        o__Connection = Nothing
                    End If
                End Try

            End If

            Return o__Connection

        End Get
    End Property

    ''' <summary>
    ''' Reading this property begins a transaction and returns True. If one is already open, it
    ''' reports the error and returns False, and callers then skip their work. The assigned value is
    ''' ignored: any assignment commits and clears an open transaction and does nothing when none is
    ''' open. For that reason each Finally block can assign it again after the normal path has
    ''' already committed, and an assignment made after an exception commits whatever statements ran
    ''' before it.
    ''' </summary>
    Private Property StartTransaction As Boolean
        'Start a db transaction... returns True if transaction created
        Get
            If o__Transaction Is Nothing Then
                o__Transaction = Me.GetConnection.BeginTransaction
                Return True
            Else
                p_HandleError("In clsVCOs.f_GetTransaction()", _
                              "Transaction already active", Nothing)
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If o__Transaction IsNot Nothing Then
                o__Transaction.Commit()
                o__Transaction.Dispose()
                o__Transaction = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Creates every table and both views once per instance and returns whether the schema is
    ''' ready. CREATE ... IF NOT EXISTS lets a persisted file be reused without errors. After an
    ''' exception the flag stays False, so the next caller tries again.
    ''' </summary>
    Private Function f_GetTables() As Boolean
        Dim s_SQLCommand As String = String.Empty
        Dim b_DoDelete As Boolean = False
        Dim o_SQLCommand As SQLiteCommand = Nothing

        If Not b__HasTables Then

            Try
                ' Rows are wiped only when the file is kept but its content is not. For example,
                ' PersistDatabaseFile=True and PersistDatabaseContent=False give True, and every
                ' data table is emptied. With PersistDatabaseFile=False the in-memory database
                ' already starts empty, so nothing is deleted.
                b_DoDelete = o_G.Options.PersistDatabaseFile And _
                             Not o_G.Options.PersistDatabaseContent
                o_SQLCommand = New SQLiteCommand(GetConnection)
                Using o_SQLCommand

                    ' One row per VCO per source document. The UNIQUE pair allows the same guid in
                    ' different documents but only once within a document. Columns with no
                    ' declared type store values as the inserting script supplies them.
                    s_SQLCommand = "CREATE TABLE IF NOT EXISTS vco (" & _
                                        "vco_pk INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL, " & _
                                        "vco_guid TEXT NOT NULL, " & _
                                        "sd_id INTEGER NOT NULL, " & _
                                        "vco_project TEXT, " & _
                                        "vco_subproject TEXT, " & _
                                        "vco_type INTEGER NOT NULL, " & _
                                        "vco_readonly INTEGER, " & _
                                        "vco_summary TEXT NOT NULL, " & _
                                        "vco_percent INTEGER, " & _
                                        "vco_priority INTEGER, " & _
                                        "vco_priority_raw INTEGER, " & _
                                        "vco_dtstart, " & _
                                        "vco_dtstart_raw, " & _
                                        "vco_dtend, " & _
                                        "vco_dtend_raw, " & _
                                        "vco_rt_period, " & _
                                        "vco_rt_interval, " & _
                                        "vco_nextaction INTEGER, " & _
                                        "vco_committed INTEGER, " & _
                                        "vco_committed_raw INTEGER, " & _
                                        "vco_deadline INTEGER, " & _
                                        "vco_description TEXT, " & _
                                        "vco_xdescription TEXT, " & _
                                        "UNIQUE (sd_id,vco_guid))"
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                    If b_DoDelete Then
                        s_SQLCommand = "DELETE FROM vco;"
                        o_SQLCommand.CommandText = s_SQLCommand
                        o_SQLCommand.ExecuteNonQuery()
                    End If

                    '
                    'Source document data
                    '
                    s_SQLCommand = "CREATE TABLE IF NOT EXISTS sd (" & _
                                        "sd_id INTEGER PRIMARY KEY NOT NULL UNIQUE, " & _
                                        "sd_path TEXT NOT NULL, " & _
                                        "sd_name TEXT NOT NULL, " & _
                                        "sd_type INTEGER)"
                    ' sd_id is an explicit key without AUTOINCREMENT, so document ids come from
                    ' the statements that insert the rows.
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                    If b_DoDelete Then
                        s_SQLCommand = "DELETE FROM sd;"
                        o_SQLCommand.CommandText = s_SQLCommand
                        o_SQLCommand.ExecuteNonQuery()
                    End If

                    '
                    'Source document links
                    '
                    s_SQLCommand = "CREATE TABLE IF NOT EXISTS sdl (" & _
                            "sd_id INTEGER, " & _
                            "sdl_url TEXT NOT NULL, " & _
                            "UNIQUE (sd_id, sdl_url));"
                    ' Links are keyed by document and URL together, so inserting the same URL
                    ' twice for one document violates the constraint.
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                    If b_DoDelete Then
                        s_SQLCommand = "DELETE FROM sdl;"
                        o_SQLCommand.CommandText = s_SQLCommand
                        o_SQLCommand.ExecuteNonQuery()
                    End If

                    '
                    'Asset data
                    '
                    s_SQLCommand = "CREATE TABLE IF NOT EXISTS ast (" & _
                                        "ast_id INTEGER PRIMARY KEY NOT NULL UNIQUE, " & _
                                        "ast_type INTEGER NOT NULL, " & _
                                        "ast_inherit INTEGER NOT NULL, " & _
                                        "ast_format INTEGER NOT NULL, " & _
                                        "ast_value TEXT NOT NULL, " & _
                                        "ast_group TEXT, " & _
                                        "ast_name TEXT );"
                    ' Assets carry no document id, so deletes per document in RemoveSourceDoc do
                    ' not touch this table.
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                    If b_DoDelete Then
                        s_SQLCommand = "DELETE FROM ast;"
                        o_SQLCommand.CommandText = s_SQLCommand
                        o_SQLCommand.ExecuteNonQuery()
                    End If

                    '
                    'VCO-Asset Join
                    '
                    s_SQLCommand = "CREATE TABLE IF NOT EXISTS vcoast (" & _
                                        "sd_id INTEGER NOT NULL, " & _
                                        "vco_guid TEXT NOT NULL, " & _
                                        "ast_id INTEGER NOT NULL, " & _
                                        "ast_role INTEGER NOT NULL, " & _
                                        "ast_raw INTEGER NOT NULL );"
                    ' Links VCOs to assets by the pair (sd_id, vco_guid) rather than by vco_pk,
                    ' and records the role of each asset. There is no uniqueness constraint.
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                    If b_DoDelete Then
                        s_SQLCommand = "DELETE FROM vcoast;"
                        o_SQLCommand.CommandText = s_SQLCommand
                        o_SQLCommand.ExecuteNonQuery()
                    End If

                    ' The session set is always emptied, whatever the persistence options, so a
                    ' query session never carries over from an earlier run.
                    s_SQLCommand = "CREATE TABLE IF NOT EXISTS dset (sd_id INTEGER UNIQUE NOT NULL );"
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()
                    s_SQLCommand = "DELETE FROM dset;"
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                    ' v2 pairs each VCO-asset link with its asset row.
                    s_SQLCommand = "CREATE VIEW IF NOT EXISTS v2 AS SELECT * FROM vcoast JOIN ast ON " & _
                                        "(vcoast.ast_id=ast.ast_id);"
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()
                    ' v1 keeps only VCOs whose document is in dset and attaches their assets. It
                    ' gives one row per attached asset, and because of the LEFT OUTER JOIN, one
                    ' row with null asset columns for a VCO that has no assets. For example, a VCO
                    ' with 3 assets produces 3 v1 rows, and a VCO with none produces 1.
                    s_SQLCommand = "CREATE VIEW IF NOT EXISTS v1 AS SELECT * FROM vco " & _
                                        "INNER JOIN dset ON (vco.sd_id=dset.sd_id) " & _
                                        "LEFT OUTER JOIN v2 AS tbl_temp1 ON " & _
                                        "((vco.vco_guid=tbl_temp1.vco_guid) AND " & _
                                        "(vco.sd_id=tbl_temp1.sd_id)); "
                    o_SQLCommand.CommandText = s_SQLCommand
                    o_SQLCommand.ExecuteNonQuery()

                End Using

                b__HasTables = True

            Catch ex As Exception
                ' The message includes the statement that was being built or run when the failure
                ' happened.
                p_HandleError("While creating database tables" & vbCrLf & s_SQLCommand, _
                              "Exception", ex)
                b__HasTables = False
            Finally
                If o_SQLCommand IsNot Nothing Then
                    o_SQLCommand.Dispose()
                    o_SQLCommand = Nothing
                End If
            End Try

        End If

        Return b__HasTables

    End Function

    ''' <summary>
    ''' Both values take the same branch in f_AssembleQuery, so they currently produce identical
    ''' SQL.
    ''' </summary>
    Friend Enum enumQueryClass As Integer
        qcs_Full = 0          'Send the full clause
        qcs_Test            'Just send a test
    End Enum

    ''' <summary>
    ''' Builds the SQL text for a query. Several parameters are ByRef and are written back: a blank
    ''' select clause becomes "*", the advanced SQL is trimmed, and an ORDER BY found in the
    ''' advanced SQL is returned as the order clause. When advanced SQL is given, it replaces the
    ''' assembled query entirely.
    ''' </summary>
    Friend Function f_AssembleQuery(ByVal e_QueryClass As enumQueryClass, _
                                    ByRef s_SelectClause As String, _
                                    ByRef s_WhereClause As String, _
                                    ByRef s_OrderbyClause As String, _
                                    ByRef s_AdvSQL As String) As String
        Dim s_Query As String = String.Empty
        Dim i_Pos As Integer

        s_AdvSQL = s_AdvSQL.Trim
        If s_AdvSQL.Length = 0 Then

            ' A select clause that is blank or only spaces becomes "*", and that value is also
            ' returned to the caller.
            If s_SelectClause.Trim.Length = 0 Then
                s_SelectClause = "*"
            End If

            Dim s_JoinedSet As String
            ' The user's WHERE filters an inner copy of v1 that yields vco_pk values. Joining
            ' those back to v1 on vco_pk returns every asset row of each VCO that has at least one
            ' matching row, not only the matching rows.
            s_JoinedSet = String.Format("({0} INNER JOIN", "v1")
            s_JoinedSet &= String.Format(" (SELECT {0}, {1} AS {2} FROM {3}", _
                                         "vco_pk", "ast_id", "ast_idm", "v1")

            Select Case e_QueryClass

                Case enumQueryClass.qcs_Full, _
                     enumQueryClass.qcs_Test

                    ' Worked example with select "vco_summary", where "ast_value='x'" and order
                    ' "vco_priority": SELECT vco_summary FROM (v1 INNER JOIN (SELECT vco_pk,
                    ' ast_id AS ast_idm FROM v1  WHERE ast_value='x') USING (vco_pk)) ORDER BY
                    ' vco_priority;
                    s_Query = String.Format("SELECT {0} FROM {1} ", s_SelectClause, s_JoinedSet)
                    If s_WhereClause.Length > 0 Then s_Query &= String.Format(" WHERE {0}", s_WhereClause)
                    s_Query &= String.Format(") USING ({0}))", "vco_pk")
                    If s_OrderbyClause.Length > 0 Then s_Query &= String.Format(" ORDER BY {0}", s_OrderbyClause)

            End Select

            ' The semicolon is added only to assembled queries. Advanced SQL is used exactly as
            ' the user wrote it.
            s_Query &= ";"

        Else

            s_Query = s_AdvSQL
            'Look for ORDER BY clause
            i_Pos = s_AdvSQL.LastIndexOf("ORDER BY", StringComparison.CurrentCultureIgnoreCase)
            ' LastIndexOf finds the final ORDER BY, ignoring case. The text after it, including
            ' any trailing semicolon, goes back as the order clause. For example, "SELECT * FROM
            ' v1 ORDER BY vco_priority;" yields " vco_priority;". If there is no ORDER BY, the
            ' caller's order clause is left as it was.
            If i_Pos >= 0 Then
                s_OrderbyClause = s_AdvSQL.Substring(i_Pos + "ORDER BY".Length)
            End If

        End If

        'Replace asset names with user options
        ' Quoted asset placeholders, in advanced SQL too, become the user's name as an SQL
        ' literal with quotes doubled, so a'b becomes 'a''b'. After StartQuerySession blanks
        ' MyName, they become '' until MyName is set again.
        s_Query = s_Query.Replace("'" & My.Resources.T_AssetNameMe & "'", _
                                  "'" & Replace(o_G.Options.MyName, "'", "''") & "'")
        s_Query = s_Query.Replace("'" & My.Resources.T_AssetNameMyName & "'", _
                                  "'" & Replace(o_G.Options.MyName, "'", "''") & "'")

        Return s_Query

    End Function

    ''' <summary>
    ''' Reads the script file into lines and passes them to the overload that takes lines. A read
    ''' failure is reported and gives False.
    ''' </summary>
    Friend Function AddSourceDoc(ByVal s_ScriptPath As String, _
                                 ByVal e_Action As clsDocLink.enumDocLinkAction, _
                                 Optional ByVal o_SourceDoc As clsSourceDoc = Nothing) As Boolean
        Dim b_Result As Boolean = False
        Dim a_Lines() As String

        Try
            a_Lines = IO.File.ReadAllLines(s_ScriptPath)
            b_Result = AddSourceDoc(a_Lines, e_Action, o_SourceDoc)

        Catch ex As Exception
            p_HandleError(String.Format("While running SQL Script at {0}", s_ScriptPath), _
                          "Exception", ex)
            b_Result = False
        End Try

        Return b_Result

    End Function

    ''' <summary>
    ''' Runs a SQL script one line at a time inside one transaction, so each statement must fit on a
    ''' single line. When a source document is passed, the method then fills it from its sd row and,
    ''' for LoadAll and ReloadAll, from its sdl links. The Finally assignment commits whatever lines
    ''' ran, even after an error.
    ''' </summary>
    Friend Function AddSourceDoc(ByRef s_Lines() As String, _
                                 ByVal e_Action As clsDocLink.enumDocLinkAction, _
                                 Optional ByVal o_SourceDoc As clsSourceDoc = Nothing) As Boolean
        Dim b_Result As Boolean
        ' The command is created before the Try, so an exception from creating it reaches the
        ' caller instead of p_HandleError.
        Dim o_Command As SQLiteCommand = Me.GetConnection.CreateCommand
        Dim o_Reader As SQLiteDataReader = Nothing
        Dim s_TempStr As String

        b_Result = False

        Try
            ' The tables are checked first. If another transaction is open, nothing runs and the
            ' result stays False.
            If f_GetTables() AndAlso StartTransaction Then

                'Get the script
                For Each s_Line As String In s_Lines
                    If s_Line.Trim.Length > 0 Then
                        If Not s_Line.StartsWith("/* ") Then
                            o_Command.CommandText = s_Line
                            o_Command.ExecuteNonQuery()
                        End If
                    End If
                Next

                If o_SourceDoc IsNot Nothing Then
                    '
                    'If SourceDoc specified:
                    '   Return SD filespec and name
                    '   Return any links for SD of specified action
                    '
                    o_Command.CommandText = "SELECT sd_path, sd_name FROM sd WHERE (sd_id = " & _
                                            o_SourceDoc.DocumentID.ToString & ");"
                    ' The document id is written into the SQL as integer text. The reader is
                    ' closed before the command is reused for the link query.
                    o_Reader = o_Command.ExecuteReader

                    ' If the document has no sd row, the source document is left unchanged.
                    If o_Reader.Read Then
                        s_TempStr = o_Reader.GetString(o_Reader.GetOrdinal("sd_path"))
                        o_SourceDoc.FilePath = s_TempStr
                        s_TempStr = o_Reader.GetString(o_Reader.GetOrdinal("sd_name"))
                        o_SourceDoc.FilePath = s_TempStr
                    End If

                    o_Reader.Close()

                    'Get any links for this action
                    If e_Action = clsDocLink.enumDocLinkAction.dla_LoadAll Or _
                        e_Action = clsDocLink.enumDocLinkAction.dla_ReloadAll Then
                        ' Links are loaded only for LoadAll and ReloadAll. Any other action leaves
                        ' DocLinks untouched.
                        o_Command.CommandText = String.Format("SELECT {0} FROM {1} WHERE {2}={3};", _
                                                                "sdl_url", "sdl", _
                                                                "sd_id", o_SourceDoc.DocumentID.ToString)
                        o_Reader = o_Command.ExecuteReader
                        While o_Reader.Read
                            s_TempStr = o_Reader.GetString(o_Reader.GetOrdinal("sdl_url"))
                            ' Each URL is added with the same action the caller passed in.
                            o_SourceDoc.DocLinks.Add(s_TempStr, e_Action)
                        End While
                        o_Reader.Close()

                    End If

                End If

                ' True only when the tables exist, the transaction started, every line ran and the
                ' document lookups succeeded.
                b_Result = True

            End If

        Catch ex As Exception
            p_HandleError(String.Format("While running SQL script at command:" & vbCrLf & _
                                        o_Command.CommandText), "Exception", ex)

            b_Result = False
        Finally
            StartTransaction = False
            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
            If o_Reader IsNot Nothing Then
                o_Reader.Close()
                o_Reader = Nothing
            End If
        End Try

        Return b_Result

    End Function

#Region " RemoveSourceDoc "

    ''' <summary>
    ''' Deletes every vco, sdl, sd and vcoast row for one document inside a single transaction.
    ''' Asset rows remain, and the document's dset row is left in place, so it stays in the session
    ''' set while v1 shows no VCOs for it.
    ''' </summary>
    Friend Sub RemoveSourceDoc(ByVal i_SourceDocID As Integer)
        Dim o_Command As SQLiteCommand = Nothing
        Try
            If f_GetTables() AndAlso StartTransaction Then

                o_Command = Me.GetConnection.CreateCommand
                Using o_Command

                    'Remove from DB
                    o_Command.CommandText = String.Format("DELETE FROM {0} WHERE {1}={2};", _
                                                          "vco", "sd_id", i_SourceDocID.ToString)
                    o_Command.ExecuteNonQuery()
                    o_Command.CommandText = String.Format("DELETE FROM {0} WHERE {1}={2};", _
                                                          "sdl", "sd_id", i_SourceDocID.ToString)
                    o_Command.ExecuteNonQuery()
                    o_Command.CommandText = String.Format("DELETE FROM {0} WHERE {1}={2};", _
                                                          "sd", "sd_id", i_SourceDocID.ToString)
                    o_Command.ExecuteNonQuery()
                    o_Command.CommandText = String.Format("DELETE FROM {0} WHERE {1}={2};", _
                                                          "vcoast", "sd_id", i_SourceDocID.ToString)
                    o_Command.ExecuteNonQuery()
                End Using

                ' Commits on success, so the same assignment in Finally then finds no transaction
                ' and does nothing.
                StartTransaction = False

            End If

        Catch ex As Exception
            p_HandleError(String.Format("In FlushSourceDoc()"), "Exception", ex)

        Finally
            StartTransaction = False
            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
        End Try

    End Sub

#End Region

#Region " GetVCOCount "

    ''' <summary>
    ''' Counts VCO rows for one document, or for the whole table when the id is 0. The result is 0
    ''' when the count fails, when the tables are missing or when another transaction is already
    ''' open.
    ''' </summary>
    Friend Function GetVCOCount(Optional ByVal i_SourceDocID As Integer = 0) As Integer
        Dim i_Result As Integer
        Dim o_Command As SQLiteCommand = Nothing
        Dim o_Reader As SQLiteDataReader = Nothing

        i_Result = 0

        Try
            If f_GetTables() AndAlso StartTransaction Then

                o_Command = Me.GetConnection.CreateCommand
                Using o_Command

                    ' For example, id 5 runs SELECT COUNT(*) FROM vco WHERE sd_id=5;. The id 0 is
                    ' treated as meaning all documents, never as a document id.
                    If i_SourceDocID <> 0 Then
                        'SourceDoc version
                        o_Command.CommandText = String.Format("SELECT COUNT(*) FROM {0} WHERE {1}={2};", _
                                                              "vco", "sd_id", i_SourceDocID.ToString)
                        o_Reader = o_Command.ExecuteReader

                        If o_Reader.Read Then
                            ' SQLite returns the count as a 64-bit value, and CInt narrows it to
                            ' Integer.
                            i_Result = CInt(o_Reader.Item(0))
                        End If
                        o_Reader.Close()
                        o_Reader = Nothing

                    Else
                        'DB version
                        o_Command.CommandText = String.Format("SELECT COUNT(*) FROM {0}", _
                                                              "vco")
                        o_Reader = o_Command.ExecuteReader

                        If o_Reader.Read Then
                            i_Result = CInt(o_Reader.Item(0))
                        End If
                        o_Reader.Close()
                        o_Reader = Nothing

                    End If

                End Using

                StartTransaction = False

            End If

        Catch ex As Exception
            p_HandleError(String.Format("In clsDatabase.GetVCOCount()"), "Exception", ex)

        Finally

            StartTransaction = False
            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
            If o_Reader IsNot Nothing Then
                o_Reader.Close()
                o_Reader = Nothing
            End If

        End Try

        Return i_Result

    End Function

#End Region

#Region " ReimportToVCO "

    ''' <summary>
    ''' Finds one vco row by document, type and guid, and loads it into the VCO passed in. Returns
    ''' True only when a row was found.
    ''' </summary>
    Friend Function ReimportToVCO(ByRef o_VCO As clsVCO, _
                                  ByVal i_SourceDocID As Integer, _
                                  ByVal e_VCOType As clsVCO.enumVCOType, _
                                  ByVal k_Guid As Guid, _
                                  ByRef s_ColumnNames() As String) As Boolean
        Dim b_Result As Boolean
        Dim s_GuidFieldName As String
        Dim o_Command As SQLiteCommand = Nothing
        Dim o_Reader As SQLiteDataReader = Nothing

        b_Result = False

        Try
            If f_GetTables() AndAlso StartTransaction Then

                o_Command = Me.GetConnection.CreateCommand
                Using o_Command

                    ' Which column holds the guid depends on the type: projects match vco_project,
                    ' subprojects match vco_subproject and every other type matches vco_guid.
                    s_GuidFieldName = "vco_guid"
                    If e_VCOType = clsVCO.enumVCOType.vct_Project Then
                        s_GuidFieldName = "vco_project"
                    ElseIf e_VCOType = clsVCO.enumVCOType.vct_Subproject Then
                        s_GuidFieldName = "vco_subproject"
                    End If

                    ' Guid.ToString gives lowercase hyphenated text. Since SQLite compares TEXT
                    ' with = case-sensitively by default, the stored guid must be in that same
                    ' form to match.
                    o_Command.CommandText = String.Format("SELECT * FROM {0} WHERE (({1}={2}) AND ({3}={4}) AND ({5}='{6}'));", _
                                                          "vco", "sd_id", i_SourceDocID.ToString, _
                                                          "vco_type", CInt(e_VCOType).ToString, _
                                                          s_GuidFieldName, k_Guid.ToString)
                    o_Reader = o_Command.ExecuteReader

                    ' Only the first matching row is imported, even if more rows match.
                    If o_Reader.Read Then

                        ' The caller's column-name array acts as a cache. It is filled from the
                        ' reader on the first hit when it is empty and reused on later calls,
                        ' which works because SELECT * from vco always returns the same columns.
                        ' Passing Nothing makes Length throw, which is caught and gives False.
                        If s_ColumnNames.Length = 0 Then
                            ReDim s_ColumnNames(o_Reader.FieldCount - 1)
                            For i As Integer = 0 To o_Reader.FieldCount - 1
                                s_ColumnNames(i) = o_Reader.GetName(i)
                            Next
                        End If

                        o_VCO.SQLImport(o_Reader, s_ColumnNames, N_NoIndex)
                        b_Result = True
                    End If
                    o_Reader.Close()
                    o_Reader = Nothing
                End Using

                StartTransaction = False

            End If

        Catch ex As Exception
            p_HandleError(String.Format("In clsDatabase.f_GetVCOSummary()"), "Exception", ex)
            b_Result = False

        Finally
            StartTransaction = False
            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
            If o_Reader IsNot Nothing Then
                o_Reader.Close()
                o_Reader = Nothing
            End If
        End Try

        Return b_Result

    End Function

#End Region

#Region " Query session "

    ''' <summary>
    ''' Begins a new query session by blanking MyName and emptying dset. Until AddToQuerySession
    ''' adds documents, v1 therefore returns no rows. No transaction is used here.
    ''' </summary>
    Friend Sub StartQuerySession()
        Dim o_SQLCommand As SQLiteCommand = Nothing

        Try
            o_G.Options.MyName = String.Empty

            If f_GetTables() Then
                o_SQLCommand = New SQLiteCommand(GetConnection)
                Using o_SQLCommand
                    o_SQLCommand.CommandText = "DELETE FROM dset;"
                    o_SQLCommand.ExecuteNonQuery()
                End Using
            End If

        Catch ex As Exception
            p_HandleError("In clsDatabase.StartQuerySession", "Exception", ex)
            ' Resetting the flag makes the next f_GetTables rebuild the schema, which also empties
            ' dset.
            b__HasTables = False

        Finally
            If o_SQLCommand IsNot Nothing Then
                o_SQLCommand.Dispose()
                o_SQLCommand = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Adds one document to the session set. Because sd_id is UNIQUE, REPLACE INTO keeps a single
    ''' row per id, so adding id 4 twice leaves one row for 4.
    ''' </summary>
    Friend Sub AddToQuerySession(ByVal i_SourceDocID As Integer)
        Dim o_SQLCommand As SQLiteCommand = Nothing

        Try
            If f_GetTables() Then
                o_SQLCommand = Me.GetConnection.CreateCommand
                Using o_SQLCommand
                    o_SQLCommand.CommandText = String.Format("REPLACE INTO {0} ({1}) VALUES({2});", _
                                                             "dset", "sd_id", i_SourceDocID.ToString)
                    o_SQLCommand.ExecuteNonQuery()
                End Using
            End If

        Catch ex As Exception
            p_HandleError(String.Format("In clsDatabase.AddToQuerySession()"), "Exception", ex)
        Finally
            If o_SQLCommand IsNot Nothing Then
                o_SQLCommand.Dispose()
                o_SQLCommand = Nothing
            End If
        End Try

    End Sub

#End Region

#Region " QueryToTree "

    ''' <summary>
    ''' Runs an already built query, for example one from f_AssembleQuery, inside a transaction and
    ''' builds a VCO tree from the reader. The where and order clauses go only to the tree
    ''' constructor, not into the SQL. Failures return Nothing, with the reason in s_Error.
    ''' </summary>
    Friend Function QueryToTree(ByVal s_SelectClause As String, _
                                ByVal s_WhereClause As String, _
                                ByVal s_OrderbyClause As String, _
                                ByVal s_Query As String, _
                                ByVal o_ReferenceAssets As clsAssets, _
                                ByRef s_Error As String _
                                ) As clsVCOTree

        Dim o_Command As SQLiteCommand = Nothing
        Dim o_Reader As SQLiteDataReader = Nothing
        Dim o_Result As clsVCOTree = Nothing

        s_Error = String.Empty

        Try
            If f_GetTables() Then

                If StartTransaction Then

                    o_Command = Me.GetConnection.CreateCommand
                    Using o_Command

                        o_Command.CommandText = s_Query
                        o_Reader = o_Command.ExecuteReader
                        ' The reader is still open while the tree constructor reads through it,
                        ' and it is closed only after construction finishes.
                        o_Result = New clsVCOTree(o_Reader, s_WhereClause, s_OrderbyClause, o_ReferenceAssets)
                        o_Reader.Close()
                        o_Reader = Nothing

                    End Using

                    StartTransaction = False

                Else
                    s_Error = "Database transaction not started"
                End If

            Else
                s_Error = "Database tables not created"
            End If

        Catch ex As Exception
            s_Error = ex.Message
            o_Result = Nothing
        Finally
            StartTransaction = False
            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
            If o_Reader IsNot Nothing Then
                o_Reader.Close()
                o_Reader = Nothing
            End If
        End Try

        Return o_Result

    End Function

#End Region

#Region " QueryToDataTable "

    ''' <summary>
    ''' Runs any query and copies its rows into a new DataTable, creating one column per visible
    ''' field name. Failures return Nothing, with the message in s_Error.
    ''' </summary>
    Friend Function QueryToDataTable(ByVal s_Query As String, _
                                     ByVal o_ReferenceAssets As clsAssets, _
                                     ByRef s_Error As String _
                                    ) As DataTable

        Dim o_Command As SQLiteCommand = Nothing
        Dim o_Reader As SQLiteDataReader = Nothing
        Dim o_Result As DataTable = Nothing
        Dim o_Row As DataRow

        s_Error = String.Empty

        Try
            If f_GetTables() Then

                If StartTransaction Then

                    o_Command = Me.GetConnection.CreateCommand
                    Using o_Command

                        o_Command.CommandText = s_Query
                        o_Reader = o_Command.ExecuteReader
                        o_Result = New DataTable
                        For i As Integer = 0 To o_Reader.VisibleFieldCount - 1
                            ' Column names must differ. A repeated name, which SELECT * over
                            ' joined tables can produce, makes Columns.Add throw, and that message
                            ' comes back through s_Error.
                            o_Result.Columns.Add(o_Reader.GetName(i))
                        Next
                        While o_Reader.Read()
                            o_Row = o_Result.Rows.Add()
                            For j As Integer = 0 To o_Reader.VisibleFieldCount - 1
                                ' Null values are skipped, so those cells keep the new row's
                                ' default value.
                                If Not o_Reader.IsDBNull(j) Then
                                    o_Row(j) = o_Reader.GetValue(j)
                                End If
                            Next
                            o_Row = Nothing
                        End While
                        o_Reader.Close()
                        o_Reader = Nothing

                    End Using

                    StartTransaction = False

                Else
                    s_Error = "Database transaction not started"
                End If

            Else
                s_Error = "Database tables not created"
            End If

        Catch ex As Exception
            s_Error = ex.Message
            ' A partly filled table is disposed so the caller gets either a complete table or
            ' Nothing.
            If o_Result IsNot Nothing Then
                o_Result.Dispose()
                o_Result = Nothing
            End If
        Finally
            StartTransaction = False
            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
            If o_Reader IsNot Nothing Then
                o_Reader.Close()
                o_Reader = Nothing
            End If
        End Try

        Return o_Result

    End Function

#End Region

#Region " GetScriptSessionManifest "

    ''' <summary>
    ''' Lists the session's documents and counts distinct VCOs without opening a transaction. It
    ''' returns False only when an exception occurs, and in that case the arrays may already be
    ''' partly filled.
    ''' </summary>
    Friend Function GetSessionManifest(ByVal b_AllDocuments As Boolean, _
                                       ByRef i_SourceDocCount As Integer, _
                                       ByRef s_SourceDocNames() As String, _
                                       ByRef s_SourceDocPaths() As String, _
                                       ByRef i_VCOCount As Integer) As Boolean
        Dim o_Command As SQLiteCommand = Nothing
        Dim o_Reader As SQLiteDataReader = Nothing

        s_SourceDocPaths = Nothing
        s_SourceDocNames = Nothing
        i_SourceDocCount = 0
        i_VCOCount = 0
        ' Assigning to the function name sets the return value, which stays True unless the Catch
        ' changes it.
        GetSessionManifest = True

        Try

            If f_GetTables() Then
                o_Command = Me.GetConnection.CreateCommand
                Using o_Command

                    'Get SourceDoc paths from dset or v(uery)1
                    If b_AllDocuments Then
                        ' With b_AllDocuments set, every document in dset is listed. Otherwise
                        ' only documents that have at least one VCO in v1 are listed. GROUP BY
                        ' lists each document once even though it joins to many v1 rows.
                        o_Command.CommandText = "SELECT sd_path, sd_name FROM " & _
                                                "(dset INNER JOIN sd ON (dset.sd_id = sd.sd_id)) " & _
                                                "GROUP BY dset.sd_id;"
                    Else
                        o_Command.CommandText = "SELECT sd_path, sd_name FROM " & _
                                                "(v1 INNER JOIN sd ON (v1.sd_id = sd.sd_id)) " & _
                                                "GROUP BY v1.sd_id;"
                    End If

                    o_Reader = o_Command.ExecuteReader

                    While o_Reader.Read

                        ' The arrays grow by one element per listed document with ReDim Preserve.
                        ' They stay Nothing when no document is listed, so callers must check
                        ' i_SourceDocCount before indexing.
                        If Not o_Reader.IsDBNull(o_Reader.GetOrdinal("sd_path")) Then
                            ReDim Preserve s_SourceDocPaths(i_SourceDocCount)
                            s_SourceDocPaths(i_SourceDocCount) = o_Reader.GetString(o_Reader.GetOrdinal("sd_path"))
                            ReDim Preserve s_SourceDocNames(i_SourceDocCount)
                            s_SourceDocNames(i_SourceDocCount) = o_Reader.GetString(o_Reader.GetOrdinal("sd_name"))
                            i_SourceDocCount += 1
                        End If

                    End While

                    o_Reader.Close()

                    'And VCO distinct count
                    o_Command.CommandText = "SELECT COUNT(DISTINCT vco_pk) FROM v1;"
                    o_Reader = o_Command.ExecuteReader

                    If o_Reader.Read AndAlso Not o_Reader.IsDBNull(0) Then
                        i_VCOCount = o_Reader.GetInt32(0)
                    End If

                    o_Reader.Close()
                    o_Reader = Nothing

                End Using
            End If

        Catch ex As Exception
            p_HandleError(String.Format("In clsDatabase.AddToQuerySession()"), "Exception", ex)
            GetSessionManifest = False

        Finally

            If o_Command IsNot Nothing Then
                o_Command.Dispose()
                o_Command = Nothing
            End If
            If o_Reader IsNot Nothing Then
                o_Reader.Close()
                o_Reader = Nothing
            End If

        End Try

    End Function

#End Region

    ''' <summary>
    ''' Once the schema flag is set this call does nothing. After a failure in StartQuerySession has
    ''' reset the flag, it rebuilds the schema, which also empties dset.
    ''' </summary>
    Friend Sub EndQuerySession()
        f_GetTables()
    End Sub

End Class
