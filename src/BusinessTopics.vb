' Registers a custom query business type with MindManager and manages how query settings live on
' map topics: a title, a description, an active flag and SELECT, WHERE, ORDER BY and advanced SQL
' text held as custom properties. The type's context-menu commands let the user edit, copy, paste,
' clear and pack or unpack these settings on the selected topic. Copy and clear serialise the
' settings into a sectioned text block with f_QueryToString, and paste parses that block back with
' f_QueryFromString. Packing moves a topic's subtopics into numbered topic attributes, and
' unpacking restores them as subtopics in the same order. p_CreateBusinessTypes must run before
' any command or event can fire, and p_DestroyBusinessTypes releases everything.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Xml

Module BusinessTopics
    Private Enum enumQueryData
        qud_None = 0
        qud_Title = 1
        qud_Description = 2
        qud_Active = 3
        qud_SelectClause = 10
        qud_WhereClause = 12
        qud_OrderByClause = 15
        qud_AdvSQL = 20
    End Enum
    ''' <summary>
    ''' Prefix shared by every business type URI in this add-in; f_HasBusinessTopic treats any topic
    ''' whose type URI starts with it as one of its own, and the query type's URI begins with this
    ''' base.
    ''' </summary>
    Private Const T_URIBase As String = "www.peldelix.com/uri/rm"
    ''' <summary>
    ''' Identity of the query business type, used for registration and unregistration and as the URI
    ''' assigned to a topic when the type is attached.
    ''' </summary>
    Friend Const T_btQuery As String = "www.peldelix.com/uri/rm/bt/rmquery"
    ''' <summary>
    ''' Prefix joined to a property name such as "selectclause" to form the full custom property URI
    ''' used by every read and write helper.
    ''' </summary>
    Private Const T_CPD As String = "www.peldelix.com/uri/rm/cpd/"
    Private Const T_mpQuery As String = "www.peldelix.com/uri/rm/bt/mappart"
    'QueryDialog
    Private Const T_BTActiveFlag As String = "active"
    ''' <summary>
    ''' Value f_ReadBTActiveFlag returns when a topic has no readable active flag, so a topic
    ''' without the property counts as active.
    ''' </summary>
    Friend Const B_DefQueryActiveFlag As Boolean = True
    Private Const T_BTSelectClause As String = "selectclause"
    Private Const T_BTWhereClause As String = "whereclause"
    Private Const T_BTOrderbyClause As String = "orderbyclause"
    Private Const T_BTAdvancedSQL As String = "advsql"
    ''' <summary>
    ''' Attribute names under which the editor dialog's last geometry is stored on each query topic,
    ''' so the dialog reopens where it was for that topic.
    ''' </summary>
    Private Const T_AttrDialogTop As String = "DialogTop"
    Private Const T_AttrDialogLeft As String = "DialogLeft"
    Private Const T_AttrDialogHeight As String = "DialogHeight"
    Private Const T_AttrDialogWidth As String = "DialogWidth"
    Private Const T_QueryToStringPreamble As String = "/* [{0}]"
    ''' <summary>
    ''' Full header line written for each section: the section number, a caption, a comment
    ''' terminator and a CRLF.
    ''' </summary>
    Private Const T_QueryToString As String = "/* [{0}] {1} */" & vbCrLf

    ''' <summary>
    ''' Declared WithEvents so m_btQuery_Refresh receives the type's refresh event; set by
    ''' p_CreateQueryBusinessType and cleared by p_DestroyQueryBusinessType.
    ''' </summary>
    Private WithEvents m_btQuery As Mindjet.MindManager.Interop.BusinessType

    ''' <summary>
    ''' Definition of the type's property panel; its two handlers stop users from defining new
    ''' properties while still allowing the basic or all view toggle.
    ''' </summary>
    Private WithEvents m_cpsdQuery As Mindjet.MindManager.Interop.CustomPropertiesDefinition = Nothing

    ''' <summary>
    ''' Commands are created once on first request and shared between the type's default command and
    ''' its context menu; the p_Destroy helpers only drop the references.
    ''' </summary>
    Private WithEvents m_btEditCommand As Mindjet.MindManager.Interop.Command = Nothing
    Private WithEvents m_btClearCommand As Mindjet.MindManager.Interop.Command = Nothing
    Private WithEvents m_btPackUnpackCommand As Mindjet.MindManager.Interop.Command = Nothing
    Private WithEvents m_btCopyCommand As Mindjet.MindManager.Interop.Command = Nothing
    Private WithEvents m_btPasteCommand As Mindjet.MindManager.Interop.Command = Nothing
    ''' <summary>
    ''' Its handlers report packed query topics as map parts and unpack them when they arrive as new
    ''' topics; p_DestroyQueryBusinessType releases the COM object.
    ''' </summary>
    Private WithEvents m__QueryMapPart As Mindjet.MindManager.Interop.MapPart = Nothing

    ''' <summary>
    ''' Registering the business type also creates every context-menu command through the f_Create
    ''' functions.
    ''' </summary>
    Friend Sub p_CreateBusinessTypes()
        p_CreateQueryBusinessType()
    End Sub

    ''' <summary>
    ''' Unregisters the type first, then drops each command reference so no further UpdateState or
    ''' Click events reach these handlers.
    ''' </summary>
    Friend Sub p_DestroyBusinessTypes()
        p_DestroyQueryBusinessType()
        p_DestroyEditCommand()
        p_DestroyPackUnpackCommand()
        p_DestroyCopyCommand()
        p_DestroyPasteCommand()
        p_DestroyClearCommand()
    End Sub

#Region "Action Buttons"
#Region "Edit"
    ''' <summary>
    ''' Lazily fetches the command from Ribbon.p_GetCommand; any failure is reported and the field
    ''' stays Nothing, so a later call retries the creation.
    ''' </summary>
    Private Function f_CreateEditCommand() As Mindjet.MindManager.Interop.Command
        If m_btEditCommand Is Nothing Then
            Try
                Ribbon.p_GetCommand(m_btEditCommand, My.Resources.T_QBT_EditQueryCaption, My.Resources.T_QBT_EditQueryTip, My.Resources.T_QBT_EditQueryImage, False)
            Catch ex As Exception
                p_HandleError("While creating m_btEditCommand", "", ex)
            End Try
        End If
        Return m_btEditCommand
    End Function
    ''' <summary>
    ''' The edit command is always enabled and never shown checked, whatever the selection.
    ''' </summary>
    Private Sub m_btEditCommand_UpdateState(ByRef Enabled As Boolean, ByRef Checked As Boolean) Handles m_btEditCommand.UpdateState
        Checked = False
        Enabled = True
    End Sub
    ''' <summary>
    ''' Acts only with a valid licence and a selected primary topic; packed subtopics are restored
    ''' before the editor opens, so the topic is left unpacked afterwards.
    ''' </summary>
    Private Sub m_btEditCommand_Click() Handles m_btEditCommand.Click
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If Ribbon.f_HasValidLicense(True) Then
            If ConnectFunctions.m_MindManager.ActiveDocument IsNot Nothing Then
                If ConnectFunctions.m_MindManager.ActiveDocument.Selection.HasTopic Then
                    m_Topic = ConnectFunctions.m_MindManager.ActiveDocument.Selection.PrimaryTopic
                End If
            End If
            If m_Topic IsNot Nothing Then
                p_QueryUnpack(m_Topic)
                f_EditQueryBusinessTopic(m_Topic)
                m_Topic = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the topic's stored settings into the shared query editor, shows it modally and writes
    ''' the values back only on OK; returns True only in that case.
    ''' </summary>
    Friend Function f_EditQueryBusinessTopic(ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic) As Boolean
        Dim b_Result As Boolean = False
        ' The editor is a single shared instance, so Reset clears values left over from the
        ' previously edited topic before the new ones are loaded.
        With ConnectFunctions.o_G.QueryEditor
            .Reset()
            ' A topic still showing default text leaves the title empty, so the placeholder is not
            ' offered as a real title.
            If Not m_QueryTopic.IsDefaultTopicText Then
                .TitleText = f_CleanTopicText(m_QueryTopic.Text)
            End If
            .DescriptionText = m_QueryTopic.Notes.Text
            .ActiveFlag = f_ReadBTActiveFlag(m_QueryTopic)
            .SelectText = f_ReadBTSelectClause(m_QueryTopic)
            .WhereText = f_ReadBTWhereClause(m_QueryTopic)
            .OrderbyText = f_ReadBTOrderbyClause(m_QueryTopic)
            .AdvSQLText = f_ReadBTAdvancedSQL(m_QueryTopic)
            ' -1 marks each dimension as unknown; f_ReadIntegerAttribute also returns -1 when the
            ' topic has no stored value.
            Dim i_Top As Integer = -1
            Dim i_Left As Integer = -1
            Dim i_Height As Integer = -1
            Dim i_Width As Integer = -1
            p_RetrieveQueryEditorPosition(m_QueryTopic, i_Top, i_Left, i_Height, i_Width)
            .SetPosition(i_Top, i_Left, i_Height, i_Width)
            .ShowDialog()
            ' The dialog geometry is read back and saved on the topic whatever the dialog result,
            ' so even a cancelled edit remembers where the window was.
            .GetPosition(i_Top, i_Left, i_Height, i_Width)
            p_SaveQueryEditorPosition(m_QueryTopic, i_Top, i_Left, i_Height, i_Width)
            If .DialogResult = DialogResult.OK Then
                ' The title is written unless it is empty and the topic still shows default text;
                ' an empty title on a topic with real text still overwrites that text.
                If Not (.TitleText.Length = 0 And m_QueryTopic.IsDefaultTopicText) Then
                    m_QueryTopic.Text = .TitleText
                End If
                ' Notes must be committed for the new text to reach the topic.
                m_QueryTopic.Notes.Text = .DescriptionText
                m_QueryTopic.Notes.Commit()
                p_WriteBTActiveFlag(m_QueryTopic, .ActiveFlag)
                p_WriteBTSelectClause(m_QueryTopic, .SelectText)
                p_WriteBTWhereClause(m_QueryTopic, .WhereText)
                p_WriteBTOrderbyClause(m_QueryTopic, .OrderbyText)
                p_WriteBTAdvancedSQL(m_QueryTopic, .AdvSQLText)
                b_Result = True
            ' Abort keeps whatever recovery text the editor produced by appending it to the notes,
            ' then removes the business type from the topic.
            ElseIf .DialogResult = DialogResult.Abort Then
                If .RecoveryText.Length > 0 Then
                    m_QueryTopic.Notes.Text = m_QueryTopic.Notes.Text & vbCrLf & .RecoveryText
                    m_QueryTopic.Notes.Commit()
                End If
                p_DetachQueryBusinessType(m_QueryTopic)
            End If
        End With
        Return b_Result
    End Function
    Private Sub p_DestroyEditCommand()
        m_btEditCommand = Nothing
    End Sub
