' Implements the add-in's lifecycle and its integer-coded text command interface for the Connect
' class, which forwards every call here. p_OnConnection stores the host application, checks the
' host version and builds the shared globals, editor, ribbon, menus, maps and events;
' p_OnDisconnection tears these down again. f_CommandLine reads the module-level fields, so it
' relies on p_OnConnection having run. It maps a command code and argument to a string reply.
Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop


Module ConnectFunctions

#Region "Connect Class Functions"

    'Public instaces
    Friend m_MindManager As Application = Nothing
    ''' <summary>
    ''' Holds the addInInst object passed to p_OnConnection; cleared on disconnection.
    ''' </summary>
    Private o_AddInInstance As Object

    ''' <summary>
    ''' Options, license, asset dictionaries and open maps are all reached through o_G by
    ''' f_CommandLine; it is Nothing until p_OnConnection creates it and after p_OnDisconnection.
    ''' </summary>
    Friend o_G As clsGlobals
    ''' <summary>
    ''' Only p_OnStartupComplete in this module changes it, from UseDefault to False.
    ''' </summary>
    Friend b_StartupComplete As TriState = TriState.UseDefault
    ''' <summary>
    ''' Created after o_G in p_OnConnection and destroyed before it in p_OnDisconnection.
    ''' </summary>
    Friend o_E As clsTopicEditing

    Friend Sub p_OnConnection(ByVal application As Object, _
                       ByVal connectMode As Extensibility.ext_ConnectMode, _
                       ByVal addInInst As Object, _
                       ByRef custom As System.Array)

        ' Any exception in the setup sequence is caught and reported through p_HandleError, so it
        ' does not reach the host; steps after the failing one are skipped.
        Try
            'copy parameters
            m_MindManager = CType(application, Mindjet.MindManager.Interop.Application)
            o_AddInInstance = addInInst

            ' The host's major version string must equal "21" and its full version, compared as
            ' doubles, must be at least 21.0.0. Both checks only report through p_HandleError;
            ' nothing here returns early, so setup continues after a failed check.
            Const T_MinVersion As String = "21.0.0"
            Const T_MajorVersion As String = "21"

            'check version
            If f_GetRunningHostVersionMajor() <> T_MajorVersion Then
                p_HandleError( _
                 "OnConnection() event", _
                 String.Format("Version compiled for v{0} is installed on v{1}", T_MajorVersion, f_GetRunningHostVersionMajor()), _
                 Nothing)
            ElseIf f_GetRunningHostVersionAsDouble("") < _
                   f_GetRunningHostVersionAsDouble(T_MinVersion) Then
                p_HandleError( _
                 "OnConnection event", _
                 String.Format("Host version v{0} is below minimum requirements (v{1})", f_GetRunningHostVersion(), T_MinVersion), _
                 Nothing)
            End If

            'create our global class
            o_G = New clsGlobals()

            'create our editor class
            o_E = New clsTopicEditing()

            ' Ribbon and menus are set up before o_G.Maps.Load, and p_CreateEvents runs last, once
            ' globals, editor and maps all exist.
            p_InitialiseRibbon()
            p_InitialiseMenus()

            Call o_G.Maps.Load()

            p_CreateEvents()

        Catch ex As Exception
            p_HandleError("During ResultsManager3.Connect.OnConnection()", "", ex)
        End Try

    End Sub

    Friend Sub p_OnAddInsUpdate(ByRef custom As System.Array)


    End Sub

    Friend Sub p_OnStartupComplete(ByRef custom As System.Array)

        b_StartupComplete = TriState.False

    End Sub

    ''' <summary>
    ''' Teardown runs editor, globals, events, menus and ribbon tab in that order, then drops the
    ''' host references. o_E is tested for Nothing but o_G is not, so o_G must exist here, which
    ''' holds once p_OnConnection got past creating it.
    ''' </summary>
    Friend Sub p_OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, _
                                 ByRef custom As System.Array)

        If Not o_E Is Nothing Then
            o_E.Destroy()
            o_E = Nothing
        End If

        o_G.Destroy()
        o_G = Nothing

        p_DestroyEvents()
        p_DestroyMenus()
        p_DestroyTab()

        m_MindManager = Nothing
        o_AddInInstance = Nothing

        ' Forces a collection once every reference above is cleared, so the released objects are
        ' reclaimed now rather than at a later collection.
        System.GC.Collect()

    End Sub

    Friend Sub p_OnBeginShutdown(ByRef custom As System.Array)

    End Sub
