' Shared helpers for an add-in hosted by a mind-mapping application. They cover message formatting
' and display, per-document and registry settings, string encoding, process launching and topic
' navigation. Message text flows through f_Format, which expands %tokens%, then f_Wrap, then a
' message box, and p_HandleError builds its text with f_GetExceptionText and uses that same route.
' A map obtained with f_AcquireMMDocument must be handed back to f_ReleaseDocument with the same
' b_NeedsClosing flag, so only maps this code opened get saved and closed. Document settings are
' attributes in one namespace and are written only when they differ from the stored value or the
' default, while user options are values under an HKCU key opened fresh on each call. Topic
' helpers climb the parent chain through f_HasParentTopic and f_GetParentTopic, and static locals
' keep a counter, a cached assembly folder and a Random instance for the life of the loaded
' assembly.
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Mindjet.MindManager.Interop

Module Commons

   ''' <summary>
   ''' T_LF and T_CR are text tokens that f_Format turns into a bare line feed and a bare carriage
   ''' return, so a message can carry line breaks while it is stored as a single line of text.
   ''' </summary>
   Friend Const T_LF As String = "%lf%"
   Friend Const T_CR As String = "%cr%"
   Friend Const T_SmallImage As String = "16_"
   Friend Const T_LargeImage As String = "32_"

   Friend Const N_NoIndex As Integer = -99999
   Friend Const N_NoAssetID As Integer = 0
   Friend Const T_NoString As String = ")j$ :g£"
   Friend Const T_NoAsset As String = "No Asset"
   ''' <summary>
   ''' T_Indent is the pair of spaces that f_CleanTopicText collapses to one, so changing it changes
   ''' what that function squeezes out of topic text.
   ''' </summary>
   Friend Const T_Indent As String = "  " ' Not CHR(9)
   Friend s_MMOMVersion As String = ""

   Friend Const T_MMSettingsKey As String = "Software\Mindjet\MindManager\21\Settings"
   Friend Const T_MMAddInKey As String = "Software\Mindjet\MindManager\21\AddIns\ResultsManager3.Connect"
   Friend Const T_MMResourceLanguageValue As String = "ResourceLanguage"
   Friend Const T_MMLoadBehaviorValue As String = "LoadBehavior"
   Friend Const T_MMLocalLibraryDirectory As String = "LocalLibraryDirectory"
   Friend Const T_MMRESOURCELANG As String = "MM15RESOURCELANG"
   ''' <summary>
   ''' T_Scramble is the repeating XOR key that f_Serialise and f_Unserialise both pass to
   ''' f_Scramble, so text serialised with one key only reads back correctly with the same key.
   ''' </summary>
   Friend Const T_Scramble As String = "dk9w &i*"

   ''' <summary>
   ''' f_PlugBoard indexes this table by the value of a hex digit, so it needs a character at every
   ''' position from 0 through 15.
   ''' </summary>
   Private Const T_PlugBoard As String = "9C5BF2A7E0631D84"

   Friend Const T_ChmFileExt As String = ".chm"
   Friend Const T_ChmApp As String = "hh.exe"
   Friend Const T_MmapFileExt As String = ".mmap"

   Private o_Random As Random

   ''' <summary>
   ''' These namespace, attribute and group names are read and written by the RM2 category functions
   ''' at the end of the module. T_RM2_Sep splits the HidCats list, and the two prefixes select
   ''' context and area entries.
   ''' </summary>
   Friend Const T_RM2_CustomAttrNS As String = "http://schemas.peldelix.com/resultmanager"
   Friend Const T_RM2_HidCatsAttr As String = "HidCats"
   Friend Const T_RM2_CategoryMarkers As String = "Categories"
   Friend Const T_RM2_DashOwner As String = "DashOwner"
   Friend Const T_RM2_ContextPrefix As String = "@"
   Friend Const T_RM2_AreaPrefix As String = "^"
   Friend Const T_RM2_Sep As Char = ";"c

   ''' <summary>
   ''' Builds a critical message box from "Error: " plus the context, then the message and the full
   ''' exception text, each on a new line and only when present. The text goes through f_MessageBox,
   ''' so it is also token-expanded by f_Format and wrapped at 80 columns.
   ''' </summary>
   Friend Sub p_HandleError(ByVal s_Context As String, Optional ByVal s_Message As String = "", Optional ByRef o_Ex As System.Exception = Nothing)

      Dim s_Error As String = "Error: " & s_Context
      If s_Message.Length > 0 Then s_Error &= vbCrLf & s_Message
      If o_Ex IsNot Nothing Then s_Error &= vbCrLf & f_GetExceptionText(o_Ex)
      f_MessageBox(s_Error, MsgBoxStyle.Critical)

   End Sub

   Friend Function f_GetExceptionText(ByVal o_Ex As System.Exception, Optional ByVal s_Caption As String = "") As String
      ' The caption is the first line, and message, source and stack follow on their own lines
      ' through the %n% token. Inner exceptions are appended recursively with an empty caption, so
      ' a chain of three exceptions gives three blocks. An inner exception with an empty message
      ' ends the chain there, even if it has its own inner exception.
      f_GetExceptionText = f_Format("%1%%n%Message: %2%%n%Source: %3%%n%Stack: %4%", s_Caption, o_Ex.Message, o_Ex.Source, o_Ex.StackTrace)
      If o_Ex.InnerException IsNot Nothing AndAlso o_Ex.InnerException.Message.Length > 0 Then ' append inner exception string
         f_GetExceptionText &= vbCrLf & f_GetExceptionText(o_Ex.InnerException, "")
      End If

   End Function

   Friend Function f_GetNextPrivateID() As Long

      ' Obtain a unique ID value
      Static l_PrivateID As Long = 10000
      ' The static counter starts at 10000 and is never reset, so the first call returns 10001,
      ' the next 10002, and so on for the life of the loaded assembly.
      l_PrivateID += 1
      Return l_PrivateID

   End Function

   ''' <summary>
   ''' Order matters: the space before a CRLF is removed first so a soft break does not become two
   ''' spaces, e.g. "a " &amp; vbCrLf &amp; "b" becomes "a b". The final Replace is a single pass
   ''' over non-overlapping pairs, so three or four spaces shrink to two rather than to one.
   ''' </summary>
   Friend Function f_CleanTopicText(ByVal s_Text As String) As String

      ' convert space+CR+LF to LF
      s_Text = s_Text.Replace(" " & vbCrLf, vbLf)
      ' convert CR+LF to LF
      s_Text = s_Text.Replace(vbCrLf, vbLf)
      ' convert LF to a space char
      s_Text = s_Text.Replace(vbLf, " ")
      ' remove leading and trailing spaces, then convert two consecutive spaces to one
      Return s_Text.Trim().Replace(Commons.T_Indent, " ")

   End Function

   ''' <summary>
   ''' Unlike f_CleanTopicText, carriage returns are dropped instead of becoming spaces, only line
   ''' feeds become spaces, and nothing is trimmed: "a" &amp; vbCrLf &amp; "b" gives "a b", while
   ''' "a" &amp; vbCr &amp; "b" gives "ab".
   ''' </summary>
   Friend Function f_FlattenText(ByVal s_Text As String) As String

      ' convert LF to a space char
      Return s_Text.Replace(vbCr, "").Replace(vbLf, " ")

   End Function

   Friend Function f_MessageBox(ByVal s_Message As String, Optional ByVal i_Style As MsgBoxStyle = MsgBoxStyle.Information) As MsgBoxResult

      ' Tokens are expanded before wrapping, so the 80-column wrap measures the final text. The
      ' caption is the short application name resource, and the button the user pressed is
      ' returned.
      Return MsgBox(f_Wrap(f_Format(s_Message), 80), i_Style, My.Resources.T_AppNameShort)

   End Function

   ''' <summary>
   ''' Each optional argument defaults to its own placeholder, so an unsupplied slot leaves "%k%" in
   ''' place: f_Format("%1% of %2%", "3") gives "3 of %2%". Named tokens are replaced before
   ''' numbered ones, so a token such as %n% inside an argument value stays literal, but a later
   ''' placeholder such as %2% inside s_1 is replaced by s_2.
   ''' </summary>
   Friend Function f_Format(ByVal s_Message As String, _
          Optional ByVal s_1 As String = "%1%", Optional ByVal s_2 As String = "%2%", Optional ByVal s_3 As String = "%3%", _
          Optional ByVal s_4 As String = "%4%", Optional ByVal s_5 As String = "%5%", Optional ByVal s_6 As String = "%6%", _
          Optional ByVal s_7 As String = "%7%", Optional ByVal s_8 As String = "%8%", Optional ByVal s_9 As String = "%9%") As String

      ' change %cr% to carriage-return (eg use for SetText message string, to avoid .Ini corruption)
      s_Message = s_Message.Replace(T_CR, vbCr)
      ' change %lf% to line-feed (eg use for SetText message string, to avoid .Ini corruption)
      s_Message = s_Message.Replace(T_LF, vbLf)
      ' substitute %reg% with chr(174)
      s_Message = s_Message.Replace("%reg%", Chr(174))
      ' substitute %tm% with chr(153)
      s_Message = s_Message.Replace("%tm%", Chr(153))
      ' substitute %copy% with chr(169)
      s_Message = s_Message.Replace("%copy%", Chr(169))
      ' substitute %n% with carriage-return
      s_Message = s_Message.Replace("%n%", vbCrLf)
      ' substitute %t with tab
      s_Message = s_Message.Replace("%t%", vbTab)
      ' substitute %appname% with shortname
      s_Message = s_Message.Replace("%appname%", My.Resources.T_AppNameShort)
      ' substitute %progidbase% with public class
      s_Message = s_Message.Replace("%progidbase%", "ResultsManager3")
      ' substitute %appversion%
      s_Message = s_Message.Replace("%appversion%", f_GetAppVersionAsString())
      ' substitute %appbuild%
      s_Message = s_Message.Replace("%appbuild%", f_GetAppBuildAsString())
      ' substitute %hostbase%
      s_Message = s_Message.Replace("%hostbase%", f_GetHostBase())
      ' substitute %hostedition%
      s_Message = s_Message.Replace("%hostedition%", f_GetTargetHostEdition())
      ' substitute %hostversion%
      s_Message = s_Message.Replace("%hostversion%", f_GetRunningHostVersion())
      ' replace %1% with value
      s_Message = s_Message.Replace("%1%", s_1)
      ' replace %2% with value
      s_Message = s_Message.Replace("%2%", s_2)
      ' replace %3% with value
      s_Message = s_Message.Replace("%3%", s_3)
      ' replace %4% with value
      s_Message = s_Message.Replace("%4%", s_4)
      ' replace %5% with value
      s_Message = s_Message.Replace("%5%", s_5)
      ' replace %6% with value
      s_Message = s_Message.Replace("%6%", s_6)
      ' replace %7% with value
      s_Message = s_Message.Replace("%7%", s_7)
      ' replace %8% with value
      s_Message = s_Message.Replace("%8%", s_8)
      ' replace %9% with value
      s_Message = s_Message.Replace("%9%", s_9)

      Return s_Message

   End Function

   ''' <summary>
   ''' Walks the text one line-feed-ended segment at a time. A segment longer than i_Columns is
   ''' broken at the last space inside the window, or hard-broken when there is none, and scanning
   ''' resumes after the new break so the remainder is tested again.
   ''' </summary>
   Friend Function f_Wrap(ByVal s_Text As String, Optional ByVal i_Columns As Integer = 40) As String

      ' text wrapper with sentence awareness
      Dim i_Pos As Integer = 0
      Dim i_End As Integer = 0
      Dim i_Index As Integer = 0

      ' bracket string with linefeeds
      s_Text = s_Text.Replace(vbCrLf, vbLf) & vbLf
      While i_Pos < s_Text.Length
         i_End = s_Text.IndexOf(vbLf, i_Pos)
         If i_End < 0 Then Exit While ' no more linefeeds
         ' Example "aaa bbb ccc" at 5 columns: the segment of 11 characters is too long, the space
         ' at index 3 becomes a break, the next segment "bbb ccc" breaks at index 7, and "ccc"
         ' fits, giving three lines.
         If i_End - i_Pos > i_Columns Then
            ' find first space from right before i_Columns
            i_Index = s_Text.LastIndexOf(" ", i_Pos + i_Columns, i_Columns)
            If i_Index < 0 Then
               ' With no space the break lands after exactly i_Columns characters, so "abcdefgh"
               ' at 3 columns becomes "abc", "def" and "gh".
               i_Index = i_Pos + i_Columns
               ' no space: insert a linefeed without dropping a character
               s_Text = s_Text.Substring(0, i_Index) & vbLf & s_Text.Substring(i_Index)
            Else
               ' replace the space with a linefeed
               s_Text = s_Text.Substring(0, i_Index) & vbLf & s_Text.Substring(i_Index + 1)
            End If
            ' set start to after the linefeed
            i_Pos = i_Index + vbLf.Length
         Else
            ' set start to after the next linefeed
            i_Pos = i_End + vbLf.Length
         End If
      End While
      ' unbracket
      s_Text = s_Text.Substring(0, s_Text.Length - vbLf.Length)
      ' return CRLF convert
      Return s_Text.Replace(vbLf, vbCrLf)

   End Function

   ''' <summary>
   ''' s_PadLeft goes before every line and s_PadRight before every CRLF and at the end, and only
   ''' CRLF counts as a break: f_Pad("a" &amp; vbCrLf &amp; "b", "&gt; ") gives "&gt; a " &amp;
   ''' vbCrLf &amp; "&gt; b ".
   ''' </summary>
   Friend Function f_Pad(ByVal s_Text As String, Optional ByVal s_PadLeft As String = "", Optional ByVal s_PadRight As String = " ") As String

      Return s_PadLeft & s_Text.Replace(vbCrLf, s_PadRight & vbCrLf & s_PadLeft) & _
         s_PadRight

   End Function

   ''' <summary>
   ''' Every occurrence of s_Omit is removed before wrapping, so f_Quote("a&gt;b", "&gt;") gives
   ''' "&lt;ab&gt;".
   ''' </summary>
   Friend Function f_Quote(ByVal s_Text As String, Optional ByVal s_Omit As String = "") As String

      ' enclose in angle brackets
      If s_Omit.Length > 0 Then s_Text = s_Text.Replace(s_Omit, "")
      Return "<" & s_Text & ">"

   End Function

   Friend Function f_Random() As String

      ' The static instance is created on the first call and reused afterwards, so later calls
      ' draw from one sequence. Hex of a non-negative Next value gives one to eight uppercase
      ' digits with no padding.
      Static o_Random As Random
      If o_Random Is Nothing Then o_Random = New Random
      f_Random = Hex(o_Random.Next)

   End Function

   ''' <summary>
   ''' Returns an editable document for the path, or Nothing. b_NeedsClosing is True only when this
   ''' call opened the file itself. Callers pass the same flag to f_ReleaseDocument, so a map the
   ''' user already had open is neither saved nor closed by the release.
   ''' </summary>
   Friend Function f_AcquireMMDocument(ByVal s_DocumentPath As String, ByRef b_NeedsClosing As Boolean) As Document

      ' Object to return
      Dim m_Document As Document = Nothing
      b_NeedsClosing = False

      Try
         ' Is this map already open?
         For Each m_Map As Document In ConnectFunctions.m_MindManager.Documents(True)
            ' The full path is compared ignoring case, so a path differing only in letter case
            ' matches an open map.
            If String.Compare(m_Map.FullName, s_DocumentPath, True) = 0 Then
               m_Document = m_Map
               Exit For
            End If
         Next
         ' Only an existing file is opened. A missing file with no open match returns Nothing
         ' without any message.
         If m_Document Is Nothing AndAlso File.Exists(s_DocumentPath) Then
            ' Must open a copy of the document with Read/write access
            m_Document = ConnectFunctions.m_MindManager.Documents(True).Open(s_DocumentPath, "", False)
            b_NeedsClosing = True
         End If
         ' A map the user already had open that is not editable is dropped from the result but
         ' left open, because b_NeedsClosing is still False for it.
         If m_Document IsNot Nothing AndAlso Not m_Document.IsEditable Then
            ' Don't allow it to be used (e.g. Central node is read only)
            If b_NeedsClosing Then
               m_Document.Close()
               b_NeedsClosing = False
            End If
            m_Document = Nothing
         End If

      Catch ex As Exception
         ' Any exception is reported to the user through p_HandleError and the function then
         ' returns Nothing.
         p_HandleError(String.Format("In Commons.f_AquireMMDocument({0})", s_DocumentPath), "Exception", ex)
         m_Document = Nothing

      End Try

      Return m_Document

   End Function

   ''' <summary>
   ''' Saves and closes only when b_NeedsClosing is set; otherwise it does nothing and returns True.
   ''' False means save or close threw and was reported, and if Save threw, Close was never called.
   ''' </summary>
   Friend Function f_ReleaseDocument(ByVal m_Document As Document, ByRef b_NeedsClosing As Boolean) As Boolean

      Dim b_Rtn As Boolean = True
      If b_NeedsClosing Then
         Try
            m_Document.Save()
            m_Document.Close()
         Catch ex As Exception
            p_HandleError(String.Format("In Commons.f_ReleaseDocument()"), "Exception", ex)
            b_Rtn = False
         End Try
      End If
      Return b_Rtn

   End Function

   ''' <summary>
   ''' Only valid maps, map templates and map parts return True; every other document type returns
   ''' False. m_Document must not be Nothing, since IsValid is read from it.
   ''' </summary>
   Friend Function f_IsDocumentValid(ByVal m_Document As Document) As Boolean

      f_IsDocumentValid = False
      If m_Document.IsValid Then
         Select Case m_Document.Type
            Case MmDocumentType.mmDocumentTypeMap, MmDocumentType.mmDocumentTypeMapTemplate, MmDocumentType.mmDocumentTypeMapPart
               f_IsDocumentValid = True
         End Select
      End If

   End Function

   ''' <summary>
   ''' Document settings are attributes under one fixed namespace on the document. Any exception
   ''' while checking gives False rather than propagating, so the readers below fall back to their
   ''' defaults.
   ''' </summary>
   Friend Function f_HasDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String) As Boolean

      f_HasDocSetting = False
      Try
         If m_Document.HasAttributesNamespace("http://www.peldelix.com/resultsmanager/3") AndAlso m_Document("http://www.peldelix.com/resultsmanager/3").HasAttribute(s_Attribute) Then
            f_HasDocSetting = True
         End If
      Catch
         f_HasDocSetting = False
      End Try

   End Function

   ''' <summary>
   ''' XmlConvert.ToBoolean accepts "true", "false", "1" and "0". Any other text throws, is caught
   ''' and yields b_Default, as does an absent attribute.
   ''' </summary>
   Friend Function f_ReadDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String, ByVal b_Default As Boolean) As Boolean

      Try
         f_ReadDocSetting = b_Default
         If f_HasDocSetting(m_Document, s_Attribute) Then
            f_ReadDocSetting = XmlConvert.ToBoolean(m_Document("http://www.peldelix.com/resultsmanager/3").GetAttributeValue(s_Attribute).Trim)
         End If
      Catch
         f_ReadDocSetting = b_Default
      End Try

   End Function

   ''' <summary>
   ''' Parsed with Single.TryParse in the current culture, which matches the culture-dependent
   ''' ToString used by the Single writer. Unparsable text yields i_Default.
   ''' </summary>
   Friend Function f_ReadDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String, ByVal i_Default As Single) As Single

      Try
         f_ReadDocSetting = i_Default
         If f_HasDocSetting(m_Document, s_Attribute) Then
            Dim s_Value As String = m_Document("http://www.peldelix.com/resultsmanager/3").GetAttributeValue(s_Attribute).Trim
            Dim i_Value As Single = 0.0
            If Single.TryParse(s_Value, i_Value) Then
               f_ReadDocSetting = i_Value
            End If
         End If
      Catch
         f_ReadDocSetting = i_Default
      End Try

   End Function

   ''' <summary>
   ''' Same pattern for integers: a stored "12 " trims to 12, while "12.5" fails TryParse and
   ''' returns i_Default.
   ''' </summary>
   Friend Function f_ReadDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String, ByVal i_Default As Integer) As Integer

      Try
         f_ReadDocSetting = i_Default
         If f_HasDocSetting(m_Document, s_Attribute) Then
            Dim s_Value As String = m_Document("http://www.peldelix.com/resultsmanager/3").GetAttributeValue(s_Attribute).Trim
            Dim i_Value As Integer = 0
            If Integer.TryParse(s_Value, i_Value) Then
               f_ReadDocSetting = i_Value
            End If
         End If
      Catch
         f_ReadDocSetting = i_Default
      End Try

   End Function

   ''' <summary>
   ''' With b_ForceWrite False, an existing attribute is rewritten only when its value differs, and
   ''' a missing one is created only when the value differs from the default. Example: value False,
   ''' default False and no attribute means nothing is written, and a later read still returns False
   ''' through the default.
   ''' </summary>
   Friend Sub p_WriteDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String, ByVal b_Value As Boolean, ByVal b_DefaultValue As Boolean, ByVal b_ForceWrite As Boolean)

      If Not b_ForceWrite Then ' Check if the attribute is missing or different
         If f_HasDocSetting(m_Document, s_Attribute) Then
            b_ForceWrite = (b_Value <> f_ReadDocSetting(m_Document, s_Attribute, b_DefaultValue))
         ElseIf b_Value <> b_DefaultValue Then
            b_ForceWrite = True
         End If
      End If
      ' Topic events are suspended around the write, with the earlier state carried in
      ' b_OldStateTopicEvents. Because errors from the write are swallowed, the restore runs after
      ' every write attempt.
      If b_ForceWrite Then
         Dim b_OldStateTopicEvents As Boolean
         p_SuspendTopicEvents(b_OldStateTopicEvents)
         Try
            m_Document("http://www.peldelix.com/resultsmanager/3").SetAttributeValue(s_Attribute, XmlConvert.ToString(b_Value))
         Catch
         End Try
         p_RestoreTopicEvents(b_OldStateTopicEvents)
      End If

   End Sub

   ''' <summary>
   ''' The comparison reads the stored value back through f_ReadDocSetting, so stored text that
   ''' fails to parse counts as the default. The value is stored as i_Value.ToString in the current
   ''' culture.
   ''' </summary>
   Friend Sub p_WriteDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String, ByVal i_Value As Single, ByVal i_DefaultValue As Single, ByVal b_ForceWrite As Boolean)

      If Not b_ForceWrite Then ' Check if the attribute is missing or different
         If f_HasDocSetting(m_Document, s_Attribute) Then
            b_ForceWrite = (i_Value <> f_ReadDocSetting(m_Document, s_Attribute, i_DefaultValue))
         ElseIf i_Value <> i_DefaultValue Then
            b_ForceWrite = True
         End If
      End If
      If b_ForceWrite Then
         Dim b_OldStateTopicEvents As Boolean
         p_SuspendTopicEvents(b_OldStateTopicEvents)
         Try
            m_Document("http://www.peldelix.com/resultsmanager/3").SetAttributeValue(s_Attribute, i_Value.ToString)
         Catch
         End Try
         p_RestoreTopicEvents(b_OldStateTopicEvents)
      End If

   End Sub

   ''' <summary>
   ''' Same write-only-when-different rule for integers. The value is stored as its decimal ToString
   ''' text, which the Integer reader parses back.
   ''' </summary>
   Friend Sub p_WriteDocSetting(ByVal m_Document As Document, ByVal s_Attribute As String, ByVal i_Value As Integer, ByVal i_DefaultValue As Integer, ByVal b_ForceWrite As Boolean)

      If Not b_ForceWrite Then ' Check if the attribute is missing or different
         If f_HasDocSetting(m_Document, s_Attribute) Then
            b_ForceWrite = (i_Value <> f_ReadDocSetting(m_Document, s_Attribute, i_DefaultValue))
         ElseIf i_Value <> i_DefaultValue Then
            b_ForceWrite = True
         End If
      End If
      If b_ForceWrite Then
         Dim b_OldStateTopicEvents As Boolean
         p_SuspendTopicEvents(b_OldStateTopicEvents)
         Try
            m_Document("http://www.peldelix.com/resultsmanager/3").SetAttributeValue(s_Attribute, i_Value.ToString)
         Catch
         End Try
         p_RestoreTopicEvents(b_OldStateTopicEvents)
      End If

   End Sub

   ''' <summary>
   ''' Returns Nothing for Nothing input or when the cast to DocumentObject fails, so callers test
   ''' the result instead of catching an exception.
   ''' </summary>
   Friend Function f_ObjectToDocumentObject(ByVal o_Object As Object) As DocumentObject

      f_ObjectToDocumentObject = Nothing
      Try
         If o_Object IsNot Nothing Then f_ObjectToDocumentObject = CType(o_Object, DocumentObject)
      Catch
         f_ObjectToDocumentObject = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Same approach for Document: Nothing comes back for Nothing input or when the object cannot be
   ''' cast.
   ''' </summary>
   Friend Function f_ObjectToDocument(ByRef o_Object As Object) As Document

      ' Object to return
      f_ObjectToDocument = Nothing
      If o_Object IsNot Nothing Then
         ' Concrete class test needed
         Try
            If (o_Object Is Nothing) = False Then f_ObjectToDocument = CType(o_Object, Document)
         Catch
            f_ObjectToDocument = Nothing
         End Try
      End If

   End Function

   ''' <summary>
   ''' The folder is computed once from the assembly's CodeBase URI and cached in a static. It is
   ''' unescaped first, so "%20" becomes a space, and it always ends with a directory separator,
   ''' which p_ShellExecute needs when it appends a file name.
   ''' </summary>
   Friend Function f_GetAssemblyPath() As String

      Static s_AssemblyPath As String = ""

      If s_AssemblyPath.Length = 0 Then
         Dim o_Path As New Uri(Assembly.GetExecutingAssembly.CodeBase)
         s_AssemblyPath = Path.GetDirectoryName(Uri.UnescapeDataString(o_Path.AbsolutePath)) & Path.DirectorySeparatorChar
      End If
      Return s_AssemblyPath

   End Function

   Friend Function f_GetWinVersion() As String

      ' e.g. "Microsoft Windows NT 10.0.10586.0"
      Return Environment.OSVersion.VersionString

   End Function

   ''' <summary>
   ''' The assembly folder is tested before the application data folder, so a copy beside the
   ''' assembly wins. When nothing is found, s_Path is still left set to the last folder tried, so
   ''' callers must act only on a True result.
   ''' </summary>
   Friend Function f_FindFile(ByRef s_Path As String, ByVal s_File As String) As Boolean

      ' search for file in app's expected places; if found, return true and set s_Path
      Dim s_AppPath As String = Commons.f_GetAssemblyPath()
      Dim s_AppDataPath As String = ConnectFunctions.o_G.AppDataFolder
      Dim a_OuterDirs() As String = {s_AppPath, s_AppDataPath}
      Dim a_InnerDirs() As String = {""}
      Dim b_FoundFile As Boolean = False
      For Each s_OuterDir As String In a_OuterDirs
         For Each s_InnerDir As String In a_InnerDirs
            ' Each outer folder is combined with each inner subfolder. With only "" listed, just
            ' the folder itself is tested. The folder ends in a separator, as p_ShellExecute and
            ' p_OpenCHM append the file name to it.
            s_Path = Path.Combine(s_OuterDir, s_InnerDir).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            b_FoundFile = File.Exists(Path.Combine(s_Path, s_File))
            If b_FoundFile Then Exit For
         Next
         If b_FoundFile Then Exit For
      Next
      Return b_FoundFile

   End Function

   ''' <summary>
   ''' FileName is s_Path &amp; s_File with no separator added, so s_Path must already end in one,
   ''' as f_FindFile and f_GetAssemblyPath supply. UseShellExecute lets the platform choose the
   ''' handler for a document.
   ''' </summary>
   Friend Sub p_ShellExecute(ByVal s_Path As String, ByVal s_File As String, _
    Optional ByVal s_Arguments As String = "", Optional ByVal s_Verb As String = "")

      Dim s_Available As String
      Dim s_Verbs As String = ""
      Dim b_Okay As Boolean = False

      ' get process object
      Dim o_Process As New System.Diagnostics.Process
      ' assemble path
      o_Process.StartInfo.FileName = s_Path & s_File
      ' pass shell execute handle for platform to decide how to open the file
      o_Process.StartInfo.UseShellExecute = True
      ' Do NOT redirect output of the application, as we do not need it.
      o_Process.StartInfo.RedirectStandardOutput = False
      ' if any arguments, set them
      If s_Arguments.Length > 0 Then o_Process.StartInfo.Arguments = s_Arguments
      ' if this is an option
      If s_Verb.Length > 0 Then
         ' A requested verb is matched ignoring case against the verbs the platform lists for this
         ' file. With no match, Verb stays unset and the default action runs.
         For Each s_Available In o_Process.StartInfo.Verbs
            s_Verbs &= s_Available & ", "
            If s_Verb.ToUpper = s_Available.ToUpper Then
               ' verb is supported on this platform
               b_Okay = True
               o_Process.StartInfo.Verb = s_Available
               Exit For
            End If
         Next
      End If
      ' After the 250 ms pause the Process object is disposed, which releases the local handle and
      ' does not stop the program that was started.
      o_Process.Start()
      Threading.Thread.Sleep(250) ' let it start
      o_Process.Dispose()
      o_Process = Nothing

   End Sub

   ''' <summary>
   ''' Starts the help viewer with an optional -mapid page and the quoted file path. Page "42", path
   ''' "C:\Help\" and file "app.chm" give the arguments -mapid 42 "C:\Help\app.chm". Without a page,
   ''' the leading space is trimmed away.
   ''' </summary>
   Friend Sub p_OpenCHM(ByVal s_Path As String, ByVal s_File As String, Optional ByVal s_PageID As String = "")

      Dim s_Arguments As String = ""

      ' assemble argument(s) string short style
      ' hh.exe [-mapid %1%] "s_Path+s_File"
      Dim T_FormatArgFileName As String = " ""%1%"""
      Dim T_FormatArgMapID As String = " -mapid %1%"

      ' get process object
      Dim o_Process As New System.Diagnostics.Process
      ' assemble path
      With o_Process.StartInfo
         .FileName = T_ChmApp
         .UseShellExecute = True
         ' Do NOT redirect output of the application, as we do not need it.
         .RedirectStandardOutput = False
      End With

      If s_PageID.Length > 0 Then ' add pageid
         s_Arguments &= f_Format(T_FormatArgMapID, s_PageID)
      End If
      ' The path is passed as an argument to f_Format rather than as its template, so text such as
      ' %n% in a folder name is inserted unchanged.
      s_Arguments &= f_Format(T_FormatArgFileName, (s_Path & s_File))
      ' set the arguments
      o_Process.StartInfo.Arguments = s_Arguments.Trim

      o_Process.Start()
      Threading.Thread.Sleep(250) ' let it start
      o_Process.Dispose()

   End Sub

   ''' <summary>
   ''' The separator only goes between items and never comes first, and nothing changes when
   ''' b_Enable is False. Appending "a" and then "b" to "" with ", " gives "a, b".
   ''' </summary>
   Friend Sub p_Append(ByRef s_Text As String, ByVal s_Separator As String, ByVal s_Suffix As String, Optional ByVal b_Enable As Boolean = True)

      If b_Enable Then
         If s_Text.Length = 0 Then
            s_Text &= s_Suffix ' no leading separator
         Else
            s_Text &= s_Separator & s_Suffix ' with leading separator
         End If
      End If

   End Sub

   ''' <summary>
   ''' Same rule as p_Append, but it returns a new string and leaves the caller's variable
   ''' unchanged.
   ''' </summary>
   Friend Function f_Append(ByVal s_Text As String, ByVal s_Separator As String, ByVal s_Suffix As String) As String

      If s_Text.Length = 0 Then
         f_Append = s_Text & s_Suffix ' no leading separator
      Else
         f_Append = s_Text & s_Separator & s_Suffix ' with leading separator
      End If

   End Function

   ''' <summary>
   ''' Lines are joined with CRLF. An empty s_Suffix still adds a line break when s_Text is not
   ''' empty.
   ''' </summary>
   Friend Sub p_AppendLine(ByRef s_Text As String, ByVal s_Suffix As String)

      If s_Text.Length > 0 Then s_Text &= vbCrLf
      s_Text &= s_Suffix

   End Sub

   ''' <summary>
   ''' Without b_Prefix the text after the first underscore is kept, so "HF_zformat" gives "zformat"
   ''' and a name with no underscore is returned unchanged. With b_Prefix, a name without an
   ''' underscore, or with one only at index 0, gives "".
   ''' </summary>
   Friend Function f_CleanEnumName(ByVal s_EnumName As String, Optional ByVal b_Prefix As Boolean = False) As String

      ' "HF_zformat" ==> "HF_"
      Dim i_Index As Integer = s_EnumName.IndexOf("_")
      If b_Prefix Then ' truncate after underscore
         If i_Index > 0 Then
            s_EnumName = s_EnumName.Substring(0, i_Index + 1)
         Else
            s_EnumName = ""
         End If
      Else
         If i_Index >= 0 Then ' trim underscore
            s_EnumName = s_EnumName.Substring(i_Index + 1)
         End If
      End If
      Return s_EnumName

   End Function

   ''' <summary>
   ''' Returns i_Chars spaces, and zero or a negative count gives "".
   ''' </summary>
   Friend Function f_Space(ByVal i_Chars As Integer) As String

      f_Space = ""
      While i_Chars > 0
         f_Space &= " "
         i_Chars -= 1
      End While

   End Function

   ''' <summary>
   ''' Three spaces go before the first line and after every CRLF. When the text ends with a CRLF,
   ''' TrimEnd removes the dangling indent together with the CRLF and any other trailing whitespace,
   ''' so "a" &amp; vbCrLf gives "   a".
   ''' </summary>
   Friend Function f_Indent(ByVal s_Text As String) As String

      s_Text = s_Text.Replace(vbCrLf, vbCrLf & "   ")
      If s_Text.EndsWith("   ") Then s_Text = s_Text.TrimEnd()
      Return "   " & s_Text

   End Function

   ''' <summary>
   ''' Opens the options key under HKCU for read and write, creating it when absent. An empty name
   ''' uses the resource key name after f_Format expands its tokens. Each call returns a new key
   ''' object that the caller closes.
   ''' </summary>
   Friend Function f_OpenOptionsRegKey(Optional ByVal s_Keyname As String = "") As Microsoft.Win32.RegistryKey

      If s_Keyname.Length = 0 Then s_Keyname = f_Format(My.Resources.T_RegKeyOptions)

      f_OpenOptionsRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(s_Keyname, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)

      ' create the key if it does not exist yet
      If f_OpenOptionsRegKey Is Nothing Then
         f_OpenOptionsRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(s_Keyname, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
      End If

   End Function

   Friend Function f_ReadBooleanOption(ByVal s_ValueName As String, ByVal b_Default As Boolean, _
    Optional ByVal s_Keyname As String = "") As Boolean

      ' set default
      f_ReadBooleanOption = b_Default
      ' read
      Dim o_Key As Microsoft.Win32.RegistryKey = f_OpenOptionsRegKey(s_Keyname)
      If o_Key IsNot Nothing Then
         ' The value is stored as a number, and any nonzero value means True. A missing value
         ' falls back to 1 or 0 taken from b_Default.
         f_ReadBooleanOption = CInt(o_Key.GetValue(s_ValueName, IIf(b_Default, 1, 0))) <> 0
         ' close key
         o_Key.Close()
         o_Key = Nothing
      End If

   End Function

   Friend Sub p_WriteBooleanOption(ByVal s_ValueName As String, ByVal b_Value As Boolean, _
    Optional ByVal s_Keyname As String = "")

      ' write
      Try
         Dim o_Key As Microsoft.Win32.RegistryKey = f_OpenOptionsRegKey(s_Keyname)
         ' Stored as a DWord of 1 or 0, which matches the nonzero test in f_ReadBooleanOption.
         ' Failures are reported through p_HandleError rather than thrown.
         o_Key.SetValue(s_ValueName, IIf(b_Value, 1, 0), Microsoft.Win32.RegistryValueKind.DWord)
         o_Key.Close()
      Catch ex As Exception
         p_HandleError("While reading HKCU", s_ValueName, ex)
      End Try

   End Sub

   Friend Function f_ReadIntegerOption(ByVal s_ValueName As String, ByVal i_Min As Integer, ByVal i_Max As Integer, ByVal i_Default As Integer, _
    Optional ByVal s_Keyname As String = "") As Integer

      ' set default
      f_ReadIntegerOption = i_Default
      ' read
      Dim o_Key As Microsoft.Win32.RegistryKey = f_OpenOptionsRegKey(s_Keyname)
      If o_Key IsNot Nothing Then
         ' A missing value returns i_Default, and the result is then clamped through
         ' f_ApplyLimits: with min 1 and max 10, a stored 25 reads as 10. Passing i_Min greater
         ' than i_Max turns the clamping off.
         f_ReadIntegerOption = CInt(o_Key.GetValue(s_ValueName, i_Default))
         ' apply limits
         If i_Max >= i_Min Then f_ReadIntegerOption = CInt(f_ApplyLimits(f_ReadIntegerOption, i_Min, i_Max))
         ' close key
         o_Key.Close()
         o_Key = Nothing
      End If

   End Function

   Friend Sub p_WriteIntegerOption(ByVal s_ValueName As String, ByVal i_Value As Integer, _
    Optional ByVal s_Keyname As String = "")

      ' write
      Try
         Dim o_Key As Microsoft.Win32.RegistryKey = f_OpenOptionsRegKey(s_Keyname)
         ' Stored as a DWord, the form f_ReadIntegerOption reads back.
         o_Key.SetValue(s_ValueName, i_Value, Microsoft.Win32.RegistryValueKind.DWord)
         o_Key.Close()
      Catch ex As Exception
         p_HandleError("While writing HKCU", s_ValueName, ex)
      End Try

   End Sub

   Friend Function f_ReadStringOption(ByVal s_ValueName As String, ByVal s_Default As String, _
    Optional ByVal s_Keyname As String = "") As String

      ' set default
      f_ReadStringOption = s_Default
      ' read
      Dim o_Key As Microsoft.Win32.RegistryKey = f_OpenOptionsRegKey(s_Keyname)
      If o_Key IsNot Nothing Then
         ' A missing value returns s_Default, and a value of another kind is converted with CStr.
         f_ReadStringOption = CStr(o_Key.GetValue(s_ValueName, s_Default))
         ' close key
         o_Key.Close()
         o_Key = Nothing
      End If

   End Function

   Friend Sub p_WriteStringOption(ByVal s_ValueName As String, ByVal s_Value As String, _
    Optional ByVal s_Keyname As String = "")

      ' write
      Try
         Dim o_Key As Microsoft.Win32.RegistryKey = f_OpenOptionsRegKey(s_Keyname)
         ' Stored as a plain string value, the form f_ReadStringOption reads back.
         o_Key.SetValue(s_ValueName, s_Value, Microsoft.Win32.RegistryValueKind.String)
         o_Key.Close()
      Catch ex As Exception
         p_HandleError("While writing HKCU", s_ValueName, ex)
      End Try

   End Sub

   ''' <summary>
   ''' Clips the value into [k_Min, k_Max]; when k_Min is greater than k_Max the range counts as
   ''' unset and the value passes through. So (15, 0, 10) gives 10, while (15, 10, 0) gives 15.
   ''' </summary>
   Friend Function f_ApplyLimits(ByVal k_Value As Double, ByVal k_Min As Double, ByVal k_Max As Double) As Double

      If k_Min > k_Max Then ' just pass value out
         Return k_Value
      End If
      If k_Value < k_Min Then ' clip
         Return k_Min
      End If
      If k_Value > k_Max Then  ' clip
         Return k_Max
      End If
      Return k_Value

   End Function

   ''' <summary>
   ''' Returns the larger value. On a tie i_1 is returned, which equals i_2.
   ''' </summary>
   Friend Function f_HigherOf(ByVal i_1 As Integer, ByVal i_2 As Integer) As Integer

      f_HigherOf = i_1
      If i_1 < i_2 Then f_HigherOf = i_2

   End Function

   ''' <summary>
   ''' XOR-scrambles the text with T_Scramble and then writes each character as two hex digits, so
   ''' the output is twice as long as the input. f_Unserialise undoes both steps in reverse order,
   ''' relying on a second XOR with the same key restoring the text.
   ''' </summary>
   Friend Function f_Serialise(ByVal s_In As String) As String

      Return Commons.f_StringToHex(f_Scramble(s_In, T_Scramble))

   End Function

   Friend Function f_Unserialise(ByVal s_In As String) As String

      Return f_Scramble(f_StringFromHex(s_In), T_Scramble)

   End Function

   ''' <summary>
   ''' With i_Digits set, Right over a zero-padded string pads short values and keeps only the low
   ''' digits of long ones: f_Hex(10, 4) gives "000A", and f_Hex(&amp;H1234, 2) gives "34".
   ''' </summary>
   Friend Function f_Hex(ByVal i_Value As Integer, Optional ByVal i_Digits As Integer = 0) As String

      'USAGE: f_Hex(i_Value, [i_Digits = 0]) As String
      If i_Digits = 0 Then
         f_Hex = Hex(i_Value)
      Else
         f_Hex = Right(StrDup(i_Digits, "0") & Hex(i_Value), i_Digits)
      End If
      f_Hex = f_Hex.ToUpper

   End Function

   ''' <summary>
   ''' Each character's Asc code becomes exactly two hex digits, joined by s_Sep, so "AB" with ":"
   ''' gives "41:42". A code above FF keeps only its low two digits.
   ''' </summary>
   Friend Function f_StringToHex(ByVal s_In As String, Optional ByVal s_Sep As String = "") As String

      'USAGE: f_StringToHex(s_In, [s_Sep = ""]) As String
      Dim i_Char As Integer
      f_StringToHex = ""
      For i_Char = 1 To s_In.Length
         If f_StringToHex.Length > 0 Then f_StringToHex &= s_Sep
         f_StringToHex &= f_Hex(Asc(s_In.Substring(i_Char - 1, 1)), 2)
      Next

   End Function

   ''' <summary>
   ''' Reads two hex digits per character. An odd length or any non-hex pair throws inside the loop,
   ''' and the whole result is then replaced by a fixed error text instead of partial output.
   ''' </summary>
   Friend Function f_StringFromHex(ByVal s_In As String) As String

      'USAGE: f_StringFromHex(s_In) As String
      Dim i_Char As Integer
      f_StringFromHex = ""
      Try
         For i_Char = 1 To s_In.Length Step 2
            f_StringFromHex &= Chr(Convert.ToInt16(s_In.Substring((i_Char - 1), 2), 16)).ToString
         Next
      Catch ex As Exception
         f_StringFromHex = "f_StringFromHex conversion error"
      End Try

   End Function

   ''' <summary>
   ''' An empty string returns False; otherwise every character must be 0 to 9 or a to f, in either
   ''' case.
   ''' </summary>
   Friend Function f_StringIsHex(ByVal s_In As String) As Boolean

      ' eg "20202000000000000000FFFF"
      If s_In.Length = 0 Then
         Return False
      End If
      f_StringIsHex = True
      For Each c_In As Char In s_In
         If Not f_CharIsHex(c_In) Then
            f_StringIsHex = False
            Exit For
         End If
      Next

   End Function

   Friend Function f_CharIsHex(ByVal c_In As Char) As Boolean

      ' Lowercasing first lets "A" to "F" match. And binds tighter than Or in VB, so the test
      ' reads as codes 48 to 57 or 97 to 102, which are "0" to "9" and "a" to "f".
      Dim i_In As Integer = Asc(Char.ToLower(c_In))
      ' digit or [a-f]
      Return (i_In >= 48) And (i_In <= 57) Or (i_In >= 97) And (i_In <= 102)

   End Function

   ''' <summary>
   ''' Produces a short hex digest. The key starts at 319 plus 29 per character, and each
   ''' character's code is added once weighted by its 1-based position and again weighted by 7 times
   ''' the number of characters after it. For "A" (code 65) this gives 319 + 29 + 65 = 413, which is
   ''' "19D" in hex.
   ''' </summary>
   Friend Function f_Hash(ByVal s_Source As String) As String

      'USAGE: f_Hash(s_Source) As String
      Dim i_Char As Integer
      Dim i_Ascii As Integer
      Dim l_Key As Long = 319

      l_Key += s_Source.Length * 29

      Try
         For i_Char = 1 To s_Source.Length
            i_Ascii = Asc(s_Source.Substring(i_Char - 1, 1))
            l_Key += i_Char * i_Ascii
            l_Key += ((s_Source.Length - i_Char) * 7) * i_Ascii
         Next
      Catch
      End Try

      ' The split point uses CInt, which rounds halves to even. "19D" has length 3, so 1.5 rounds
      ' to 2: "19" goes through f_PlugBoard, Hex(9) = "9" follows, and then the reversed "D". A
      ' length of 5 also splits after 2, since 2.5 rounds to 2.
      f_Hash = Hex(l_Key).ToUpper

      'Introduce plug and reverse and swap:
      i_Char = Int(CInt(f_Hash.Length / 2))
      Return ( _
       f_PlugBoard(f_Hash.Substring(0, i_Char)) & _
       Hex(f_Hash.Length * 3) & _
       StrReverse(f_Hash.Substring(i_Char, (f_Hash.Length - i_Char))) _
       )

   End Function

   ''' <summary>
   ''' Each character is XORed with the next key character, and the key index wraps, so with a
   ''' 3-character key input positions 0, 1, 2 and 3 use key characters 0, 1, 2 and 0. Empty input
   ''' or an empty key returns the input unchanged, and scrambling twice with the same key restores
   ''' the original.
   ''' </summary>
   Friend Function f_Scramble(ByVal s_In As String, ByVal s_Pass As String) As String

      Dim i_Char As Integer
      Dim i_Pass As Integer

      f_Scramble = s_In
      If s_In.Length > 0 And s_Pass.Length > 0 Then
         f_Scramble = ""
         i_Pass = 0
         For i_Char = 0 To s_In.Length - 1
            f_Scramble &= Chr(Asc(s_In.Substring(i_Char, 1)) Xor Asc(s_Pass.Substring(i_Pass, 1)))
            i_Pass += 1
            If i_Pass > s_Pass.Length - 1 Then i_Pass = 0
         Next
      End If

   End Function

   ''' <summary>
   ''' Uppercases the input and replaces each hex digit with the T_PlugBoard character at that
   ''' index. Non-hex characters fail the conversion and are copied through unchanged, and then the
   ''' whole result is reversed.
   ''' </summary>
   Friend Function f_PlugBoard(ByVal s_Input As String) As String

      Dim i_Char As Integer
      Dim s_Char As String = ""
      Dim s_Output As String = ""

      s_Input = s_Input.ToUpper
      For i_Char = 0 To s_Input.Length - 1
         s_Char = s_Input.Substring(i_Char, 1)
         Try
            s_Output &= T_PlugBoard.Substring(Convert.ToInt32(s_Char, 16), 1)
         Catch
            s_Output &= s_Char
         End Try
      Next
      Return StrReverse(s_Output)

   End Function

   ''' <summary>
   ''' Does nothing unless the ShowToolTips option is on, which leaves any earlier tooltip in place.
   ''' Text before the first line feed becomes the tip and text after it the title. ToolTipTitle
   ''' belongs to the ToolTip component, so the last call sets the title for all controls sharing
   ''' that component.
   ''' </summary>
   Friend Sub p_SetToolTip(ByVal o_Tip As System.Windows.Forms.ToolTip, ByVal o_Control As System.Windows.Forms.Control, ByVal s_Text As String)

      If ConnectFunctions.o_G.Options.ShowToolTips Then
         o_Tip.SetToolTip(o_Control, f_ToolTipText(s_Text))
         o_Tip.ToolTipTitle = f_ToolTipText(s_Text, True) ' flag title
         o_Tip.AutoPopDelay = 20000 ' pop-down time in millisec
         o_Tip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info ' Icon displayed in the ToolTipTitle
      End If

   End Sub

   ''' <summary>
   ''' The text is split on a literal line feed before f_Format runs, so a %lf% token does not split
   ''' it. Without a line feed the title is "". Both parts are wrapped at 60 columns.
   ''' </summary>
   Friend Function f_ToolTipText(ByVal s_Tip As String, Optional ByVal b_GetTitle As Boolean = False) As String

      Dim i_Pos As Integer = s_Tip.IndexOf(vbLf)
      If b_GetTitle Then
         If i_Pos >= 0 Then
            s_Tip = s_Tip.Substring(i_Pos + vbLf.Length)
         Else
            s_Tip = ""
         End If
      Else
         If i_Pos >= 0 Then
            s_Tip = s_Tip.Substring(0, i_Pos)
         End If
      End If
      Return f_Wrap(f_Format(s_Tip), 60)

   End Function

   ''' <summary>
   ''' In map view the topic is unfiltered, focused and then selected; outline view goes through
   ''' f_SnapTopicIntoView. Any other view mode, or any exception, returns False.
   ''' </summary>
   Friend Function f_FocusOnTopic(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean

      ' Unfilter to available parent before bringing into focus
      f_FocusOnTopic = False
      Try
         Select Case m_Topic.Document.ActiveViewMode
            Case MmViewMode.mmViewModeMapView
               p_UnFilterTopic(m_Topic)
               m_Topic.Focus()
               m_Topic.SelectOnly()
               f_FocusOnTopic = True
            Case MmViewMode.mmViewModeOutlineView
               If f_SnapTopicIntoView(m_Topic) Then
                  m_Topic.SelectOnly()
                  f_FocusOnTopic = True
               End If
         End Select
      Catch
         f_FocusOnTopic = False
      End Try

   End Function

   ''' <summary>
   ''' In map view, success means SnapIntoView and SelectOnly both ran; if either throws, a second
   ''' attempt only selects. Outline view unfilters and expands collapsed ancestors through
   ''' f_SnapIntoView. Other view modes return False, and exceptions outside the map-view tries are
   ''' not caught here.
   ''' </summary>
   Friend Function f_SnapTopicIntoView(ByVal m_Topic As Mindjet.MindManager.Interop.Topic) As Boolean

      f_SnapTopicIntoView = False
      Select Case m_Topic.Document.ActiveViewMode
         Case MmViewMode.mmViewModeMapView
            p_UnFilterTopic(m_Topic)
            ' map view
            Try
               m_Topic.SnapIntoView()
               m_Topic.SelectOnly()
               f_SnapTopicIntoView = True
            Catch
               f_SnapTopicIntoView = False
            End Try
            If Not f_SnapTopicIntoView Then
               ' try again (sometimes first attempt fails)
               Try
                  m_Topic.SelectOnly()
                  f_SnapTopicIntoView = True
               Catch
                  f_SnapTopicIntoView = False
               End Try
            End If
         Case MmViewMode.mmViewModeOutlineView
            p_UnFilterTopic(m_Topic)
            f_SnapTopicIntoView = f_SnapIntoView(m_Topic)
      End Select

   End Function

   ''' <summary>
   ''' Collects ancestors from the direct parent upward, stopping at the first main topic or at a
   ''' topic without a parent. It then expands the collapsed ones from the outermost down, so each
   ''' parent is open before its children. A failure on one ancestor makes the result False but the
   ''' loop goes on, and a main topic passed in collects nothing and returns True.
   ''' </summary>
   Friend Function f_SnapIntoView(ByVal m_Topic As Topic) As Boolean

      ' expand collapsed parent topics from the top down
      Dim a_ParentTopics() As Topic = {}
      Dim i_Index As Integer = 0
      f_SnapIntoView = True
      Do Until m_Topic.IsMainTopic
         If Not f_HasParentTopic(m_Topic) Then Exit Do ' cut short
         m_Topic = f_GetParentTopic(m_Topic)
         ' ReDim Preserve grows the array by one slot per ancestor, so index 0 holds the direct
         ' parent and the highest index the outermost ancestor.
         ReDim Preserve a_ParentTopics(i_Index)
         a_ParentTopics(i_Index) = m_Topic
         i_Index += 1
      Loop

      For i_Index = i_Index - 1 To 0 Step -1
         Try
            If a_ParentTopics(i_Index).Collapsed Then a_ParentTopics(i_Index).SetLevelOfDetail(1)
         Catch
            f_SnapIntoView = False
         End Try
         a_ParentTopics(i_Index) = Nothing
      Next
      a_ParentTopics = Nothing

   End Function

   ''' <summary>
   ''' Runs only when the topic itself is filtered. It then clears Filtered on the topic and on
   ''' every ancestor up to, but not including, the first topic without a parent, whether or not
   ''' each ancestor was filtered.
   ''' </summary>
   Friend Sub p_UnFilterTopic(ByVal m_Topic As Topic)

      ' unfilter up the chain from cited
      If m_Topic.Filtered Then
         While f_HasParentTopic(m_Topic)
            m_Topic.Filtered = False
            m_Topic = f_GetParentTopic(m_Topic)
         End While
      End If

   End Sub

   ''' <summary>
   ''' Central topics and flowchart topics count as having no parent; every other kind gets its
   ''' parent from f_GetParentTopic.
   ''' </summary>
   Friend Function f_HasParentTopic(ByVal m_Topic As Topic) As Boolean

      Return Not (m_Topic.IsCentralTopic Or m_Topic.IsFlowchart)

   End Function

   ''' <summary>
   ''' Returns Nothing when f_HasParentTopic is False or when any host call throws. Floating topics
   ''' and callouts attached to a relationship both resolve to the central topic.
   ''' </summary>
   Friend Function f_GetParentTopic(ByVal m_Topic As Topic) As Topic

      f_GetParentTopic = Nothing
      Try
         If f_HasParentTopic(m_Topic) Then
            If m_Topic.IsFloatingTopic Then
               ' a Floating Topic must one be one step from the Central Topic (we have no filtered notes loaded)
               f_GetParentTopic = m_Topic.Document.CentralTopic()
            ElseIf m_Topic.IsSummaryTopic Then
               ' a Summary Topic has by definition a boundary (we have no filtered notes loaded)
               f_GetParentTopic = m_Topic.ParentBoundary.Topic
            ElseIf m_Topic.IsCalloutTopic Then
               ' a Callout Topic may or may not be attached to a relationship (we have no filtered notes loaded)
               If m_Topic.ParentRelationship IsNot Nothing Then
                  ' IRelationship.Topic throws an exception, so use the Central Topic
                  f_GetParentTopic = m_Topic.Document.CentralTopic()
               Else
                  f_GetParentTopic = m_Topic.ParentTopic
               End If
            Else
               ' a Subtopic uses ParentTopic (we have no filtered notes loaded)
               f_GetParentTopic = m_Topic.ParentTopic
            End If
         End If
      Catch
         f_GetParentTopic = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Starts from the parent, not the topic itself, and climbs until it reaches an ancestor that is
   ''' not filtered, which is returned. If every ancestor up to the root is filtered, or a lookup
   ''' fails, the result is Nothing.
   ''' </summary>
   Friend Function f_GetUnfilteredParentTopic(ByVal m_Topic As Topic) As Topic

      f_GetUnfilteredParentTopic = Nothing
      Try
         Do Until Not f_HasParentTopic(m_Topic)
            m_Topic = f_GetParentTopic(m_Topic)
            If Not m_Topic.Filtered Then
               f_GetUnfilteredParentTopic = m_Topic
               Exit Do
            End If
         Loop
      Catch
         f_GetUnfilteredParentTopic = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Nothing, an IsValid of False, or an exception while reading IsValid all give False.
   ''' </summary>
   Friend Function f_IsTopicInScope(ByVal m_Topic As Topic) As Boolean

      ' nulls and deletes
      f_IsTopicInScope = False
      If m_Topic IsNot Nothing Then
         Try
            f_IsTopicInScope = m_Topic.IsValid
         Catch
            f_IsTopicInScope = False
         End Try
      End If

   End Function

   ''' <summary>
   ''' A document whose Name equals its FullName is treated as never saved. With b_Verbose the user
   ''' is also told to save first, and the return value still has to be checked.
   ''' </summary>
   Friend Function f_IsSavedMap(ByVal m_Document As Document, ByVal b_Verbose As Boolean) As Boolean

      f_IsSavedMap = (m_Document.Name <> m_Document.FullName)
      If Not f_IsSavedMap And b_Verbose Then
         MsgBox(String.Format("Map ""{0}"" must be saved first", m_Document.FullName), MsgBoxStyle.Exclamation, My.Resources.T_AppNameShort)
      End If

   End Function

   ''' <summary>
   ''' Collects label names from every text-label marker group whose name matches s_GroupName
   ''' ignoring case. Blank names are skipped, names are added untrimmed, and duplicates across
   ''' groups are kept.
   ''' </summary>
   Public Function f_GetTagMarkers(ByVal m_Document As Document, ByVal s_GroupName As String) As List(Of String)

      Dim o_Tags As New List(Of String)
      ' Enumerate MMResources
      For Each m_Group As MapMarkerGroup In m_Document.MapMarkerGroups
         If m_Group.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel AndAlso String.Compare(m_Group.Name, s_GroupName, True) = 0 Then
            ' only want groups that contain TextLabels
            For Each m_Marker As TextLabel In m_Group
               If m_Marker.Name.Trim().Length > 0 Then
                  o_Tags.Add(m_Marker.Name)
               End If
            Next
         End If
      Next
      Return o_Tags

   End Function

   ''' <summary>
   ''' Only the group named exactly "Categories", matched with case, counts. Labels are trimmed
   ''' before the prefix test and stored trimmed, and an empty s_Prefix matches every label.
   ''' </summary>
   Public Function f_GetRM2CategoryMarkers(ByVal m_Document As Document, ByVal s_Prefix As String) As List(Of String)

      ' RM2 categories are held in the Categories <MapMarkerGroup> of Fields
      Dim o_Fields As New List(Of String)
      Dim s_Value As String
      For Each m_Group As MapMarkerGroup In m_Document.MapMarkerGroups ' Enumerate MMResources
         If m_Group.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel AndAlso _
          m_Group.Name = Commons.T_RM2_CategoryMarkers Then ' only want groups that contain TextLabels
            For Each m_Marker As MapMarker In m_Group
               s_Value = m_Marker.Label.Trim()
               If s_Value.Length > 0 AndAlso s_Value.StartsWith(s_Prefix) Then
                  ' udf name is trimmed, whereas contexts and outcomes are not
                  o_Fields.Add(s_Value)
               End If
            Next
         End If
      Next
      Return o_Fields

   End Function

   ''' <summary>
   ''' Appends to the caller's o_FieldList without clearing it and returns True only if something
   ''' was added. With b_HidCats the fields come from the HidCats attribute through
   ''' f_ParseRM2HidCats; otherwise they come from the topic's text labels that also appear among
   ''' the document's category markers for s_Prefix.
   ''' </summary>
   Public Function f_ReadRM2Categories(ByRef o_FieldList As List(Of String), ByVal m_Topic As Topic, ByVal b_HidCats As Boolean, ByVal s_Prefix As String) As Boolean

      ' does not need to be RM2 to call this function
      Try
         f_ReadRM2Categories = False
         If b_HidCats Then
            Dim s_Value As String
            If m_Topic.HasAttributesNamespace(Commons.T_RM2_CustomAttrNS) AndAlso m_Topic(Commons.T_RM2_CustomAttrNS).HasAttribute(Commons.T_RM2_HidCatsAttr) Then
               ' RM2 stores hidden or visible categories in the "HidCats" attribute
               s_Value = m_Topic(Commons.T_RM2_CustomAttrNS).GetAttributeValue(Commons.T_RM2_HidCatsAttr)
               f_ReadRM2Categories = Commons.f_ParseRM2HidCats(o_FieldList, s_Value, s_Prefix)
            End If
         Else
            Dim o_CategoryMarkers As List(Of String) = f_GetRM2CategoryMarkers(m_Topic.Document, s_Prefix)
            Dim s_Value As String
            If m_Topic.TextLabels.Count > 0 Then
               ' RM2 stores categories (custom and spreadsheet) as TextLabels
               For Each m_TextMarker As TextLabel In m_Topic.TextLabels ' Enumerate MMResources
                  s_Value = m_TextMarker.Name.Trim()
                  ' With prefix "^" the label "^Work" becomes "Work". With the context prefix "@",
                  ' the label "@Home" is kept whole, prefix included.
                  If s_Value.Length > 0 AndAlso o_CategoryMarkers.Contains(s_Value) Then
                     ' Udf: starts with %udf%;  Context: starts with @;  Outcome: starts with !
                     If Not s_Prefix = Commons.T_RM2_ContextPrefix Then
                        ' udf name trimmed, whereas contexts and outcomes are not
                        s_Value = s_Value.Substring(s_Prefix.Length).Trim()
                     End If
                     If s_Value.Length > 0 Then ' Add the field
                        o_FieldList.Add(s_Value)
                        f_ReadRM2Categories = True
                     End If
                  End If
               Next
            End If
         End If
      Catch
         f_ReadRM2Categories = False
      End Try

   End Function

   Friend Function f_ParseRM2HidCats(ByRef o_FieldList As List(Of String), ByVal s_FieldList As String, ByVal s_Prefix As String) As Boolean

      ' Parse list of category markers from contextsoutcomes attribute
      f_ParseRM2HidCats = False ' no categories being read
      If s_FieldList.Trim().Length > 0 Then
         Dim s_Field As String
         For Each s_Field In (s_FieldList.Split(T_RM2_Sep))
            s_Field = s_Field.Trim()
            If s_Field.Length > 0 Then
               If s_Prefix.Length = 0 Then ' prefix not requested
                  o_FieldList.Add(s_Field)
                  f_ParseRM2HidCats = True
               ElseIf s_Field.StartsWith(s_Prefix) Then ' prefixed with s_Prefix
                  s_Field = s_Field.Substring(s_Prefix.Length)
                  If s_Field.Trim.Length > 0 Then ' not just the marker
                     o_FieldList.Add(s_Field)
                     f_ParseRM2HidCats = True
                  End If
               End If
            End If
         Next
      End If

   End Function

   ''' <summary>
   ''' Removes the fields for s_Prefix from whichever store b_HidCats selects and leaves entries
   ''' with other prefixes in place. Every exception is swallowed, so a failed strip gives no
   ''' message.
   ''' </summary>
   Friend Sub p_StripRM2Categories(ByVal m_Topic As Topic, ByVal b_HidCats As Boolean, ByVal s_Prefix As String)

      Try
         If b_HidCats Then
            If m_Topic.HasAttributesNamespace(Commons.T_RM2_CustomAttrNS) AndAlso _
             m_Topic(Commons.T_RM2_CustomAttrNS).HasAttribute(Commons.T_RM2_HidCatsAttr) Then
               ' Remove the prefixed field (s) from the HidCats list; leave unprefixed for other venues
               Dim s_Fields As String = m_Topic(Commons.T_RM2_CustomAttrNS).GetAttributeValue(Commons.T_RM2_HidCatsAttr).Trim
               If s_Fields.Length > 0 Then
                  Dim t_FieldList() As String = s_Fields.Split(T_RM2_Sep)
                  Dim i_Field As Integer
                  ' Empty Defined fields
                  For i_Field = 0 To t_FieldList.Length - 1
                     ' "@Home;^Work" with prefix "^" becomes "@Home". Kept entries are rejoined
                     ' with ";" untrimmed, and when none remain the attribute is deleted. An empty
                     ' s_Prefix matches every entry, so in that case the attribute is deleted.
                     If t_FieldList(i_Field).Trim.StartsWith(s_Prefix) Then
                        t_FieldList(i_Field) = String.Empty ' prefixed with s_Prefix
                     End If
                  Next
                  ' Rejoin the unprefixed fields
                  s_Fields = String.Empty
                  For i_Field = 0 To t_FieldList.Length - 1
                     If t_FieldList(i_Field).Trim.Length > 0 Then
                        If s_Fields.Length > 0 Then s_Fields &= ";"
                        s_Fields &= t_FieldList(i_Field)
                     End If
                  Next
                  ' Update RM2
                  If s_Fields.Length > 0 Then
                     m_Topic(Commons.T_RM2_CustomAttrNS).SetAttributeValue(Commons.T_RM2_HidCatsAttr, s_Fields)
                  Else
                     m_Topic(Commons.T_RM2_CustomAttrNS).DeleteAttribute(Commons.T_RM2_HidCatsAttr)
                  End If
               End If
            End If
         Else
            Dim o_CategoryMarkers As List(Of String) = f_GetRM2CategoryMarkers(m_Topic.Document, s_Prefix)
            Dim b_HasField As Boolean
            Dim s_Value As String
            If m_Topic.TextLabels.Count > 0 Then
               ' collect markers from Category markers of defined fields
               ' markers name is %udf% or @udf or !udf, or udf
               b_HasField = True
               ' Deleting a label inside For Each would change the collection being enumerated, so
               ' each pass deletes one matching label and starts over. The loop ends after a full
               ' pass finds no match.
               While b_HasField ' flag labels have changed (e.g. delete RM2 category)
                  b_HasField = False
                  For Each m_TextMarker As TextLabel In m_Topic.TextLabels ' Enumerate MMResources
                     s_Value = m_TextMarker.Name.Trim()
                     If s_Value.Length > 0 AndAlso o_CategoryMarkers.Contains(s_Value) Then ' has marker
                        ' Delete the marker
                        m_TextMarker.Delete()
                        b_HasField = True ' flag more
                        Exit For
                     End If
                  Next
               End While
            End If
         End If
      Catch
      End Try

   End Sub


   ''' <summary>
   ''' The values are explicit and not in declaration order: edt_LocalDirectory (900) is below
   ''' edt_Other (999), so any numeric comparison follows the numbers.
   ''' </summary>
   Friend Enum enumDocumentType As Integer
      edt_None = 0 ' Treat as None
      edt_LocalMap = 1
      edt_Other = 999 ' Other
      edt_LocalDirectory = 900
   End Enum

   Friend Enum enumNotificationVector As Integer
      nov_Upstream = 0
      nov_Downstream = 1
   End Enum

End Module