#End Region
#Region "Clear"
    ''' <summary>
    ''' Same lazy create-once pattern as the edit command, for the command that removes query
    ''' settings.
    ''' </summary>
    Private Function f_CreateClearCommand() As Mindjet.MindManager.Interop.Command
        If m_btClearCommand Is Nothing Then
            Try
                Ribbon.p_GetCommand(m_btClearCommand, My.Resources.T_QBT_ClearCaption, My.Resources.T_QBT_ClearTip, My.Resources.T_QBT_ClearImage, False)
            Catch ex As Exception
                p_HandleError("While creating m_btClearCommand", "", ex)
            End Try
        End If

        Return m_btClearCommand
    End Function
    ''' <summary>
    ''' Always enabled and unchecked; whether there is anything to clear is decided only on click.
    ''' </summary>
    Private Sub m_btClearCommand_UpdateState(ByRef Enabled As Boolean, ByRef Checked As Boolean) Handles m_btClearCommand.UpdateState
        Checked = False
        Enabled = True
    End Sub
    ''' <summary>
    ''' Clears only when the topic holds at least one non-blank clause (f_QueryDataFromTopic) and
    ''' the user confirms (f_SetRecoveryText); AndAlso keeps the prompts from appearing otherwise.
    ''' </summary>
    Private Sub m_btClearCommand_Click() Handles m_btClearCommand.Click
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If ConnectFunctions.m_MindManager.ActiveDocument IsNot Nothing Then
            If ConnectFunctions.m_MindManager.ActiveDocument.Selection.HasTopic Then
                m_Topic = ConnectFunctions.m_MindManager.ActiveDocument.Selection.PrimaryTopic
                Dim s_RecoveryText As String = String.Empty
                Dim o_QueryData As New structQueryData
                If f_QueryDataFromTopic(m_Topic, o_QueryData) AndAlso f_SetRecoveryText(o_QueryData, s_RecoveryText) Then
                    ' Recovery text is non-empty only if the user chose to keep a copy, and it is
                    ' then appended to the notes before the data container is removed.
                    If s_RecoveryText.Length > 0 Then
                        m_Topic.Notes.Text = m_Topic.Notes.Text & vbCrLf & s_RecoveryText
                        m_Topic.Notes.Commit()
                    End If
                    p_DetachQueryBusinessType(m_Topic)
                End If
                m_Topic = Nothing
            End If
        End If
    End Sub
    Private Sub p_DestroyClearCommand()
        m_btClearCommand = Nothing
    End Sub
#End Region
#Region "PackUnpack"
    ''' <summary>
    ''' Same lazy create-once pattern, for the toggle that packs or unpacks a query topic's
    ''' subtopics.
    ''' </summary>
    Private Function f_CreatePackUnpackCommand() As Mindjet.MindManager.Interop.Command
        If m_btPackUnpackCommand Is Nothing Then
            Try
                Ribbon.p_GetCommand(m_btPackUnpackCommand, My.Resources.T_QBT_PackUnpackCaption, My.Resources.T_QBT_PackUnpackTip, My.Resources.T_QBT_PackUnpackImage, False)
            Catch ex As Exception
                p_HandleError("While creating m_btPackUnpackCommand", "", ex)
            End Try
        End If
        Return m_btPackUnpackCommand
    End Function
    ''' <summary>
    ''' The button shows checked when the selected primary topic is packed, so its state follows the
    ''' selection; it is always enabled.
    ''' </summary>
    Private Sub m_btPackUnpackCommand_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_btPackUnpackCommand.UpdateState
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If ConnectFunctions.m_MindManager.ActiveDocument IsNot Nothing Then
            If ConnectFunctions.m_MindManager.ActiveDocument.Selection.HasTopic Then
                m_Topic = ConnectFunctions.m_MindManager.ActiveDocument.Selection.PrimaryTopic
            End If
        End If
        b_Checked = False
        If m_Topic IsNot Nothing Then
            b_Checked = f_IsQueryPacked(m_Topic)
            m_Topic = Nothing
        End If
        b_Enabled = True
    End Sub
    ''' <summary>
    ''' Toggles the current state: a packed topic is unpacked and any other topic is packed, so a
    ''' topic with no subtopics still goes through p_QueryPack.
    ''' </summary>
    Private Sub m_btPackUnpackCommand_Click() Handles m_btPackUnpackCommand.Click
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If ConnectFunctions.m_MindManager.ActiveDocument IsNot Nothing Then
            If ConnectFunctions.m_MindManager.ActiveDocument.Selection.HasTopic Then
                m_Topic = ConnectFunctions.m_MindManager.ActiveDocument.Selection.PrimaryTopic
            End If
        End If
        If m_Topic IsNot Nothing Then
            If f_IsQueryPacked(m_Topic) Then
                p_QueryUnpack(m_Topic)
            Else
                p_QueryPack(m_Topic)
            End If
            m_Topic = Nothing
        End If
    End Sub
    ''' <summary>
    ''' A topic counts as packed only when the first numbered attribute, PackedQuery.1, exists;
    ''' higher numbers are not checked.
    ''' </summary>
    Public Function f_IsQueryPacked(ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic) As Boolean
        Dim b_Result As Boolean = False
        If m_QueryTopic.HasAttributesNamespace("http://www.peldelix.com/resultsmanager/3") Then
            If m_QueryTopic.Attributes("http://www.peldelix.com/resultsmanager/3").HasAttribute(String.Format("PackedQuery.{0}", CStr(1))) Then
                b_Result = True
            End If
        End If
        Return b_Result
    End Function
    ''' <summary>
    ''' Moves every subtopic into attributes PackedQuery.1, PackedQuery.2 and so on, deleting each
    ''' one after storing its XML, so the topic ends with no subtopics.
    ''' </summary>
    Public Sub p_QueryPack(ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic)
        Dim i_Deleted As Integer = 0
        Dim i_Counter As Integer = 0
        ' Always takes the first remaining subtopic, so for three children A, B, C the attributes
        ' 1, 2, 3 hold A, B, C in order and the loop stops once the count reaches zero.
        Do While m_QueryTopic.SubTopics(True).Count > 0
            i_Counter += 1
            Dim s_Name As String = String.Format("PackedQuery.{0}", CStr(i_Counter))
            m_QueryTopic.Attributes("http://www.peldelix.com/resultsmanager/3").SetAttributeValue(s_Name, m_QueryTopic.SubTopics(True)(1).Xml)
            m_QueryTopic.SubTopics(True)(1).Delete()
            i_Deleted += 1
        Loop
        ' After packing, the topic's business data container is hidden if the topic carries one of
        ' this add-in's types.
        p_ViewBusinessTopic(m_QueryTopic, False)
    End Sub
    ''' <summary>
    ''' Rebuilds subtopics from PackedQuery.1 upward until the first missing number and deletes each
    ''' attribute after use, so a second call finds nothing to restore.
    ''' </summary>
    Public Sub p_QueryUnpack(ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic)
        Dim i_Added As Integer = 0
        Dim i_Counter As Integer = 0
        Dim b_SuspendState As Boolean = False
        ' Topic events are suspended so the subtopics being added do not trigger the add-in's own
        ' topic handlers; the saved state is restored after the Try block even when an error was
        ' reported.
        p_SuspendTopicEvents(b_SuspendState)
        Try
            If m_QueryTopic.HasAttributesNamespace("http://www.peldelix.com/resultsmanager/3") Then
                Do
                    i_Counter += 1
                    Dim s_Name As String = String.Format("PackedQuery.{0}", CStr(i_Counter))
                    If Not m_QueryTopic.Attributes("http://www.peldelix.com/resultsmanager/3").HasAttribute(s_Name) Then
                        Exit Do
                    End If
                    ' The new subtopic is added with empty text and then its whole content is
                    ' replaced by the stored XML; appending in numeric order reproduces the packed
                    ' order.
                    m_QueryTopic.AddSubTopic("").Xml = m_QueryTopic.Attributes("http://www.peldelix.com/resultsmanager/3").GetAttributeValue(s_Name)
                    m_QueryTopic.Attributes("http://www.peldelix.com/resultsmanager/3").DeleteAttribute(s_Name)
                    i_Added += 1
                Loop
            End If
        Catch ex As Exception
            p_HandleError("in BusinessTopics.p_QueryUnpack()", "Exception", ex)
        End Try
        p_RestoreTopicEvents(b_SuspendState)
        p_ViewBusinessTopic(m_QueryTopic, False)
    End Sub
    Private Sub p_DestroyPackUnpackCommand()
        m_btPackUnpackCommand = Nothing
    End Sub
#End Region
#Region "CopyPaste"
#Region "Copy"
    ''' <summary>
    ''' Same lazy create-once pattern, for the command that copies a query's settings to the
    ''' clipboard as text.
    ''' </summary>
    Private Function f_CreateCopyCommand() As Mindjet.MindManager.Interop.Command
        If m_btCopyCommand Is Nothing Then
            Try
                Ribbon.p_GetCommand(m_btCopyCommand, My.Resources.T_QBT_CopyCaption, My.Resources.T_QBT_CopyTip, My.Resources.T_QBT_CopyImage, False)
            Catch ex As Exception
                p_HandleError("While creating m_btCopyCommand", "", ex)
            End Try
        End If

        Return m_btCopyCommand
    End Function
    Private Sub m_btCopyCommand_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_btCopyCommand.UpdateState
        b_Checked = False
        b_Enabled = True
    End Sub
    ''' <summary>
    ''' Copies the selected topic's settings in the f_QueryToString format; the result of
    ''' f_QueryDataFromTopic does not gate the copy, so a topic without clauses still produces a
    ''' block.
    ''' </summary>
    Private Sub m_btCopyCommand_Click() Handles m_btCopyCommand.Click
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If Ribbon.f_HasValidLicense(True) Then
            If ConnectFunctions.m_MindManager.ActiveDocument IsNot Nothing Then
                If ConnectFunctions.m_MindManager.ActiveDocument.Selection.HasTopic Then
                    m_Topic = ConnectFunctions.m_MindManager.ActiveDocument.Selection.PrimaryTopic
                    Dim o_QueryData As New structQueryData
                    f_QueryDataFromTopic(m_Topic, o_QueryData)
                    Clipboard.SetText(f_QueryToString(o_QueryData))
                    m_Topic = Nothing
                End If
            End If
        End If
    End Sub
    Private Sub p_DestroyCopyCommand()
        m_btCopyCommand = Nothing
    End Sub