#End Region

    ' GPO Command Line Calls

#Region "GPO Command Line"

    ''' <summary>
    ''' Reply conventions: success is the empty string, every error starts with "!", and lists are
    ''' joined with vbNewLine (carriage return plus line feed) unless the caller passes its own
    ''' separator. Callers can read all three through codes 8000 to 8002.
    ''' </summary>
    Private Const T_CmdLine_OK As String = ""
    Private Const T_CmdLine_ListSeparator As String = vbNewLine
    Private Const T_CmdLineErrPrefix As String = "!"

    ''' <summary>
    ''' The {0} placeholder receives the offending code or argument, e.g. code 8050 gives "!Unknown
    ''' command 8050".
    ''' </summary>
    Private Const T_CmdLine_UnknownCmd As String = T_CmdLineErrPrefix + "Unknown command {0}"
    Private Const T_CmdLine_UnknownArg As String = T_CmdLineErrPrefix + "Unknown argument {0}"
    Private Const T_CmdLine_NoMapOpen As String = T_CmdLineErrPrefix + "No map open"
    Private Const T_CmdLine_UnsavedMap As String = T_CmdLineErrPrefix + "Map is not saved"
    Private Const T_CmdLine_NoLicense As String = T_CmdLineErrPrefix + "Invalid license"
    Private Const T_CmdLine_CannotEditActivity As String = T_CmdLineErrPrefix + "Cannot edit selection"
    Private Const T_CmdLine_CannotInsertActivity As String = T_CmdLineErrPrefix + "Cannot insert activity at selection"
    Private Const T_CmdLine_CannotFinishActivity As String = T_CmdLineErrPrefix + "Cannot finish activity at selection"
    Private Const T_CmdLine_CannotRefreshDashboard As String = T_CmdLineErrPrefix + "Cannot refresh dashboard queries"
    Private Const T_CmdLine_DashboardRefreshFailed As String = T_CmdLineErrPrefix + "Failed to refresh dashboard queries"
    Private Const T_CmdLine_NoUnpublishedUpdates As String = T_CmdLineErrPrefix + "No unpublished updates"
    Private Const T_CmdLine_CannotPublishUpdates As String = T_CmdLineErrPrefix + "Failed to publish updates"

    ''' <summary>
    ''' Codes lie in the 8000 range and arguments in the 9000 range; f_CommandLine receives both as
    ''' plain Integers and casts them to these enums.
    ''' </summary>
    Friend Enum enumAPICommandCode As Integer
        acc_ReadSuccess = 8000
        acc_ReadErrorPrefix = 8001
        acc_ReadListSeparator = 8002
        acc_ReadAppVersion = 8010
        acc_ReadUserName = 8020
        acc_ReadLicenseStatus = 8030
        acc_ReadAssetDictionaryPath = 8040
        acc_ReadAssetDictionary = 8041
        acc_WriteAssetDictionary = 8042
        acc_UpdateAssetDictionary = 8043
        acc_Run = 8100
    End Enum

    ''' <summary>
    ''' aca_None (0) matches no Case in f_CommandLine, so each command that reads an argument
    ''' answers "!Unknown argument 0" with it.
    ''' </summary>
    Friend Enum enumAPICommandArg As Integer
        aca_None = 0
        aca_Major = 9010
        aca_Minor = 9011
        aca_Build = 9012
        aca_Resources = 9031
        aca_Contexts = 9032
        aca_Areas = 9033
        aca_StartActivityEdit = 9101
        aca_StopActivityEdit = 9102
        aca_FinishActivity = 9103
        aca_InsertActivity = 9104
        aca_RefreshDashboard = 9110
        aca_PublishUpdates = 9120
        aca_PublishUpdatesNow = 9121
    End Enum

    ''' <summary>
    ''' Each branch first assigns a failure text and overwrites it only when the next check passes,
    ''' so the reply names the first failed check, or gives the value or success text when all pass.
    ''' For the asset dictionary commands s_Arg1 is a name list and s_Arg2 an optional separator;
    ''' both must be non-null there, since their Length is read.
    ''' </summary>
    Friend Function f_CommandLine( _
                        ByVal i_CommandCode As Integer, _
                        ByVal i_CommandArg As Integer, _
                        ByVal s_Arg1 As String, _
                        ByVal s_Arg2 As String _
                    ) As String

        ' Default list separator, replaced by s_Arg2 when that is non-empty.
        Dim s_Separator As String = T_CmdLine_ListSeparator
        Dim o_D As clsAssetDictionary

        f_CommandLine = String.Format(T_CmdLine_UnknownCmd, i_CommandCode.ToString)

        Select Case i_CommandCode

            Case enumAPICommandCode.acc_ReadSuccess
                f_CommandLine = T_CmdLine_OK

            Case enumAPICommandCode.acc_ReadErrorPrefix
                f_CommandLine = T_CmdLineErrPrefix

            Case enumAPICommandCode.acc_ReadListSeparator
                f_CommandLine = T_CmdLine_ListSeparator

            Case enumAPICommandCode.acc_ReadUserName
                ' If o_G or its Options is Nothing, the reply stays "!Unknown command 8020" from
                ' the default.
                If Not o_G Is Nothing Then
                    If Not o_G.Options Is Nothing Then
                        f_CommandLine = o_G.Options.MyName
                    End If
                End If

            Case enumAPICommandCode.acc_ReadAppVersion
                f_CommandLine = String.Format(T_CmdLine_UnknownArg, i_CommandArg.ToString)

                ' Any argument other than major, minor or build keeps the default, e.g. 9013 gives
                ' "!Unknown argument 9013".
                Select Case CType(i_CommandArg, enumAPICommandArg)
                    Case enumAPICommandArg.aca_Major
                        f_CommandLine = f_GetAppVersionMajor().ToString
                    Case enumAPICommandArg.aca_Minor
                        f_CommandLine = f_GetAppVersionMinor().ToString
                    Case enumAPICommandArg.aca_Build
                        f_CommandLine = f_GetAppVersionBuild().ToString
                End Select

            Case enumAPICommandCode.acc_ReadLicenseStatus
                f_CommandLine = T_CmdLine_OK
                ' An unlicensed state returns the error prefix followed by the license's own
                ' status text; o_G and Options must exist here.
                If Not o_G.Options.IsLicensed Then
                    f_CommandLine = T_CmdLineErrPrefix + o_G.Options.License.LicenseStatusAsString
                End If

            Case enumAPICommandCode.acc_ReadAssetDictionaryPath, _
                 enumAPICommandCode.acc_ReadAssetDictionary, _
                 enumAPICommandCode.acc_WriteAssetDictionary, _
                 enumAPICommandCode.acc_UpdateAssetDictionary

                o_D = Nothing
                ' All four dictionary commands keep this reply when globals or dictionaries are
                ' missing or the argument is not aca_Resources, aca_Contexts or aca_Areas.
                f_CommandLine = String.Format(T_CmdLine_UnknownArg, i_CommandArg.ToString)

                If Not o_G Is Nothing Then
                    If Not o_G.AssetDictionaries Is Nothing Then

                        Select Case CType(i_CommandArg, enumAPICommandArg)
                            Case enumAPICommandArg.aca_Resources
                                o_D = o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources)

                            Case enumAPICommandArg.aca_Contexts
                                o_D = o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts)

                            Case enumAPICommandArg.aca_Areas
                                o_D = o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas)

                        End Select

                        If Not o_D Is Nothing Then
                            Dim o_List As New List(Of String)

                            Select Case CType(i_CommandCode, enumAPICommandCode)

                                ' Every dictionary operation, reading the path included, answers
                                ' "!Invalid license" unless f_HasValidLicense(False) passes.
                                Case enumAPICommandCode.acc_ReadAssetDictionaryPath
                                    f_CommandLine = T_CmdLine_NoLicense
                                    If f_HasValidLicense(False) Then
                                        f_CommandLine = o_D.FilePath
                                    End If

                                Case enumAPICommandCode.acc_ReadAssetDictionary
                                    f_CommandLine = T_CmdLine_NoLicense
                                    If f_HasValidLicense(False) Then

                                        If s_Arg2.Length > 0 Then
                                            s_Separator = s_Arg2
                                        End If

                                        ' Names are copied into a separate list before sorting, so
                                        ' the dictionary's own order is untouched; Sort uses the
                                        ' default string comparer. Example: names Zed and Ann with
                                        ' separator ";" return "Ann;Zed". An empty dictionary
                                        ' returns the empty string, the same text as success.
                                        o_List.AddRange(o_D.Names.ToArray)
                                        o_List.Sort()
                                        f_CommandLine = Join(o_List.ToArray, s_Separator)
                                    End If

                                Case enumAPICommandCode.acc_WriteAssetDictionary
                                    f_CommandLine = T_CmdLine_NoLicense
                                    If f_HasValidLicense(False) Then
                                        If s_Arg2.Length > 0 Then
                                            s_Separator = s_Arg2
                                        End If

                                        If s_Arg1.Length > 0 Then
                                            ' The separator becomes a line feed before splitting,
                                            ' so a line feed always separates names too, and with
                                            ' the default vbNewLine each CR LF pair becomes one
                                            ' break. Example: "A, B,,C" with separator "," yields
                                            ' A, B and C once names are trimmed and the blank is
                                            ' dropped.
                                            s_Arg1 = s_Arg1.Replace(s_Separator, vbLf)

                                            Dim a_List() As String = s_Arg1.Split(CChar(vbLf))

                                            For Each s_Name As String In a_List
                                                s_Name = s_Name.Trim()
                                                If s_Name.Length > 0 Then
                                                    o_List.Add(s_Name)
                                                End If
                                            Next
                                        End If

                                        ' Write replaces the whole list. An empty s_Arg1 clears
                                        ' the dictionary. Names are trimmed and blanks dropped,
                                        ' and repeated names are dropped by Add.
                                        o_D.Clear()
                                        o_List.ForEach(AddressOf o_D.Add)
                                        ' The reply is OK whatever the list held, including when
                                        ' the dictionary was just cleared.
                                        o_G.AssetDictionaries.ScheduleForSave = True

                                        f_CommandLine = T_CmdLine_OK
                                    End If

                                Case enumAPICommandCode.acc_UpdateAssetDictionary
                                    f_CommandLine = T_CmdLine_NoLicense
                                    If f_HasValidLicense(False) Then
                                        If s_Arg2.Length > 0 Then
                                            s_Separator = s_Arg2
                                        End If

                                        ' Update only adds, never removes. The reply stays
                                        ' "!Unknown argument" with the original s_Arg1 unless at
                                        ' least one new name is added. Example: with Bob present,
                                        ' "Bob;Ann" and separator ";" adds Ann and returns OK,
                                        ' while "Bob" alone returns "!Unknown argument Bob".
                                        f_CommandLine = String.Format(T_CmdLine_UnknownArg, s_Arg1)
                                        If s_Arg1.Length > 0 Then
                                            s_Arg1 = s_Arg1.Replace(s_Separator, vbLf)

                                            Dim a_List() As String = s_Arg1.Split(CChar(vbLf))

                                            For Each s_Name As String In a_List
                                                s_Name = s_Name.Trim()
                                                If s_Name.Length > 0 AndAlso Not o_D.HasName(s_Name) Then
                                                    o_D.Add(s_Name)
                                                    o_G.AssetDictionaries.ScheduleForSave = True

                                                    f_CommandLine = T_CmdLine_OK
                                                End If
                                            Next
                                        End If
                                    End If

                            End Select

                            o_List = Nothing
                            o_D = Nothing
                        End If
                    End If
                End If

            Case enumAPICommandCode.acc_Run

                ' Run commands act on the active map; the nested checks test open map, selection
                ' capability and license, plus saved state for the dashboard refresh, in that
                ' order, so the reply names the first check that failed.
                f_CommandLine = String.Format(T_CmdLine_UnknownArg, i_CommandArg.ToString)

                Select Case CType(i_CommandArg, enumAPICommandArg)

                    Case enumAPICommandArg.aca_StartActivityEdit

                        f_CommandLine = T_CmdLine_NoMapOpen
                        If Not o_G.Maps.ActiveMap Is Nothing Then

                            f_CommandLine = T_CmdLine_CannotEditActivity
                            If o_G.Maps.ActiveMap.Selection.CanEditActivity Then

                                f_CommandLine = T_CmdLine_NoLicense
                                If f_HasValidLicense(False) Then
                                    p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, TriState.True)
                                    f_CommandLine = T_CmdLine_OK
                                End If
                            End If
                        End If

                    ' Needs no open map, only a valid license; passes TriState.False where the
                    ' start command passes TriState.True.
                    Case enumAPICommandArg.aca_StopActivityEdit
                        f_CommandLine = T_CmdLine_NoLicense
                        If f_HasValidLicense(False) Then
                            p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, TriState.False)
                            f_CommandLine = T_CmdLine_OK
                        End If

                    Case enumAPICommandArg.aca_FinishActivity

                        f_CommandLine = T_CmdLine_NoMapOpen
                        If Not o_G.Maps.ActiveMap Is Nothing Then

                            f_CommandLine = T_CmdLine_CannotFinishActivity
                            If o_G.Maps.ActiveMap.Selection.CanFinishActivity Then

                                f_CommandLine = T_CmdLine_NoLicense
                                If f_HasValidLicense(False) Then
                                    ' OK is returned once this call returns; the routine gives
                                    ' back no result to check.
                                    p_CmdActivityFinish(False)
                                    f_CommandLine = T_CmdLine_OK
                                End If
                            End If
                        End If

                    Case enumAPICommandArg.aca_InsertActivity

                        f_CommandLine = T_CmdLine_NoMapOpen
                        If Not o_G.Maps.ActiveMap Is Nothing Then

                            f_CommandLine = T_CmdLine_CannotInsertActivity
                            If o_G.Maps.ActiveMap.Selection.CanInsertActivity Then

                                f_CommandLine = T_CmdLine_NoLicense
                                If f_HasValidLicense(False) Then
                                    p_CmdActionInsert(True)
                                    f_CommandLine = T_CmdLine_OK
                                End If
                            End If
                        End If

                    Case enumAPICommandArg.aca_RefreshDashboard

                        f_CommandLine = T_CmdLine_NoMapOpen
                        If o_G.Maps.HasActiveMap Then

                            f_CommandLine = T_CmdLine_CannotRefreshDashboard
                            If o_G.Maps.ActiveMap.Selection.CanRefreshAllQueries Then

                                f_CommandLine = T_CmdLine_NoLicense
                                If f_HasValidLicense(False) Then

                                    f_CommandLine = T_CmdLine_UnsavedMap
                                    ' The active map's document must be saved, then
                                    ' f_CmdQueryRefreshAll must return True; False gives "!Failed
                                    ' to refresh dashboard queries".
                                    If f_IsSavedMap(o_G.Maps.ActiveMap.Document, False) Then

                                        f_CommandLine = T_CmdLine_DashboardRefreshFailed
                                        If f_CmdQueryRefreshAll(False) Then
                                            f_CommandLine = T_CmdLine_OK
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Case enumAPICommandArg.aca_PublishUpdates, _
                        enumAPICommandArg.aca_PublishUpdatesNow

                        f_CommandLine = T_CmdLine_NoMapOpen
                        If Not o_G.Maps.ActiveMap Is Nothing Then

                            f_CommandLine = T_CmdLine_NoUnpublishedUpdates
                            ' Without unpublished edits the reply is "!No unpublished updates",
                            ' given before the license is checked.
                            If o_G.Maps.ActiveMap.HasUnpublishedEdits Then

                                f_CommandLine = T_CmdLine_NoLicense
                                If f_HasValidLicense(False) Then

                                    f_CommandLine = T_CmdLine_CannotPublishUpdates
                                    ' Both publish arguments share this path; the second argument
                                    ' is True only for aca_PublishUpdatesNow (9121).
                                    If f_QueryPublishEdits(o_G.Maps.ActiveMap, CType(i_CommandArg, enumAPICommandArg) = enumAPICommandArg.aca_PublishUpdatesNow) Then

                                        Call o_G.Maps.ActiveMap.HasMarkers()

                                        f_CommandLine = T_CmdLine_OK
                                    End If
                                End If
                            End If
                        End If

                End Select

        End Select

    End Function

#End Region

End Module
