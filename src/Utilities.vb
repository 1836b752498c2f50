Imports System.Xml
Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

''' <summary>
''' Shared helpers: list enums and their captions, conversions, icon and image names, the start
''' date and repeat rule kept on a topic, links, versions, HTML dumps and finishing activities.
''' </summary>
Module Utilities

   ''' <summary>
   ''' Stored per map as the Integer document setting DashDestination (default 1), so the numbers
   ''' must stay as they are. Zero means "not read yet".
   ''' </summary>
   Friend Enum enumDashDestination As Integer
      dde_None = 0
      dde_ThisMap = 1
      dde_ThisMapNoRoot = 2
      dde_Taskpane = 3
   End Enum

   ''' <summary>
   ''' Start date presets: the start date is set this long before the due date.
   ''' </summary>
   Friend Enum enumDueDateNotice As Integer
      ddn_None = 0
      ddn_0Days = 1
      ddn_1Day = 2
      ddn_2Days = 3
      ddn_4Days = 4
      ddn_1Week = 5
      ddn_2Weeks = 6
      ddn_1Month = 7
      ddn_2Months = 8
      ddn_3Months = 9
   End Enum

   ''' <summary>
   ''' Stored in maps (RecurInterval), the database and the caches, so the numbers must stay as
   ''' they are. 1 to 6 count from the due date, 7 to 12 from the day the task is finished; both
   ''' run hours, days, weeks, months, quarters, years. Zero means "does not repeat".
   ''' </summary>
   Friend Enum enumRecurringTaskInterval As Integer
      rti_None = 0
      rti_HoursFromDue = 1
      rti_DaysFromDue = 2
      rti_WeeksFromDue = 3
      rti_MonthsFromDue = 4
      rti_QuartersFromDue = 5
      rti_YearsFromDue = 6
      rti_HoursFromFinish = 7
      rti_DaysFromFinish = 8
      rti_WeeksFromFinish = 9
      rti_MonthsFromFinish = 10
      rti_QuartersFromFinish = 11
      rti_YearsFromFinish = 12
   End Enum

   ' Combo orders. Callers index the combos by these positions, so items are added in this order.
   Friend ReadOnly e_DashDestinationSelection() As enumDashDestination = {enumDashDestination.dde_ThisMap, enumDashDestination.dde_ThisMapNoRoot, enumDashDestination.dde_Taskpane}
   Friend ReadOnly e_DueDateNotices() As enumDueDateNotice = {enumDueDateNotice.ddn_0Days, enumDueDateNotice.ddn_1Day, enumDueDateNotice.ddn_2Days, enumDueDateNotice.ddn_4Days, enumDueDateNotice.ddn_1Week, enumDueDateNotice.ddn_2Weeks, enumDueDateNotice.ddn_1Month, enumDueDateNotice.ddn_2Months, enumDueDateNotice.ddn_3Months}
   Friend ReadOnly e_RecurringTaskIntervals() As enumRecurringTaskInterval = {enumRecurringTaskInterval.rti_None, _
      enumRecurringTaskInterval.rti_HoursFromDue, enumRecurringTaskInterval.rti_DaysFromDue, enumRecurringTaskInterval.rti_WeeksFromDue, enumRecurringTaskInterval.rti_MonthsFromDue, enumRecurringTaskInterval.rti_QuartersFromDue, enumRecurringTaskInterval.rti_YearsFromDue, _
      enumRecurringTaskInterval.rti_HoursFromFinish, enumRecurringTaskInterval.rti_DaysFromFinish, enumRecurringTaskInterval.rti_WeeksFromFinish, enumRecurringTaskInterval.rti_MonthsFromFinish, enumRecurringTaskInterval.rti_QuartersFromFinish, enumRecurringTaskInterval.rti_YearsFromFinish}

   Private Const T_NoDate As Date = #12/30/1899#
   Private Const T_PriorityIconPrefix As String = "TaskPriorityIcon_"
   Private Const T_PercentIconPrefix As String = "TaskCompleteIcon_"
   Private Const N_PercentSteps As Integer = 8