#End Region
#Region "Paste"
    ''' <summary>
    ''' Same lazy create-once pattern, for the command that applies query text from the clipboard to
    ''' a topic.
    ''' </summary>
    Private Function f_CreatePasteCommand() As Mindjet.MindManager.Interop.Command
        If m_btPasteCommand Is Nothing Then
            Try
                Ribbon.p_GetCommand(m_btPasteCommand, My.Resources.T_QBT_PasteCaption, My.Resources.T_QBT_PasteTip, My.Resources.T_QBT_PasteImage, False)
            Catch ex As Exception
                p_HandleError("While creating m_btPasteCommand", "", ex)
            End Try
        End If

        Return m_btPasteCommand
    End Function
    ''' <summary>
    ''' Enabled only while the clipboard text parses as a query, which needs a valid active flag
    ''' line and a non-blank title; this parse runs on every state update.
    ''' </summary>
    Private Sub m_btPasteCommand_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_btPasteCommand.UpdateState
        b_Checked = False
        b_Enabled = False
        If Clipboard.ContainsText Then
            Dim o_QueryData As New structQueryData
            b_Enabled = f_QueryFromString(Clipboard.GetText, o_QueryData)
        End If
    End Sub
    ''' <summary>
    ''' Re-checks the licence and parses the clipboard again at click time, because the clipboard
    ''' may have changed since the last state update.
    ''' </summary>
    Private Sub m_btPasteCommand_Click() Handles m_btPasteCommand.Click
        Dim m_Topic As Mindjet.MindManager.Interop.Topic = Nothing
        If Ribbon.f_HasValidLicense(True) Then
            If ConnectFunctions.m_MindManager.ActiveDocument IsNot Nothing Then
                If ConnectFunctions.m_MindManager.ActiveDocument.Selection.HasTopic Then
                    m_Topic = ConnectFunctions.m_MindManager.ActiveDocument.Selection.PrimaryTopic
                    If m_Topic IsNot Nothing Then
                        If Clipboard.ContainsText Then
                            Dim o_QueryData As New structQueryData
                            If f_QueryFromString(Clipboard.GetText, o_QueryData) Then
                                p_QueryDataToTopic(o_QueryData, m_Topic)
                            End If
                        End If
                        m_Topic = Nothing
                    End If
                End If
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Fills v_QueryData from the topic's text, notes and custom properties; returns True only when
    ''' at least one clause is non-blank, and False for a Nothing topic, leaving the structure
    ''' untouched.
    ''' </summary>
    Friend Function f_QueryDataFromTopic(ByRef m_QueryTopic As Mindjet.MindManager.Interop.Topic, ByRef v_QueryData As structQueryData) As Boolean
        Dim result As Boolean = False
        If m_QueryTopic IsNot Nothing Then
            v_QueryData.b_Active = f_BoolToTristate(f_ReadBTActiveFlag(m_QueryTopic))
            ' Bare LF line breaks in the title become CRLF so the title matches the line endings
            ' used in the text format.
            v_QueryData.s_Title = m_QueryTopic.Text.Replace(vbLf, vbCrLf)
            v_QueryData.s_Description = m_QueryTopic.Notes.Text
            v_QueryData.s_SelectClause = f_ReadBTSelectClause(m_QueryTopic)
            v_QueryData.s_WhereClause = f_ReadBTWhereClause(m_QueryTopic)
            v_QueryData.s_OrderByClause = f_ReadBTOrderbyClause(m_QueryTopic)
            v_QueryData.s_AdvSQL = f_ReadBTAdvancedSQL(m_QueryTopic)
            result = f_HasQueryData(v_QueryData)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Writes every field of the structure to the topic in the same property order the editor uses;
    ''' any exception stops the remaining writes and is discarded here.
    ''' </summary>
    Friend Sub p_QueryDataToTopic(ByRef v_QueryData As structQueryData, ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic)
        Try
            p_WriteBTActiveFlag(m_QueryTopic, f_TristateToBool(v_QueryData.b_Active))
            m_QueryTopic.Text = v_QueryData.s_Title
            m_QueryTopic.Notes.Text = v_QueryData.s_Description
            m_QueryTopic.Notes.Commit()
            p_WriteBTSelectClause(m_QueryTopic, v_QueryData.s_SelectClause)
            p_WriteBTWhereClause(m_QueryTopic, v_QueryData.s_WhereClause)
            p_WriteBTOrderbyClause(m_QueryTopic, v_QueryData.s_OrderByClause)
            p_WriteBTAdvancedSQL(m_QueryTopic, v_QueryData.s_AdvSQL)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Title, description and the active flag do not count: the result is True only if one of the
    ''' four SQL texts is non-blank after trimming.
    ''' </summary>
    Friend Function f_HasQueryData(ByVal v_QueryData As structQueryData) As Boolean
        Return ((v_QueryData.s_SelectClause.Trim.Length > 0) Or (v_QueryData.s_WhereClause.Trim.Length > 0) Or (v_QueryData.s_OrderByClause.Trim.Length > 0) Or (v_QueryData.s_AdvSQL.Trim.Length > 0))
    End Function
    ''' <summary>
    ''' Parses the text block written by f_QueryToString: header lines switch the current section
    ''' and other lines are appended to it; returns True only if an active flag was parsed and the
    ''' title is non-blank.
    ''' </summary>
    Friend Function f_QueryFromString(ByVal s_Clipboard As String, ByRef v_QueryData As structQueryData) As Boolean
        Dim b_Result As Boolean = False
        ' CR characters are removed before splitting on LF, so both CRLF and LF line endings yield
        ' the same lines; a trailing line break leaves one empty final line.
        Dim m_Lines() As String = s_Clipboard.Replace(vbCr, String.Empty).Split(CChar(vbLf))
        Dim e_QueryData As enumQueryData = enumQueryData.qud_None
        ' UseDefault marks the active flag as not yet seen, which makes the final check fail when
        ' no valid active line is present.
        v_QueryData.b_Active = TriState.UseDefault
        v_QueryData.s_Title = String.Empty
        v_QueryData.s_Description = String.Empty
        v_QueryData.s_SelectClause = String.Empty
        v_QueryData.s_WhereClause = String.Empty
        v_QueryData.s_OrderByClause = String.Empty
        v_QueryData.s_AdvSQL = String.Empty
        If m_Lines.Length > 0 Then
            For i_Line As Integer = 0 To UBound(m_Lines)
                ' Each header is tested with the preamble only, so the caption text after the
                ' number can differ between writer and reader without breaking the parse.
                If m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_None).ToString)) Then
                    e_QueryData = enumQueryData.qud_None
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_Title).ToString)) Then
                    e_QueryData = enumQueryData.qud_Title
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_Description).ToString)) Then
                    e_QueryData = enumQueryData.qud_Description
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_Active).ToString)) Then
                    e_QueryData = enumQueryData.qud_Active
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_SelectClause).ToString)) Then
                    e_QueryData = enumQueryData.qud_SelectClause
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_WhereClause).ToString)) Then
                    e_QueryData = enumQueryData.qud_WhereClause
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_OrderByClause).ToString)) Then
                    e_QueryData = enumQueryData.qud_OrderByClause
                ElseIf m_Lines(i_Line).StartsWith(String.Format(T_QueryToStringPreamble, CInt(enumQueryData.qud_AdvSQL).ToString)) Then
                    e_QueryData = enumQueryData.qud_AdvSQL
                Else
                    ' Lines before the first header, or after a None header such as the closing
                    ' one, fall through with no matching case and are ignored, as is the empty
                    ' line left by a trailing CRLF.
                    Select Case e_QueryData
                        Case enumQueryData.qud_Title
                            ' Lines in a section are joined with CRLF; a blank first line adds
                            ' nothing, so for lines "", "x" the field becomes "x" and leading
                            ' blank lines disappear.
                            If v_QueryData.s_Title.Length > 0 Then v_QueryData.s_Title &= vbCrLf
                            v_QueryData.s_Title &= m_Lines(i_Line)
                        Case enumQueryData.qud_Description
                            If v_QueryData.s_Description.Length > 0 Then v_QueryData.s_Description &= vbCrLf
                            v_QueryData.s_Description &= m_Lines(i_Line)
                        ' Only the single line after the active header is read; Boolean.TryParse
                        ' accepts "True" or "False" in any letter case, and anything else leaves
                        ' the flag at UseDefault.
                        Case enumQueryData.qud_Active
                            Dim b_ActiveFlag As Boolean
                            If Boolean.TryParse(m_Lines(i_Line), b_ActiveFlag) Then
                                v_QueryData.b_Active = f_BoolToTristate(b_ActiveFlag)
                            End If
                            ' Resetting to None makes any further lines before the next header be
                            ' ignored instead of being read as more flag values.
                            e_QueryData = enumQueryData.qud_None
                        Case enumQueryData.qud_SelectClause
                            If v_QueryData.s_SelectClause.Length > 0 Then v_QueryData.s_SelectClause &= vbCrLf
                            v_QueryData.s_SelectClause &= m_Lines(i_Line)
                        Case enumQueryData.qud_WhereClause
                            If v_QueryData.s_WhereClause.Length > 0 Then v_QueryData.s_WhereClause &= vbCrLf
                            v_QueryData.s_WhereClause &= m_Lines(i_Line)
                        Case enumQueryData.qud_OrderByClause
                            If v_QueryData.s_OrderByClause.Length > 0 Then v_QueryData.s_OrderByClause &= vbCrLf
                            v_QueryData.s_OrderByClause &= m_Lines(i_Line)
                        Case enumQueryData.qud_AdvSQL
                            If v_QueryData.s_AdvSQL.Length > 0 Then v_QueryData.s_AdvSQL &= vbCrLf
                            v_QueryData.s_AdvSQL &= m_Lines(i_Line)
                    End Select
                End If
            Next
        End If
        ' For example a block with title "Sales" and active line "True" succeeds even when every
        ' clause section is empty.
        b_Result = (v_QueryData.b_Active <> TriState.UseDefault) And (v_QueryData.s_Title.Trim.Length > 0)
        Return b_Result
    End Function
    Private Sub p_DestroyPasteCommand()
        m_btPasteCommand = Nothing
    End Sub
#End Region
#End Region

#Region "QueryEditorDimensions"
    ''' <summary>
    ''' Each dimension falls back to -1 when the topic has no stored value or the stored text is not
    ''' an integer.
    ''' </summary>
    Friend Sub p_RetrieveQueryEditorPosition(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByRef i_Top As Integer, ByRef i_Left As Integer, ByRef i_Height As Integer, ByRef i_Width As Integer)
        i_Top = f_ReadIntegerAttribute(m_Topic, T_AttrDialogTop, -1)
        i_Left = f_ReadIntegerAttribute(m_Topic, T_AttrDialogLeft, -1)
        i_Height = f_ReadIntegerAttribute(m_Topic, T_AttrDialogHeight, -1)
        i_Width = f_ReadIntegerAttribute(m_Topic, T_AttrDialogWidth, -1)
    End Sub
    ''' <summary>
    ''' Values are written as invariant XML integers, so f_ReadIntegerAttribute can parse them back.
    ''' </summary>
    Friend Sub p_SaveQueryEditorPosition(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByRef i_Top As Integer, ByRef i_Left As Integer, ByRef i_Height As Integer, ByRef i_Width As Integer)
        p_WriteIntegerAttribute(m_Topic, T_AttrDialogTop, i_Top)
        p_WriteIntegerAttribute(m_Topic, T_AttrDialogLeft, i_Left)
        p_WriteIntegerAttribute(m_Topic, T_AttrDialogHeight, i_Height)
        p_WriteIntegerAttribute(m_Topic, T_AttrDialogWidth, i_Width)
    End Sub
    ''' <summary>
    ''' Returns i_Default when the attribute namespace is missing, the attribute is missing or its
    ''' value does not parse; AndAlso avoids reading attributes when the namespace is absent.
    ''' </summary>
    Private Function f_ReadIntegerAttribute(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_AttrName As String, ByVal i_Default As Integer) As Integer
        Dim i_Value As Integer = i_Default
        If m_Topic.HasAttributesNamespace("http://www.peldelix.com/resultsmanager/3") AndAlso m_Topic.Attributes("http://www.peldelix.com/resultsmanager/3").HasAttribute(s_AttrName) Then
            ' TryParse sets i_Value to 0 on failure, so the default has to be restored explicitly.
            If Not Integer.TryParse(m_Topic.Attributes("http://www.peldelix.com/resultsmanager/3").GetAttributeValue(s_AttrName), i_Value) Then i_Value = i_Default
        End If
        Return i_Value
    End Function
    ''' <summary>
    ''' Writes through the same attribute namespace the pack and unpack code uses.
    ''' </summary>
    Private Sub p_WriteIntegerAttribute(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_AttrName As String, ByVal i_AttrValue As Integer)
        m_Topic.Attributes("http://www.peldelix.com/resultsmanager/3").SetAttributeValue(s_AttrName, XmlConvert.ToString(i_AttrValue))
    End Sub