#Region "Conversions and captions"

   Friend Function f_TristateToBool(ByVal b_Value As TriState) As Boolean
      ' UseDefault counts as False.
      Return b_Value = TriState.True
   End Function

   Friend Function f_BoolToTristate(ByVal b_Value As Boolean) As TriState
      Return If(b_Value, TriState.True, TriState.False)
   End Function

   Friend Function f_BoolToInt(ByVal b_Value As Boolean) As Integer
      ' 1 or 0 as SQLite stores booleans (CInt(True) would give -1).
      Return If(b_Value, 1, 0)
   End Function

   Friend Function f_DashDestinationToString(ByVal e_Destination As enumDashDestination) As String
      Select Case e_Destination
         Case enumDashDestination.dde_ThisMap : Return My.Resources.T_DashDestinationMap
         Case enumDashDestination.dde_ThisMapNoRoot : Return My.Resources.T_DashDestinationMapNoRoot
         Case enumDashDestination.dde_Taskpane : Return My.Resources.T_DashDestinationTaskpane
         Case Else : Return My.Resources.T_DashDestinationNone
      End Select
   End Function

   ''' <summary>
   ''' The resource names follow the member names: ddn_1Week reads T_StartDatePreset1Week.
   ''' </summary>
   Friend Function f_StartDatePresetToString(ByVal e_Notice As enumDueDateNotice) As String
      Return My.Resources.ResourceManager.GetString("T_StartDatePreset" & e_Notice.ToString.Substring(4), My.Resources.Culture)
   End Function

   ''' <summary>
   ''' The resource names follow the member names: rti_WeeksFromDue reads
   ''' T_RecurringTaskIntervalWeeksFromDue.
   ''' </summary>
   Friend Function f_RecurringTaskIntervalToString(ByVal e_Interval As enumRecurringTaskInterval) As String
      Return My.Resources.ResourceManager.GetString("T_RecurringTaskInterval" & e_Interval.ToString.Substring(4), My.Resources.Culture)
   End Function

   ''' <summary>
   ''' The first eight hex digits; enough to tell the items of one dump apart.
   ''' </summary>
   Friend Function f_ShortenGuid(ByVal g_Guid As Guid) As String
      Return g_Guid.ToString("N").Substring(0, 8)
   End Function

   ''' <summary>
   ''' Plain text as one XHTML paragraph, each line break kept as a break.
   ''' </summary>
   Friend Function f_StringToXHTML(ByVal s_Text As String) As String
      Dim s_Body As String = System.Net.WebUtility.HtmlEncode(s_Text).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, "<br />")
      Return "<html xmlns=""http://www.w3.org/1999/xhtml""><body><p>" & s_Body & "</p></body></html>"
   End Function

   ''' <summary>
   ''' The label text carries the "inherit blocked" postfix; it comes back without it and the role
   ''' becomes asr_InheritBlocked. Any other label keeps the role it was given.
   ''' </summary>
   Friend Sub p_GetInheritBlocked(ByRef s_Label As String, ByRef e_Role As clsAsset.enumRole)
      If s_Label.Length > clsAsset.T_InheritBlockedPostfix.Length AndAlso s_Label.EndsWith(clsAsset.T_InheritBlockedPostfix) Then
         s_Label = s_Label.Substring(0, s_Label.Length - clsAsset.T_InheritBlockedPostfix.Length).TrimEnd
         e_Role = clsAsset.enumRole.asr_InheritBlocked
      End If
   End Sub

   Friend Sub p_SetInheritBlocked(ByRef s_Label As String, ByVal e_Role As clsAsset.enumRole)
      If e_Role = clsAsset.enumRole.asr_InheritBlocked AndAlso Not s_Label.EndsWith(clsAsset.T_InheritBlockedPostfix) Then
         s_Label &= clsAsset.T_InheritBlockedPostfix
      End If
   End Sub

#End Region

#Region "Icons and images"

   ''' <summary>
   ''' Inverse of clsMapReader.f_StockIconURN: "urn:mindjet:X" gives mmStockIconX. Anything else
   ''' gives mmStockIconUnknown.
   ''' </summary>
   Friend Function f_StockIconURNtoCode(ByVal s_URN As String) As MmStockIcon
      Try
         If s_URN.StartsWith(clsMapReader.T_UrnMindjet) Then
            Return CType([Enum].Parse(GetType(MmStockIcon), s_URN.Replace(clsMapReader.T_UrnMindjet, "mmStockIcon"), True), MmStockIcon)
         End If
      Catch
      End Try
      Return MmStockIcon.mmStockIconUnknown
   End Function

   ''' <summary>
   ''' The bitmap resource for a stock icon is StockIcon_n, n being the icon code. An unknown icon
   ''' gets the generic icon image.
   ''' </summary>
   Friend Function f_StockIconURNtoFile(ByVal s_URN As String) As String
      Dim e_Icon As MmStockIcon = f_StockIconURNtoCode(s_URN)
      If e_Icon = MmStockIcon.mmStockIconUnknown Then Return My.Resources.T_TreeviewIconIcon
      Return "StockIcon_" & CInt(e_Icon).ToString
   End Function

   ''' <summary>
   ''' Loads the named bitmap resource (a blank 16x16 image when there is none) into the list under
   ''' its own name, and gives the name back as the key. With b_Append every call adds an image,
   ''' so owner-drawn combos can draw by index; otherwise a name already in the list is reused.
   ''' </summary>
   Friend Function f_AddBitmapToImageList(ByVal o_ImageList As System.Windows.Forms.ImageList, ByVal b_Append As Boolean, ByVal s_Image As String, Optional ByRef s_Key As String = "") As Boolean
      Try
         s_Key = s_Image
         If b_Append OrElse Not o_ImageList.Images.ContainsKey(s_Key) Then
            Dim o_Image As System.Drawing.Image = Nothing
            Try
               o_Image = CType(My.Resources.ResourceManager.GetObject(s_Image, My.Resources.Culture), System.Drawing.Image)
            Catch
            End Try
            If o_Image Is Nothing Then o_Image = New System.Drawing.Bitmap(16, 16)
            o_ImageList.Images.Add(s_Key, o_Image)
         End If
         Return True
      Catch
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Priority index 0 to 8 stands for priority 1 to 9; the image and marker icon names are
   ''' TaskPriorityIcon_1 to TaskPriorityIcon_9.
   ''' </summary>
   Friend Function f_PriorityIndexToName(ByVal i_Index As Integer) As String
      Return T_PriorityIconPrefix & (i_Index + 1).ToString
   End Function

   Friend Function f_PriorityEnumToIndex(ByVal e_Priority As MmTaskPriority) As Integer
      Return CInt(e_Priority) - 1
   End Function

   Friend Function f_PriorityNameToPriority(ByVal s_Name As String) As MmTaskPriority
      Dim i_Priority As Integer = 0
      If s_Name.StartsWith(T_PriorityIconPrefix) AndAlso Integer.TryParse(s_Name.Substring(T_PriorityIconPrefix.Length), i_Priority) Then
         Return CType(i_Priority, MmTaskPriority)
      End If
      Return MmTaskPriority.mmTaskPriorityNone
   End Function

   ''' <summary>
   ''' Progress runs in eight steps of 12.5%; step n is image and marker icon TaskCompleteIcon_n.
   ''' </summary>
   Friend Function f_PercentIndexToName(ByVal i_Index As Integer) As String
      Return T_PercentIconPrefix & i_Index.ToString
   End Function

   Friend Function f_PercentValueToIndex(ByVal i_Percent As Integer) As Integer
      Return CInt(Math.Round(Math.Max(0, Math.Min(100, i_Percent)) * N_PercentSteps / 100))
   End Function

   Friend Function f_PercentNameToPercent(ByVal s_Name As String) As Integer
      Dim i_Index As Integer = 0
      If s_Name.StartsWith(T_PercentIconPrefix) AndAlso Integer.TryParse(s_Name.Substring(T_PercentIconPrefix.Length), i_Index) Then
         Return CInt(Math.Round(i_Index * 100 / N_PercentSteps))
      End If
      Return -1
   End Function

#End Region

#Region "Start date and repeat rule on a topic"

   ''' <summary>
   ''' With PrivateStartDates the start date is the add-in attribute StartDate (DateStorageFormat),
   ''' otherwise the host task's own start date, as the map reader reads them. #12/30/1899# means
   ''' none.
   ''' </summary>
   Friend Function f_ReadTopicStartDate(ByVal m_Topic As Topic) As Date
      Dim d_StartDate As Date = T_NoDate
      If ConnectFunctions.o_G.Options.PrivateStartDates Then
         If m_Topic.HasAttributesNamespace(clsMapReader.T_XmlNS_RM3) AndAlso m_Topic.Attributes(clsMapReader.T_XmlNS_RM3).HasAttribute(clsMapReader.T_XmlAN_CAStartDate) Then
            If Not Date.TryParseExact(m_Topic.Attributes(clsMapReader.T_XmlNS_RM3).GetAttributeValue(clsMapReader.T_XmlAN_CAStartDate), ConnectFunctions.o_G.Options.DateStorageFormat, Nothing, Globalization.DateTimeStyles.None, d_StartDate) Then d_StartDate = T_NoDate
         End If
      Else
         d_StartDate = m_Topic.Task.StartDate
      End If
      Return d_StartDate
   End Function

   ''' <summary>
   ''' Writes the start date where f_ReadTopicStartDate reads it. #12/30/1899# and 1 January 1900
   ''' both mean no start date: the attribute is removed, or the host start date cleared.
   ''' </summary>
   Friend Function f_WriteTopicStartDate(ByVal m_Topic As Topic, ByVal d_StartDate As Date) As Boolean
      Dim b_NoDate As Boolean = d_StartDate <= #1/1/1900#
      If ConnectFunctions.o_G.Options.PrivateStartDates Then
         With m_Topic.Attributes(clsMapReader.T_XmlNS_RM3)
            If Not b_NoDate Then
               .SetAttributeValue(clsMapReader.T_XmlAN_CAStartDate, d_StartDate.ToString(ConnectFunctions.o_G.Options.DateStorageFormat))
            ElseIf .HasAttribute(clsMapReader.T_XmlAN_CAStartDate) Then
               .DeleteAttribute(clsMapReader.T_XmlAN_CAStartDate)
            End If
         End With
      Else
         m_Topic.Task.StartDate = If(b_NoDate, T_NoDate, d_StartDate)
      End If
      Return True
   End Function

   ''' <summary>
   ''' Reads the add-in attributes RTPeriod and RecurInterval (0 and rti_None when absent). True
   ''' when the topic repeats.
   ''' </summary>
   Friend Function f_ReadRecurringTaskInfo(ByVal m_Topic As Topic, ByRef i_Period As Integer, ByRef e_Interval As enumRecurringTaskInterval) As Boolean
      i_Period = 0
      e_Interval = enumRecurringTaskInterval.rti_None
      If m_Topic.HasAttributesNamespace(clsMapReader.T_XmlNS_RM3) Then
         With m_Topic.Attributes(clsMapReader.T_XmlNS_RM3)
            If .HasAttribute(clsMapReader.T_XmlAN_CARTPeriod) Then i_Period = XmlConvert.ToInt32(.GetAttributeValue(clsMapReader.T_XmlAN_CARTPeriod))
            If .HasAttribute(clsMapReader.T_XmlAN_CARTInterval) Then e_Interval = CType(XmlConvert.ToInt32(.GetAttributeValue(clsMapReader.T_XmlAN_CARTInterval)), enumRecurringTaskInterval)
         End With
      End If
      Return i_Period > 0 AndAlso e_Interval <> enumRecurringTaskInterval.rti_None
   End Function

   ''' <summary>
   ''' A period above 0 with an interval is stored in RTPeriod and RecurInterval; anything else
   ''' removes both, so the topic no longer repeats. False if the topic cannot be written.
   ''' </summary>
   Friend Function f_WriteRecurringTaskInfo(ByVal m_Topic As Topic, ByVal i_Period As Integer, ByVal e_Interval As enumRecurringTaskInterval) As Boolean
      Try
         With m_Topic.Attributes(clsMapReader.T_XmlNS_RM3)
            If i_Period > 0 AndAlso e_Interval <> enumRecurringTaskInterval.rti_None Then
               .SetAttributeValue(clsMapReader.T_XmlAN_CARTPeriod, XmlConvert.ToString(i_Period))
               .SetAttributeValue(clsMapReader.T_XmlAN_CARTInterval, XmlConvert.ToString(CInt(e_Interval)))
            Else
               If .HasAttribute(clsMapReader.T_XmlAN_CARTPeriod) Then .DeleteAttribute(clsMapReader.T_XmlAN_CARTPeriod)
               If .HasAttribute(clsMapReader.T_XmlAN_CARTInterval) Then .DeleteAttribute(clsMapReader.T_XmlAN_CARTInterval)
            End If
         End With
         Return True
      Catch
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Moves a date on by i_Period units of the interval (hours, days, weeks, months, quarters or
   ''' years, whether counted from the due date or from finishing).
   ''' </summary>
   Private Function f_AddRecurrence(ByVal d_Date As Date, ByVal i_Period As Integer, ByVal e_Interval As enumRecurringTaskInterval) As Date
      Select Case (CInt(e_Interval) - 1) Mod 6
         Case 0 : Return d_Date.AddHours(i_Period)
         Case 1 : Return d_Date.AddDays(i_Period)
         Case 2 : Return d_Date.AddDays(7 * i_Period)
         Case 3 : Return d_Date.AddMonths(i_Period)
         Case 4 : Return d_Date.AddMonths(3 * i_Period)
         Case Else : Return d_Date.AddYears(i_Period)
      End Select
   End Function

#End Region

#Region "Finish"

   Friend Function f_IsARecurringTask(ByVal m_Topic As Topic) As Boolean
      Dim i_Period As Integer
      Dim e_Interval As enumRecurringTaskInterval
      Return f_ReadRecurringTaskInfo(m_Topic, i_Period, e_Interval)
   End Function

   ''' <summary>
   ''' True when a subtopic (at any depth with b_Recurse) is an unfinished activity: progress
   ''' writable and from 0 to 99, the rule the Finish command itself uses.
   ''' </summary>
   Friend Function f_IsAFinishableTree(ByVal m_Topic As Topic, ByVal b_Recurse As Boolean) As Boolean
      For Each m_SubTopic As Topic In m_Topic.SubTopics(False)
         If Not m_SubTopic.Task.CompleteReadOnly AndAlso m_SubTopic.Task.Complete >= 0 AndAlso m_SubTopic.Task.Complete < 100 Then Return True
         If b_Recurse AndAlso f_IsAFinishableTree(m_SubTopic, True) Then Return True
      Next
      Return False
   End Function

   ''' <summary>
   ''' Finishes one activity (a topic with progress): it goes to 100%. Cancelling removes the
   ''' progress instead, as the pane's Clear button says, and b_Reset sets it back to 0%. A
   ''' repeating task with a writable due date is not finished but moved on: its due date by its
   ''' period and interval (from the old due date, or from now for the "from finish" intervals),
   ''' its start date by the same amount, and its progress back to 0%.
   ''' </summary>
   Friend Sub p_FinishTopic(ByVal m_Topic As Topic, ByRef b_Cancel As Boolean, ByVal b_Reset As Boolean)
      Dim i_Period As Integer
      Dim e_Interval As enumRecurringTaskInterval
      With m_Topic.Task
         If .CompleteReadOnly OrElse .Complete < 0 Then Exit Sub
         If b_Cancel Then
            .Complete = -1
         ElseIf b_Reset Then
            .Complete = 0
         ElseIf Not .DueDateReadOnly AndAlso f_ReadRecurringTaskInfo(m_Topic, i_Period, e_Interval) Then
            Dim d_DueDate As Date = .DueDate
            Dim d_Base As Date = d_DueDate
            If e_Interval > enumRecurringTaskInterval.rti_YearsFromDue OrElse d_DueDate = T_NoDate Then
               d_Base = If(e_Interval = enumRecurringTaskInterval.rti_HoursFromFinish Or e_Interval = enumRecurringTaskInterval.rti_HoursFromDue, Now, Today)
            End If
            Dim d_NewDueDate As Date = f_AddRecurrence(d_Base, i_Period, e_Interval)
            Dim d_StartDate As Date = f_ReadTopicStartDate(m_Topic)
            ' The start date is written first, as writing it may move the host's due date.
            If d_StartDate <> T_NoDate AndAlso Not .StartDateReadOnly Then
               f_WriteTopicStartDate(m_Topic, d_StartDate.Add(d_NewDueDate - If(d_DueDate = T_NoDate, d_Base, d_DueDate)))
            End If
            .DueDate = d_NewDueDate
            .Complete = 0
         Else
            .Complete = 100
         End If
      End With
   End Sub

   ''' <summary>
   ''' Finishes every activity below the topic, then the topic itself. When the topic repeats, the
   ''' activities below are set back to 0% for the next round instead, and the topic moves on.
   ''' </summary>
   Friend Sub p_FinishTree(ByVal m_Topic As Topic, ByVal b_Recurring As Boolean)
      p_FinishSubTopics(m_Topic, b_Recurring)
      p_FinishTopic(m_Topic, False, False)
   End Sub

   Private Sub p_FinishSubTopics(ByVal m_Topic As Topic, ByVal b_Reset As Boolean)
      For Each m_SubTopic As Topic In m_Topic.SubTopics(False)
         p_FinishSubTopics(m_SubTopic, b_Reset)
         p_FinishTopic(m_SubTopic, False, b_Reset)
      Next
   End Sub

#End Region

#Region "Links and files"

   ''' <summary>
   ''' Recognises a link to a local file or folder: a path or file: URL, relative links resolved
   ''' against the folder of s_BasePath (the linking map). Gives back the full path and its type:
   ''' a folder, a map (.mmap) or another file. With b_AllowMask a link such as folder\*.mmap stands
   ''' for its folder. Web, mail and other links, and relative links without a base, give False.
   ''' o_Extra is not used.
   ''' </summary>
   Friend Function f_ParseURL(ByVal s_Url As String, ByVal s_BasePath As String, ByVal b_AllowMask As Boolean, ByRef s_Path As String, ByRef e_DocType As Commons.enumDocumentType, ByRef o_Extra As Object) As Boolean
      Try
         e_DocType = Commons.enumDocumentType.edt_None
         Dim s_Link As String = s_Url.Trim
         If s_Link.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then
            s_Link = New Uri(s_Link).LocalPath
         ElseIf Text.RegularExpressions.Regex.IsMatch(s_Link, "^[A-Za-z][A-Za-z0-9+.\-]+:") Then
            Return False
         End If
         If Not IO.Path.IsPathRooted(s_Link) Then
            If String.IsNullOrEmpty(s_BasePath) Then Return False
            s_Link = IO.Path.Combine(IO.Path.GetDirectoryName(s_BasePath), s_Link)
         End If
         If b_AllowMask AndAlso IO.Path.GetFileName(s_Link).IndexOfAny("*?".ToCharArray) >= 0 Then
            s_Path = IO.Path.GetFullPath(IO.Path.GetDirectoryName(s_Link))
            e_DocType = Commons.enumDocumentType.edt_LocalDirectory
            Return True
         End If
         s_Path = IO.Path.GetFullPath(s_Link)
         If IO.Directory.Exists(s_Path) Then
            e_DocType = Commons.enumDocumentType.edt_LocalDirectory
         ElseIf String.Compare(IO.Path.GetExtension(s_Path), Commons.T_MmapFileExt, True) = 0 Then
            e_DocType = Commons.enumDocumentType.edt_LocalMap
         Else
            e_DocType = Commons.enumDocumentType.edt_Other
         End If
         Return True
      Catch
         Return False
      End Try
   End Function

   Friend Function f_MaskFromDocumentType(ByVal e_DocType As Commons.enumDocumentType) As String
      If e_DocType = Commons.enumDocumentType.edt_LocalMap Then Return "*" & Commons.T_MmapFileExt
      Return String.Empty
   End Function

   ''' <summary>
   ''' A full path is returned when that file exists; a bare name is looked for where
   ''' Commons.f_FindFile looks. "" when not found.
   ''' </summary>
   Friend Function f_LocateFile(ByVal s_Path As String) As String
      Dim s_Folder As String = String.Empty
      If IO.Path.IsPathRooted(s_Path) Then
         If IO.File.Exists(s_Path) Then Return s_Path
      ElseIf Commons.f_FindFile(s_Folder, s_Path) Then
         Return IO.Path.Combine(s_Folder, s_Path)
      End If
      Return String.Empty
   End Function

   ''' <summary>
   ''' Writes the HTML fragment as a page in the temporary folder and opens it, so it can be read
   ''' and saved.
   ''' </summary>
   Friend Sub p_DumpToHTML(ByVal sb_Dump As Text.StringBuilder, ByVal s_Title As String)
      Dim s_File As String = String.Join("_", s_Title.Split(IO.Path.GetInvalidFileNameChars)) & ".html"
      Try
         Dim s_Heading As String = System.Net.WebUtility.HtmlEncode(f_Format("%appname% %appbuild%: ") & s_Title)
         Dim sb_Page As New Text.StringBuilder
         sb_Page.AppendLine("<!DOCTYPE html>")
         sb_Page.AppendLine("<html><head><meta charset=""utf-8"" /><title>" & s_Heading & "</title></head><body>")
         sb_Page.AppendLine("<h2>" & s_Heading & "</h2>")
         sb_Page.AppendLine("<p>" & Now.ToString("s") & "</p>")
         sb_Page.Append(sb_Dump.ToString)
         sb_Page.AppendLine("</body></html>")
         IO.File.WriteAllText(IO.Path.Combine(ConnectFunctions.o_G.TempFolder, s_File), sb_Page.ToString, Text.Encoding.UTF8)
         p_ShellExecute(ConnectFunctions.o_G.TempFolder & IO.Path.DirectorySeparatorChar, s_File)
      Catch ex As Exception
         ' The message names the page, which stays in the temporary folder if it could not be shown.
         p_HandleError("In Utilities.p_DumpToHTML()", IO.Path.Combine(ConnectFunctions.o_G.TempFolder, s_File), ex)
      End Try
   End Sub

#End Region

#Region "Versions and environment"

   ' None of these may throw: f_Format calls five of them on every call.

   Friend Function f_GetAppVersionMajor() As Integer
      Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major
   End Function

   Friend Function f_GetAppVersionMinor() As Integer
      Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor
   End Function

   Friend Function f_GetAppVersionBuild() As Integer
      Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build
   End Function

   ''' <summary>
   ''' e.g. "10.4".
   ''' </summary>
   Friend Function f_GetAppVersionAsString() As String
      Return f_GetAppVersionMajor.ToString & "." & f_GetAppVersionMinor.ToString
   End Function

   ''' <summary>
   ''' e.g. "10.4.2".
   ''' </summary>
   Friend Function f_GetAppBuildAsString() As String
      Return f_GetAppVersionAsString() & "." & f_GetAppVersionBuild.ToString
   End Function

   ''' <summary>
   ''' The build of the per-user package is the add-in's build, so each new build installs again.
   ''' </summary>
   Friend Function f_GetPUIBuild() As String
      Return f_GetAppBuildAsString()
   End Function

   ''' <summary>
   ''' The host product name, as it appears in the host's registry key.
   ''' </summary>
   Friend Function f_GetHostBase() As String
      Return Commons.T_MMSettingsKey.Split("\"c)(2)
   End Function

   ''' <summary>
   ''' The host edition the add-in is built for: the major version in the host's registry key.
   ''' </summary>
   Friend Function f_GetTargetHostEdition() As String
      Return Commons.T_MMSettingsKey.Split("\"c)(3)
   End Function

   ''' <summary>
   ''' The running host's version, e.g. "21.0.261"; "" before the host is connected.
   ''' </summary>
   Friend Function f_GetRunningHostVersion() As String
      Try
         Return ConnectFunctions.m_MindManager.Version
      Catch
         Return String.Empty
      End Try
   End Function

   Friend Function f_GetRunningHostVersionMajor() As String
      Return f_GetRunningHostVersion().Split("."c)(0)
   End Function

   ''' <summary>
   ''' A version as a number that compares in version order ("" means the running host): each part
   ''' after the first counts 10000 times less than the one before.
   ''' </summary>
   Friend Function f_GetRunningHostVersionAsDouble(ByVal s_Version As String) As Double
      Dim k_Value As Double = 0
      Dim k_Scale As Double = 1
      If s_Version.Length = 0 Then s_Version = f_GetRunningHostVersion()
      For Each s_Part As String In s_Version.Split("."c)
         k_Value += Val(s_Part) * k_Scale
         k_Scale /= 10000
      Next
      Return k_Value
   End Function

   Friend Function f_GetMMLocalLibraryDirectory() As String
      Return f_ReadStringOption(Commons.T_MMLocalLibraryDirectory, String.Empty, Commons.T_MMSettingsKey)
   End Function

   ''' <summary>
   ''' The add-in's LoadBehavior value under the given hive; "" when absent.
   ''' </summary>
   Friend Function f_GetLoadBehaviour(ByVal o_Hive As RegistryKey) As String
      Try
         Using o_Key As RegistryKey = o_Hive.OpenSubKey(Commons.T_MMAddInKey)
            If o_Key IsNot Nothing Then Return CStr(o_Key.GetValue(Commons.T_MMLoadBehaviorValue, String.Empty))
         End Using
      Catch
      End Try
      Return String.Empty
   End Function

   Friend Function f_GetWindowsLanguageName() As String
      Return Globalization.CultureInfo.InstalledUICulture.EnglishName
   End Function

#End Region

End Module