#End Region

#Region "BusinessTypes"
    ''' <summary>
    ''' The registry is indexed from 1, so the loop runs from 1 to Count; an empty URI returns False
    ''' without searching.
    ''' </summary>
    Private Function f_HasBusinessType(ByVal s_URI As String) As Boolean
        Dim b_Result As Boolean = False
        If s_URI.Length > 0 Then
            For i_Type As Integer = 1 To ConnectFunctions.m_MindManager.BusinessTypeRegistry.Count
                If ConnectFunctions.m_MindManager.BusinessTypeRegistry(i_Type).Uri = s_URI Then
                    b_Result = True
                    Exit For
                End If
            Next
        End If
        Return b_Result
    End Function
#Region "BusinessTopic"

    ''' <summary>
    ''' Registers the type, sets its tooltip and menu captions, attaches the commands, then defines
    ''' its five custom properties; each stage is skipped when the one before it produced nothing.
    ''' </summary>
    Private Sub p_CreateQueryBusinessType()
        m_btQuery = Nothing
        Try
            ' The type's icon path is built from the ribbon image folder; a failed registration
            ' leaves m_btQuery as Nothing so the rest of the setup is skipped.
            m_btQuery = ConnectFunctions.m_MindManager.BusinessTypeRegistry.RegisterBusinessType(T_btQuery, IO.Path.Combine(Ribbon.f_ImageBase(), My.Resources.T_QBT_Icon))
        Catch ex As Exception
            p_HandleError("While registering Business Type www.peldelix.com/uri/rm/bt/rmquery", "", ex)
            m_btQuery = Nothing
        End Try
        If m_btQuery IsNot Nothing Then
            With m_btQuery
                .ToolTip = My.Resources.T_QBT_Tip
                ' Custom properties are the data container the read and write helpers below rely
                ' on.
                .DataContainerType = Mindjet.MindManager.Interop.MmDataContainerType.mmDataContainerTypeCustomProperties
                .SetUiText(Mindjet.MindManager.Interop.MmBusinessTypeUi.mmBusinessTypeUiMenuEdit, My.Resources.T_QBT_EdiPropertiesCaption)
                .SetUiText(Mindjet.MindManager.Interop.MmBusinessTypeUi.mmBusinessTypeUiMenuRefresh, My.Resources.T_QBT_Refresh)
                .SetUiText(Mindjet.MindManager.Interop.MmBusinessTypeUi.mmBusinessTypeUiMenuRemove, My.Resources.T_QBT_ClearCaption)
                Try
                    ' The edit command also serves as the type's default command, and
                    ' f_CreateEditCommand returns the same instance each time; every button is
                    ' added at position 0.
                    .Command = f_CreateEditCommand()
                    .ContextMenu.AddButton(f_CreateEditCommand, 0)
                    .ContextMenu.AddButton(f_CreateCopyCommand, 0)
                    .ContextMenu.AddButton(f_CreatePasteCommand, 0)
                    .ContextMenu.AddButton(f_CreateClearCommand, 0)
                    .ContextMenu.AddButton(f_CreatePackUnpackCommand, 0)
                Catch ex As Exception
                    p_HandleError("While attaching commands to www.peldelix.com/uri/rm/bt/rmquery", "", ex)
                End Try
            End With
            Try
                m_cpsdQuery = m_btQuery.DataContainerDefinition.CustomPropertiesDefinition
            Catch ex As Exception
                p_HandleError("While accessing custom properties definition for www.peldelix.com/uri/rm/bt/rmquery", "", ex)
                m_cpsdQuery = Nothing
            End Try
            If m_cpsdQuery IsNot Nothing Then
                ' Short form is enabled before the property definitions are added to the type.
                m_cpsdQuery.ShortForm = True
                ' The active flag is a boolean property and the four SQL texts are multi-line
                ' text; all five are basic and editable, and the 0, 0 limits are ignored because
                ' none of them is an integer format.
                f_AddCustomProperty(m_btQuery, T_BTActiveFlag, My.Resources.T_QBT_Active, False, Mindjet.MindManager.Interop.MmCustomPropertyFormatType.mmCustomPropertyFormatTypeBoolean, True, 0, 0)
                f_AddCustomProperty(m_btQuery, T_BTSelectClause, My.Resources.T_QBT_SelectClause, False, Mindjet.MindManager.Interop.MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText, True, 0, 0)
                f_AddCustomProperty(m_btQuery, T_BTWhereClause, My.Resources.T_QBT_WhereClause, False, Mindjet.MindManager.Interop.MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText, True, 0, 0)
                f_AddCustomProperty(m_btQuery, T_BTOrderbyClause, My.Resources.T_QBT_OrderbyClause, False, Mindjet.MindManager.Interop.MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText, True, 0, 0)
                f_AddCustomProperty(m_btQuery, T_BTAdvancedSQL, My.Resources.T_QBT_AdvSQL, False, Mindjet.MindManager.Interop.MmCustomPropertyFormatType.mmCustomPropertyFormatTypeMultiLineText, True, 0, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes the topic a query topic: the type URI is set only if different, the active flag is set
    ''' to True, and the data container is set to show all properties, hidden and not resizable.
    ''' </summary>
    Friend Sub p_AttachQueryBusinessType(ByVal m_Topic As Mindjet.MindManager.Interop.Topic)
        Try
            If m_Topic.BusinessTopic.BusinessTypeUri <> T_btQuery Then
                m_Topic.BusinessTopic.BusinessTypeUri = T_btQuery
            End If
            ' Writing the flag after setting the URI relies on the topic's data container now
            ' belonging to the query type.
            p_WriteBTActiveFlag(m_Topic, True)
            Dim m_DataContainer As Mindjet.MindManager.Interop.DataContainer = m_Topic.DataContainer
            With m_DataContainer
                ' Each property is assigned only when it differs from the wanted value.
                If .CustomProperties.CustomPropertiesViewMode <> Mindjet.MindManager.Interop.MmCustomPropertiesViewMode.mmCustomPropertiesViewModeAll Then
                    .CustomProperties.CustomPropertiesViewMode = Mindjet.MindManager.Interop.MmCustomPropertiesViewMode.mmCustomPropertiesViewModeAll
                End If
                If .Visible Then .Visible = False
                If .Resizable Then .Resizable = False
            End With
            m_DataContainer = Nothing
        Catch ex As Exception
            p_HandleError("While attaching BusinessType www.peldelix.com/uri/rm/bt/rmquery to Topic", "", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the user confirms clearing; s_RecoveryText is then either empty or, if
    ''' there is query data and the user answers Yes, the full text block of the settings.
    ''' </summary>
    Friend Function f_SetRecoveryText(ByRef v_QueryData As structQueryData, ByRef s_RecoveryText As String) As Boolean
        Dim b_Result As Boolean = False
        If MsgBox("Clear the Query settings from this topic?", CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Question, MsgBoxStyle), My.Resources.T_AppNameShort) = MsgBoxResult.Ok Then
            b_Result = True
            s_RecoveryText = String.Empty
            ' The second question is asked only when at least one clause is non-blank, because
            ' otherwise there is nothing worth keeping.
            If f_HasQueryData(v_QueryData) AndAlso _
                MsgBox("Append the Query settings to Topic Notes before clearing?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.T_AppNameShort) = MsgBoxResult.Yes Then
                s_RecoveryText = f_QueryToString(v_QueryData)
            End If
        End If
        Return b_Result
    End Function
    Friend Function f_QueryToString(ByRef v_QueryData As structQueryData) As String
        Dim s_Query As String = String.Empty
        'Start of Query
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_None).ToString, My.Resources.T_QBT_QueryStart)
        'Title
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_Title).ToString, My.Resources.T_QBT_Title)
        ' Empty fields emit only their header, so the parser reads them back as empty strings.
        If v_QueryData.s_Title.Length > 0 Then
            s_Query &= v_QueryData.s_Title & vbCrLf
        End If

        'Description
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_Description).ToString, My.Resources.T_QBT_Description)
        If v_QueryData.s_Description.Length > 0 Then
            s_Query &= v_QueryData.s_Description & vbCrLf
        End If

        'Active Flag
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_Active).ToString, My.Resources.T_QBT_Active)
        ' The active flag is always written, so the block can always be pasted back; the TriState
        ' is converted to a Boolean first.
        s_Query &= Utilities.f_TristateToBool(v_QueryData.b_Active).ToString & vbCrLf

        'select clause
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_SelectClause).ToString, My.Resources.T_QBT_SelectClause)
        If v_QueryData.s_SelectClause.Length > 0 Then
            s_Query &= v_QueryData.s_SelectClause & vbCrLf
        End If

        'where clause
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_WhereClause).ToString, My.Resources.T_QBT_WhereClause)
        If v_QueryData.s_WhereClause.Length > 0 Then
            s_Query &= v_QueryData.s_WhereClause & vbCrLf
        End If

        'orderby clause
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_OrderByClause).ToString, My.Resources.T_QBT_OrderbyClause)
        If v_QueryData.s_OrderByClause.Length > 0 Then
            s_Query &= v_QueryData.s_OrderByClause & vbCrLf
        End If

        'advsql
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_AdvSQL).ToString, My.Resources.T_QBT_AdvSQL)
        If v_QueryData.s_AdvSQL.Length > 0 Then
            s_Query &= v_QueryData.s_AdvSQL & vbCrLf
        End If

        'end of Query
        s_Query &= String.Format(T_QueryToString, CInt(enumQueryData.qud_None).ToString, My.Resources.T_QBT_QueryEnd, " */")

        'Return Result
        Return s_Query
    End Function
    ''' <summary>
    ''' Removing the data container strips the business type and its custom properties from the
    ''' topic; failures are reported and not rethrown.
    ''' </summary>
    Friend Sub p_DetachQueryBusinessType(ByVal m_Topic As Mindjet.MindManager.Interop.Topic)
        Try
            m_Topic.DataContainer.RemoveDataContainer()
        Catch ex As Exception
            p_HandleError("While detaching BusinessType www.peldelix.com/uri/rm/bt/rmquery from Topic", "", ex)
        End Try
    End Sub
    ''' <summary>
    ''' References are dropped before unregistering the type; a failed unregistration is ignored so
    ''' shutdown can continue.
    ''' </summary>
    Private Sub p_DestroyQueryBusinessType()
        m_cpsdQuery = Nothing
        m_btQuery = Nothing
        Try
            ConnectFunctions.m_MindManager.BusinessTypeRegistry.UnRegisterBusinessType(T_btQuery)
        Catch ex As Exception
        End Try
        If m__QueryMapPart IsNot Nothing Then
            ' The map part is a COM object, so it is released explicitly rather than left for
            ' garbage collection.
            If Marshal.IsComObject(m__QueryMapPart) Then Marshal.ReleaseComObject(m__QueryMapPart)
            m__QueryMapPart = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Only packed topics are claimed as map parts, and they are named with a fixed caption that is
    ''' also used for undo.
    ''' </summary>
    Private Sub m__QueryMapPart_IsMapPartTopic(ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic, ByRef b_IsMapPartTopic As Boolean, ByRef s_Name As String, ByRef s_UndoCaption As String) Handles m__QueryMapPart.IsMapPartTopic
        b_IsMapPartTopic = False
        If f_IsQueryPacked(m_QueryTopic) Then
            b_IsMapPartTopic = True
            s_Name = "ResultsManager Query"
            s_UndoCaption = s_Name
        End If
    End Sub
    ''' <summary>
    ''' New topics arriving through the map part are unpacked so their subtopics reappear; the
    ''' refresh always reports success.
    ''' </summary>
    Private Sub m__QueryMapPart_Refresh(ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic, ByVal b_IsNewTopic As Boolean, ByRef b_Success As Boolean) Handles m__QueryMapPart.Refresh
        If b_IsNewTopic Then
            p_QueryUnpack(m_QueryTopic)
        End If
        b_Success = True
    End Sub
    ''' <summary>
    ''' Runs the query on a topic when the user refreshes it: it needs a valid licence, a map
    ''' document and a map that passes f_IsSavedMap, and it unpacks the topic before querying.
    ''' </summary>
    Private Sub m_btQuery_Refresh(ByVal m_Document As Mindjet.MindManager.Interop.Document, ByVal m_QueryTopic As Mindjet.MindManager.Interop.Topic) Handles m_btQuery.Refresh
        Dim m_clsMap As clsMap = ConnectFunctions.o_G.Maps(m_Document, True)
        If Ribbon.f_HasValidLicense(True) Then
            If m_Document.Type <> Mindjet.MindManager.Interop.MmDocumentType.mmDocumentTypeMap Then
                f_MessageBox("Queries can only be refreshed in map documents", MsgBoxStyle.Exclamation)
            ElseIf f_IsSavedMap(m_Document, True) Then
                p_QueryUnpack(m_QueryTopic)
                ' Pending edits are published before the query runs, so results reflect the
                ' current state of the map.
                Ribbon.f_QueryPublishEdits(ConnectFunctions.o_G.Maps(m_Document, False), True)
                ConnectFunctions.o_G.Maps(m_Document, False).HasMarkers()
                With m_clsMap.MapQuery
                    ' A query already in progress makes the refresh do nothing rather than reset a
                    ' running query.
                    If Not .Busy Then
                        .Reset()
                        ' Only the tree starting at this topic is scheduled; Execute runs only if
                        ' at least one item was added, and collected errors are shown in one
                        ' message, one per line.
                        If .AddToSchedule(clsMapQuery.enumQueryRangeSelector.qrs_Tree, m_Document, m_QueryTopic) > 0 Then
                            .Execute()
                            If .HasErrors Then
                                MsgBox(Join(.ErrorLog.ToArray, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.T_AppNameLong)
                            End If
                        End If
                    End If
                End With
            End If
        End If
        m_clsMap = Nothing
    End Sub
    ''' <summary>
    ''' Users may not add their own properties to the query type's panel.
    ''' </summary>
    Private Sub m_cpsdQuery_CanDefineProperties(ByRef pCanDefineProperties As Boolean) Handles m_cpsdQuery.CanDefineProperties
        pCanDefineProperties = False
    End Sub
    Private Sub m_cpsdQuery_CanShowBasicOrAllProperties(ByRef pCanShowBasicOrAllProperties As Boolean) Handles m_cpsdQuery.CanShowBasicOrAllProperties
        pCanShowBasicOrAllProperties = True
    End Sub

#Region "Active"
    ''' <summary>
    ''' A missing or unreadable flag gives B_DefQueryActiveFlag, which is True.
    ''' </summary>
    Friend Function f_ReadBTActiveFlag(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        Return f_ReadBooleanCustomProperty(m_Topic, T_BTActiveFlag, B_DefQueryActiveFlag)
    End Function
    Friend Sub p_WriteBTActiveFlag(ByVal m_topic As Mindjet.MindManager.Interop.Topic, ByVal b_ActiveFlag As Boolean)
        p_WriteBooleanCustomProperty(m_topic, T_BTActiveFlag, b_ActiveFlag)
    End Sub
#End Region
#Region "SelectClause"
    ''' <summary>
    ''' Reads and writes of each clause are trimmed, so leading and trailing whitespace never
    ''' persists in the stored property.
    ''' </summary>
    Friend Function f_ReadBTSelectClause(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As String
        Return f_ReadTextCustomProperty(m_Topic, T_BTSelectClause, String.Empty).Trim
    End Function
    Friend Sub p_WriteBTSelectClause(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s__Clause As String)
        p_WriteTextCustomProperty(m_Topic, T_BTSelectClause, s__Clause.Trim)
    End Sub
#End Region
#Region "WhereClause"
    Friend Function f_ReadBTWhereClause(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As String
        Return f_ReadTextCustomProperty(m_Topic, T_BTWhereClause, String.Empty).Trim
    End Function
    Friend Sub p_WriteBTWhereClause(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s__Clause As String)
        p_WriteTextCustomProperty(m_Topic, T_BTWhereClause, s__Clause.Trim)
    End Sub
#End Region
#Region "OrderbyClause"
    Friend Function f_ReadBTOrderbyClause(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As String
        Return f_ReadTextCustomProperty(m_Topic, T_BTOrderbyClause, String.Empty).Trim
    End Function
    Friend Sub p_WriteBTOrderbyClause(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s__Clause As String)
        p_WriteTextCustomProperty(m_Topic, T_BTOrderbyClause, s__Clause.Trim)
    End Sub
#End Region
#Region "AdvSQL"
    Friend Function f_ReadBTAdvancedSQL(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As String
        Return f_ReadTextCustomProperty(m_Topic, T_BTAdvancedSQL, String.Empty).Trim
    End Function
    Friend Sub p_WriteBTAdvancedSQL(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s__Text As String)
        p_WriteTextCustomProperty(m_Topic, T_BTAdvancedSQL, s__Text.Trim)
    End Sub
#End Region
#End Region
#Region "BusinessType CustomProperty Support Functions"
    ''' <summary>
    ''' Adds one property definition under T_CPD &amp; s_Name and returns it, or Nothing when the
    ''' definition cannot be added or formatted; both failures are reported.
    ''' </summary>
    Private Function f_AddCustomProperty(ByVal m_BusType As Mindjet.MindManager.Interop.BusinessType, _
                                  ByVal s_Name As String, ByVal s_Caption As String, ByVal b_ReadOnly As Boolean, ByVal e_FormatType As Mindjet.MindManager.Interop.MmCustomPropertyFormatType, ByVal b_Basic As Boolean, ByVal i_MinValue As Integer, ByVal i_MaxValue As Integer) As Mindjet.MindManager.Interop.CustomPropertyDefinition
        Dim s_URI As String = T_CPD & s_Name
        Dim m_cpd As Mindjet.MindManager.Interop.CustomPropertyDefinition = Nothing
        Try
            m_cpd = m_BusType.DataContainerDefinition.CustomPropertiesDefinition.CustomPropertyDefinitionCollection.AddCustomPropertyDefinition(s_URI, s_Caption)
        Catch ex As Exception
            m_cpd = Nothing
            p_HandleError("While adding custom property definition", "URI = " & s_URI, ex)
        End Try
        If m_cpd IsNot Nothing Then
            Try
                With m_cpd
                    .Basic = b_Basic
                    .ReadOnly = b_ReadOnly
                    .Format.FormatType = e_FormatType
                    ' Integer limits apply only to integer formats and only when min is below max,
                    ' so passing 0, 0 leaves the limits unset.
                    If e_FormatType = Mindjet.MindManager.Interop.MmCustomPropertyFormatType.mmCustomPropertyFormatTypeInteger Then
                        If i_MinValue < i_MaxValue Then
                            .Format.MinimumIntegerLimit = i_MinValue
                            .Format.MaximumIntegerLimit = i_MaxValue
                        End If
                    End If
                End With
            Catch ex As Exception
                m_cpd = Nothing
                p_HandleError("While setting custom property format", "URI = " & s_URI, ex)
            End Try
        End If
        Return m_cpd
    End Function
    ''' <summary>
    ''' Writes o_Value only when its text form differs from the stored value's, and returns False on
    ''' any exception; b_AllowError only suppresses the error report.
    ''' </summary>
    Friend Function f_UpdateCustomProperty(ByVal m_topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal o_Value As Object, ByVal b_AllowError As Boolean) As Boolean
        Dim s_URI As String = T_CPD & s_Name
        Dim b_Result As Boolean = True
        Try
            If m_topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI).ToString <> o_Value.ToString Then
                m_topic.DataContainer.CustomProperties.SetCustomPropertyValue(s_URI, o_Value)
            End If
        Catch ex As Exception
            b_Result = False
            If Not b_AllowError Then
                p_HandleError("While updating BusinessTopic " & s_URI, "Writing value " & o_Value.ToString, ex)
            End If
        End Try
        Return b_Result
    End Function
    ''' <summary>
    ''' A missing or unreadable property returns s_Default; line endings are normalised in two steps
    ''' so "a\r\nb" and "a\nb" both become "a" CRLF "b".
    ''' </summary>
    Private Function f_ReadTextCustomProperty(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal s_Default As String) As String
        Dim s_URI As String = T_CPD & s_Name
        Dim s_Result As String = s_Default
        Try
            s_Result = m_Topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI).ToString
            ' Removing CR first keeps existing CRLF pairs from becoming CR CR LF in the next
            ' replace.
            s_Result = s_Result.Replace(vbCr, String.Empty)
            s_Result = s_Result.Replace(vbLf, vbCrLf)
        Catch ex As Exception
            s_Result = s_Default
        End Try
        Return s_Result
    End Function
    ''' <summary>
    ''' Compares against the stored text first so an unchanged value is not written again.
    ''' </summary>
    Private Sub p_WriteTextCustomProperty(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal s_Text As String)
        Dim s_URI As String = T_CPD & s_Name
        Try
            If m_Topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI).ToString <> s_Text Then
                m_Topic.DataContainer.CustomProperties.SetCustomPropertyValue(s_URI, s_Text)
            End If
        Catch ex As Exception
            p_HandleError(String.Format("While writing custom property at" & vbCrLf & "URI=<{0}>" & vbCrLf & "Value=<{1}>", s_URI, s_Text), "", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns i_Default for unreadable or non-numeric text; CInt rounds numeric text, so "2.6"
    ''' gives 3, and overflow such as "3000000000" falls back to the default.
    ''' </summary>
    Private Function f_ReadIntegerCustomProperty(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal i_Default As Integer) As Integer
        Dim s_URI As String = T_CPD & s_Name
        Dim s_Text As String
        Dim i_Result As Integer = i_Default
        Try
            s_Text = m_Topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI).ToString
        Catch ex As Exception
            s_Text = ""
        End Try
        If IsNumeric(s_Text) Then
            Try
                i_Result = CInt(s_Text)
            Catch ex As Exception
                i_Result = i_Default
            End Try
        End If
        Return i_Result
    End Function
    ''' <summary>
    ''' Compares text forms so an unchanged value is not written again.
    ''' </summary>
    Private Sub p_WriteIntegerCustomProperty(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal i_Value As Integer)
        Dim s_URI As String = T_CPD & s_Name
        Try
            If m_Topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI).ToString <> i_Value.ToString Then
                m_Topic.DataContainer.CustomProperties.SetCustomPropertyValue(s_URI, i_Value)
            End If
        Catch ex As Exception
            p_HandleError("While writing custom property", s_URI, ex)
        End Try
    End Sub
    ''' <summary>
    ''' CBool on an empty value throws, so a property that was never set gives b_Default.
    ''' </summary>
    Private Function f_ReadBooleanCustomProperty(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal b_Default As Boolean) As Boolean
        Dim s_URI As String = T_CPD & s_Name
        Dim b_Result As Boolean
        Try
            b_Result = CBool(m_Topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI))
        Catch ex As Exception
            b_Result = b_Default
        End Try
        Return b_Result
    End Function
    ''' <summary>
    ''' An empty current value is always replaced, because CBool cannot convert it; otherwise the
    ''' value is written only when it differs, and a non-boolean stored string makes CBool throw,
    ''' which is reported.
    ''' </summary>
    Private Sub p_WriteBooleanCustomProperty(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal s_Name As String, ByVal b_Value As Boolean)
        Dim s_URI As String = T_CPD & s_Name
        Try
            Dim s_Value As String = m_Topic.DataContainer.CustomProperties.GetCustomPropertyValue(s_URI).ToString
            If s_Value.Length = 0 Then
                m_Topic.DataContainer.CustomProperties.SetCustomPropertyValue(s_URI, b_Value)
            ElseIf CBool(s_Value) <> b_Value Then
                m_Topic.DataContainer.CustomProperties.SetCustomPropertyValue(s_URI, b_Value)
            End If
        Catch ex As Exception
            p_HandleError("While writing custom property", s_URI, ex)
        End Try
    End Sub
#End Region
#End Region

#Region "BusinessTopic Object model support"
    ''' <summary>
    ''' True for any type URI starting with T_URIBase, so every business type of this add-in counts,
    ''' not only the query type.
    ''' </summary>
    Friend Function f_HasBusinessTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        Return m_Topic.BusinessTopic.BusinessTypeUri.StartsWith(T_URIBase)
    End Function
    Friend Function f_HasVisibleBusinessTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean
        Return m_Topic.DataContainer.Visible
    End Function
    ''' <summary>
    ''' Changes visibility only for topics carrying one of this add-in's types, and only when it
    ''' differs; errors are reported and not rethrown.
    ''' </summary>
    Friend Sub p_ViewBusinessTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal b_Visible As Boolean)
        Try
            If f_HasBusinessTopic(m_Topic) Then
                If m_Topic.DataContainer.Visible <> b_Visible Then
                    m_Topic.DataContainer.Visible = b_Visible
                End If
            End If
        Catch ex As Exception
            p_HandleError("BusinessTopic.p_ViewBusinessTopic()", "Exception", ex)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Transfer form of one query used by copy, paste and clear; strings are plain copies of the
    ''' topic's text, notes and properties.
    ''' </summary>
    Friend Structure structQueryData
        ''' <summary>
        ''' TriState lets the parser mark the flag as not yet seen with UseDefault; conversion to
        ''' and from Boolean is done by f_BoolToTristate and f_TristateToBool.
        ''' </summary>
        Dim b_Active As TriState
        Dim s_Title As String
        Dim s_Description As String
        Dim s_SelectClause As String
        Dim s_WhereClause As String
        Dim s_OrderByClause As String
        Dim s_AdvSQL As String
    End Structure
End Module
