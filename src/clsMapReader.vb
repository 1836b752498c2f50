' Parses a mind map's XML in one forward-only pass with an XmlTextReader, reading either a live
' MindManager document's Xml text or a file on disk. Nesting is tracked on a stack of
' enumXMLDataContext values, so each element is interpreted only under the parent it is expected
' in. Topic and relationship elements create wrappers keyed by a GUID decoded from their base64
' OId and are pushed on a second stack, so nested text, task, icon, hyperlink, label and custom
' elements attach data to the innermost open topic. Marker definitions at map level are gathered
' into loose local state and become source-document assets when each marker element closes. After
' the read, the wrapper collection is post-processed and either committed to the source document
' as VCOs plus SQL, or published as edits in publish-only mode; failures are appended to a
' line-numbered log rather than thrown.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Imports Mindjet.MindManager.Interop

''' <summary>
''' One instance is bound to a single clsSourceDoc; each LoadMap call clears the error log and
''' replaces the reader, so the instance can be loaded repeatedly until Destroy is called.
''' </summary>
Friend Class clsMapReader
	''' <summary>
	''' Each prefix pairs with its namespace URI, but the element-name constants below are built
	''' from the prefixes alone. f_LoadMap compares them with XmlTextReader.Name, which is the
	''' qualified name as written, so a map matches only if it uses these exact prefixes.
	''' </summary>
	Friend Const T_XmlNSP_Application As String = "ap"
	Friend Const T_XmlNS_Application As String = "http://schemas.mindjet.com/MindManager/Application/2003"
	Friend Const T_XmlNSP_Core As String = "cor"
	Friend Const T_XmlNS_Core As String = "http://schemas.mindjet.com/MindManager/Core/2003"
	Friend Const T_XmlNSP_Primitive As String = "pri"
	Friend Const T_XmlNS_Primitive As String = "http://schemas.mindjet.com/MindManager/Primitive/2003"
	Friend Const T_XmlNSP_Xsi As String = "xsi"
	Friend Const T_XmlNS_Xsi As String = "http://www.w3.org/2001/XMLSchema-instance"
	Friend Const T_UrnMindjet As String = "urn:mindjet:"

	''' <summary>
	''' This URI is passed to GetAttribute(localName, namespaceURI) on cor:Custom elements, so those
	''' lookups match by namespace URI whatever prefix the document uses.
	''' </summary>
	Friend Const T_XmlNS_RM3 As String = "http://www.peldelix.com/resultsmanager/3"
	Friend Const T_XmlNSP_RM3CA As String = "rmca"

	''' <summary>
	''' Element names are qualified strings such as "ap:Map" and are compared verbatim against the
	''' reader's Name.
	''' </summary>
	Friend Const T_XmlEN_Map As String = T_XmlNSP_Application & ":Map"
	Friend Const T_XmlEN_OneTopic As String = T_XmlNSP_Application & ":OneTopic"
	Friend Const T_XmlEN_SubTopics As String = T_XmlNSP_Application & ":SubTopics"
	Friend Const T_XmlEN_FloatingTopics As String = T_XmlNSP_Application & ":FloatingTopics"
	Friend Const T_XmlEN_Topic As String = T_XmlNSP_Application & ":Topic"
	Friend Const T_XmlEN_Text As String = T_XmlNSP_Application & ":Text"
	Friend Const T_XmlEN_Task As String = T_XmlNSP_Application & ":Task"
	Friend Const T_XmlEN_Icon As String = T_XmlNSP_Application & ":Icon"
	Friend Const T_XmlEN_Bookmark As String = T_XmlNSP_Application & ":Bookmark"
	Friend Const T_XmlEN_Visibility As String = T_XmlNSP_Application & ":Visibility"
	Friend Const T_XmlEN_OneImage As String = T_XmlNSP_Application & ":OneImage"
	Friend Const T_XmlEN_Image As String = T_XmlNSP_Application & ":Image"
	Friend Const T_XmlEN_ImageData As String = T_XmlNSP_Application & ":ImageData"
	Friend Const T_XmlEN_Base64 As String = T_XmlNSP_Core & ":Base64"

	''' <summary>
	''' Attribute names without a prefix are read with GetAttribute(name) while the reader sits on
	''' the owning element.
	''' </summary>
	Friend Const T_XmlAN_Guid As String = "OId"
	Friend Const T_XmlAN_Label As String = "Name"
	Friend Const T_XmlAN_PlainText As String = "PlainText"
	Friend Const T_XmlAN_XHTMLText As String = "XHTMLText"

	Friend Const T_XmlEN_CustomAttr As String = T_XmlNSP_Core & ":Custom"

	Friend Const T_XmlAN_CAIndex As String = "Index"
	Friend Const T_XmlAN_CAUri As String = "Uri"
	Friend Const T_XmlAN_CAExclude As String = "Exclude"
	Friend Const T_XmlAN_CAGhostVCO As String = "GhostVCO"
	Friend Const T_XmlAN_CARTPeriod As String = "RTPeriod"
	Friend Const T_XmlAN_CARTInterval As String = "RecurInterval"
	Friend Const T_XmlAN_CAStartDate As String = "StartDate"
	''' <summary>
	''' Format template with a single {0} placeholder, meant to be filled through String.Format.
	''' </summary>
	Friend Const T_XmlAN_CAPackedQuery As String = "PackedQuery.{0}"
	Friend Const T_XmlAN_CAUnpublishedEdits As String = "UnpublishedEdits"
	Friend Const T_XmlAN_CADashDestination As String = "DashDestination"
	Friend Const T_XmlAN_CAIsShared As String = "Shared"
	Friend Const T_XmlAN_CAScanJournals As String = "ScanJournals"

	Friend Const T_XmlEN_BusinessData As String = T_XmlNSP_Application & ":BusinessData"

	Friend Const T_XmlAN_BusinessDataUri As String = "Uri"

	Friend Const T_XmlEN_TextLabels As String = T_XmlNSP_Application & ":TextLabels"
	Friend Const T_XmlEN_TextLabel As String = T_XmlNSP_Application & ":TextLabel"

	Friend Const T_XmlAN_TextLabelName As String = "TextLabelName"

	Friend Const T_XmlEN_Font As String = T_XmlNSP_Application & ":Font"
	Friend Const T_XmlEN_FontRange As String = T_XmlNSP_Application & ":FontRange"
	Friend Const T_XmlAN_Color As String = "Color"
	Friend Const T_XMLEN_Color As String = T_XmlNSP_Application & ":Color"
	Friend Const T_XMLAN_FillColor As String = "FillColor"
	Friend Const T_HTMLNewline As String = "<br>"

	Friend Const T_XmlEN_NotesGroup = T_XmlNSP_Application & ":NotesGroup"
	Friend Const T_XmlEN_NotesXHTML As String = T_XmlNSP_Application & ":NotesXhtmlData"
	Friend Const T_XmlAN_NotesPlain As String = "PreviewPlainText"

	Friend Const T_XmlEN_IconsGroup = T_XmlNSP_Application & ":IconsGroup"
	Friend Const T_XmlEN_Icons As String = T_XmlNSP_Application & ":Icons"
	''' <summary>
	''' Qualified attribute "xsi:type", read by its literal name. On topic icons and on icon marker
	''' definitions its value tells stock icons from custom ones.
	''' </summary>
	Friend Const T_XmlAN_IconType As String = T_XmlNSP_Xsi & ":type"

	''' <summary>
	''' The "1" values are the xsi:type values on a topic's ap:Icon, while the "2" values further
	''' down are the ones used on map-level ap:IconMarker definitions.
	''' </summary>
	Friend Const T_XmlAV_StockIcon1 As String = T_XmlNSP_Application & ":StockIcon"
	Friend Const T_XmlAN_StockIconURN As String = "IconType"
	Friend Const T_XmlAV_CustomIcon1 As String = T_XmlNSP_Application & ":CustomIcon"
	Friend Const T_XmlAN_IconSignature = "IconSignature"

	Friend Const T_XmlEN_Hyperlink As String = T_XmlNSP_Application & ":Hyperlink"

	Friend Const T_XmlEN_HyperlinkGroup = T_XmlNSP_Application & ":HyperlinkGroup"
	Friend Const T_XmlEN_IndexedHyperlink As String = T_XmlNSP_Application & ":IndexedHyperlink"
	Friend Const T_XmlAN_HyperlinkIndex As String = "Index"
	Friend Const T_XmlAN_HyperlinkType As String = "HyperlinkType"
	Friend Const T_XmlAN_Url As String = "Url"
	Friend Const T_XmlAN_CachedName As String = "CachedName"

	Friend Const T_XmlAN_TextLabel As String = "TextLabelName"

	Friend Const T_XmlAN_ImageType As String = "ImageType"

	Friend Const T_XmlAN_DurationUnit As String = "DurationUnit"
	Friend Const T_XmlAN_TaskPercentage As String = "TaskPercentage"
	Friend Const T_XmlAN_TaskPriority As String = "TaskPriority"
	''' <summary>
	''' Priority values are this URN prefix followed by a number; for example "urn:mindjet:Prio3"
	''' yields 3 in the Task handler.
	''' </summary>
	Friend Const T_XmlAV_TaskPriority As String = T_UrnMindjet & "Prio"
	Friend Const T_XmlAN_Resources As String = "Resources"
	''' <summary>
	''' Separator for the Resources attribute, which p_ParseTopicResources splits into individual
	''' contacts.
	''' </summary>
	Friend Const C_ResourceSep As Char = ","c
	Friend Const T_XmlAN_DurationHours As String = "DurationHours"
	Friend Const T_XmlAN_DurationMinutes As String = "DurationMinutes"

	Friend Const T_XmlAN_StartDate As String = "StartDate"
	Friend Const T_XmlAN_DueDate As String = "DeadlineDate"

	Friend Const T_XmlEN_Relationships As String = T_XmlNSP_Application & ":Relationships"
	Friend Const T_XmlEN_Relationship As String = T_XmlNSP_Application & ":Relationship"
	Friend Const T_XmlEN_ConnectionGroup As String = T_XmlNSP_Application & ":ConnectionGroup"
	Friend Const T_XmlAN_Index As String = "Index"
	Friend Const T_XmlEN_Connection As String = T_XmlNSP_Application & ":Connection"
	Friend Const T_XmlEN_ObjectReference As String = T_XmlNSP_Application & ":ObjectReference"
	Friend Const T_XmlAN_OIdRef As String = "OIdRef"
	Friend Const T_XmlEN_ConnectionStyle As String = T_XmlNSP_Application & ":ConnectionStyle"
	Friend Const T_XmlAN_ConnectionShape As String = "ConnectionShape"
	Friend Const T_XmlAV_Arrow As String = "Arrow"
	Friend Const T_XmlAV_OpenArrow As String = "OpenArrow"
	Friend Const T_XmlAV_StealthArrow As String = "StealthArrow"

	Friend Const T_XmlEN_StyleGroup As String = T_XmlNSP_Application & ":StyleGroup"
	Friend Const T_XmlEN_RelationshipDefaultsGroup As String = T_XmlNSP_Application & ":RelationshipDefaultsGroup"
	Friend Const T_XmlEN_DefaultConnectionStyle As String = T_XmlNSP_Application & ":DefaultConnectionStyle"

	Friend Const T_XmlEN_TopicViewGroup As String = T_XmlNSP_Application & ":TopicViewGroup"
	Friend Const T_XmlAN_ViewIndex As String = "ViewIndex"
	Friend Const T_XmlEN_Collapsed As String = T_XmlNSP_Application & ":Collapsed"
	Friend Const T_XmlAN_Collapsed As String = "Collapsed"

	Friend Const T_XmlEN_IconMarkersSet As String = T_XmlNSP_Application & ":IconMarkersSet"
	Friend Const T_XmlEN_Name As String = T_XmlNSP_Application & ":Name"
	Friend Const T_XmlAN_Name As String = "Name"
	Friend Const T_XmlEN_IconMarkers As String = T_XmlNSP_Application & ":IconMarkers"
	Friend Const T_XmlEN_IconMarker As String = T_XmlNSP_Application & ":IconMarker"
	Friend Const T_XmlEN_OneStockIcon As String = T_XmlNSP_Application & ":OneStockIcon"
	Friend Const T_XmlAV_StockIcon2 As String = T_XmlNSP_Application & ":StockIconMarker"
	Friend Const T_XmlAV_CustomIcon2 As String = T_XmlNSP_Application & ":CustomIconMarker"
	Friend Const T_XmlEN_OneCustomIcon As String = T_XmlNSP_Application & ":OneCustomIcon"
	Friend Const T_XmlEN_CustomIconImageData As String = T_XmlNSP_Application & ":CustomIconImageData"

	Friend Const T_XmlEN_TextLabelMarkersSet As String = T_XmlNSP_Application & ":TextLabelMarkersSet"
	Friend Const T_XmlEN_TextLabelMarkers As String = T_XmlNSP_Application & ":TextLabelMarkers"
	Friend Const T_XmlEN_TextLabelMarker As String = T_XmlNSP_Application & ":TextLabelMarker"

	''' <summary>
	''' Used by the ErrorLog setter: {0} is the message and {1} is the reader's current line number.
	''' </summary>
	Friend Const T_Error_Template As String = "{0} at line {1}"

	''' <summary>
	''' Single characters used by the entity unescaping functions and by the stripping of quotes
	''' around hyperlink URLs.
	''' </summary>
	Friend Const C_TagStart As Char = "<"c
	Friend Const C_TagEnd As Char = ">"c
	Friend Const C_ElementClose As Char = "/"c
	Friend Const C_AttrAssign As Char = "="c
	Friend Const C_EntityStart As Char = "&"c
	Friend Const C_EntityEnd As Char = ";"c
	Friend Const C_EntityNum As Char = "#"c
	Friend Const C_EntityHex As Char = "x"c
	Friend Const C_DoubleQuote As Char = Microsoft.VisualBasic.ChrW(&H22) 'ASCII 34
	Friend Const C_SingleQuote As Char = Microsoft.VisualBasic.ChrW(39)	'ASCII 39

	''' <summary>
	''' Each value marks a structural element that is currently open on the context stack.
	''' CentralTopic is the topic directly under OneTopic and Topic is any other topic.
	''' CalloutTopics is an ap:FloatingTopics found inside a non-central topic. The 0 and 1 variants
	''' of ConnectionGroup and Connection record which end of a relationship is being read.
	''' </summary>
	Private Enum enumXMLDataContext
		xdc_None
		xdc_Map
		xdc_OneTopic
		xdc_CentralTopic
		xdc_Topic
		xdc_IconsGroup
		xdc_SubTopics
		xdc_FloatingTopics
		xdc_CalloutTopics
		xdc_Relationships
		xdc_Relationship
		xdc_ConnectionGroup0
		xdc_ConnectionGroup1
		xdc_Connection0
		xdc_Connection1
		xdc_StyleGroup
		xdc_RelationshipDefaultsGroup
		xdc_DefaultConnectionStyle
		xdc_IconMarkersSet
		xdc_IconMarkers
		xdc_IconMarker
		xdc_TextLabelMarkersSet
		xdc_TextLabelMarkers
		xdc_TextLabelMarker
	End Enum

	''' <summary>
	''' Default roles for RM2-compatible hidden categories: with both set to True, "@" contexts get
	''' asr_Inherit and "^" areas get asr_InheritAdd, and otherwise they get asr_NoInherit.
	''' </summary>
	Friend Const B_InheritContexts As Boolean = True
	Friend Const B_InheritAreas As Boolean = True

	''' <summary>
	''' Kept as a field rather than a local so that the ErrorLog setter can stamp each message with
	''' the reader's LineNumber.
	''' </summary>
	Private o__XmlReader As XmlTextReader = Nothing
	Private o__SourceDoc As clsSourceDoc = Nothing

	''' <summary>
	''' Accumulated error text; an empty string is what HasErrors and the LoadMap results treat as
	''' success.
	''' </summary>
	Private s__ErrorLog As String = String.Empty

	Sub New(ByVal o_SourceDoc As clsSourceDoc)
		o__SourceDoc = o_SourceDoc
	End Sub

	''' <summary>
	''' Releases the references only; the reader is not closed here, because f_LoadMap closes it
	''' after a read that completes.
	''' </summary>
	Friend Sub Destroy()
		o__SourceDoc = Nothing
		o__XmlReader = Nothing
	End Sub

	Friend ReadOnly Property HasErrors As Boolean
		Get
			Return s__ErrorLog.Length > 0
		End Get
	End Property

	Friend Property ErrorLog As String
		Get
			Return s__ErrorLog
		End Get
		Set(ByVal value As String)
			Dim i_Line As Integer = 0
			If s__ErrorLog.Length > 0 Then s__ErrorLog &= ControlChars.NewLine
			If o__XmlReader IsNot Nothing Then i_Line = o__XmlReader.LineNumber
			s__ErrorLog &= String.Format(T_Error_Template, value, i_Line.ToString)
		End Set
	End Property

	''' <summary>
	''' Parses the in-memory map XML through a StringReader. Setting XmlResolver to Nothing stops
	''' the reader from fetching external DTDs or entities that the XML names.
	''' </summary>
	Friend Function LoadMap(ByVal m_Map As Mindjet.MindManager.Interop.Document, ByVal e_Action As clsDocLink.enumDocLinkAction, ByVal b_PublishOnly As Boolean) As Boolean
		s__ErrorLog = String.Empty
		o__XmlReader = New System.Xml.XmlTextReader(New System.IO.StringReader(m_Map.Xml))
		o__XmlReader.XmlResolver = Nothing

		Return f_LoadMap(e_Action, b_PublishOnly)
	End Function

	''' <summary>
	''' Returns False without logging anything when the file does not exist; otherwise it returns
	''' f_LoadMap's result.
	''' </summary>
	Friend Function LoadMap(ByVal s_SourcePath As String, ByVal e_Action As clsDocLink.enumDocLinkAction, ByVal b_PublishOnly As Boolean) As Boolean
		Dim b_Processed As Boolean = False

		s__ErrorLog = String.Empty
		If System.IO.File.Exists(s_SourcePath) Then
			o__XmlReader = New System.Xml.XmlTextReader(s_SourcePath)
			o__XmlReader.XmlResolver = Nothing
			b_Processed = f_LoadMap(e_Action, b_PublishOnly)
		End If

		Return b_Processed 'n.b. could have errors even if file exists!
	End Function

	''' <summary>
	''' Walks every node once. Start elements push contexts and record data; end elements pop them
	''' and, for markers, commit the collected state. Afterwards the wrappers are post-processed
	''' according to b_PublishOnly and e_Action. Returns True only when nothing was written to
	''' ErrorLog during the whole load.
	''' </summary>
	Private Function f_LoadMap(ByVal e_Action As clsDocLink.enumDocLinkAction, ByVal b_PublishOnly As Boolean) As Boolean
		' Reused buffer that Commons.f_ParseRM2HidCats fills with category names, once for "@"
		' entries and once for "^" entries.
		Dim l_HidCats As New List(Of String)
		Dim e_XMLDataContext, e_Context, e_Area As enumXMLDataContext
		Dim s_Base64Guid, s_HidCat, s_AttrValue As String
		Dim l_VCOGuid As Guid
		Dim i_PercentComplete, i_PriorityRaw As Integer
		Dim i_ConnectionIndex As Integer
		Dim dt_StartDateRaw, dt_DueDateRaw As Date
		Dim b_IsContextAttribute As Boolean
		Dim l_VCOWrappers As New clsVCOWrappers
		' Wrapper stack for the open topic or relationship. Each push here is paired with a
		' context push of CentralTopic, Topic or Relationship, and the matching end element pops
		' both stacks together, so a Peek here means "innermost open topic or relationship".
		Dim col_VCOWrapperStack As New Stack
		Dim o_NewWrapper As clsVCOWrapper
		Dim col_XMLDataContextStack As New Stack
		' Marker-definition state. It is set by ap:Name, ap:OneStockIcon, ap:CustomIconImageData
		' and cor:Base64, and it is consumed when the enclosing IconMarker or TextLabelMarker
		' closes. s_IconURN and e_TLInheritBlocked also serve as scratch values inside topic
		' handlers.
		Dim s_TLSet As String = String.Empty
		Dim b_TLSetIsAttribute As Boolean = False
		Dim s_TLItem As String = String.Empty
		Dim s_IconType As String = String.Empty
		Dim e_TLInheritBlocked As clsAsset.enumRole = clsAsset.enumRole.asr_None
		Dim s_IconURN As String = String.Empty
		Dim s_ImageType As String = String.Empty
		Dim s_ImageData As String = String.Empty

		' Sentinel at the bottom so that Peek never meets an empty stack on the first element;
		' ap:Map is recognised only while this sentinel is on top.
		col_XMLDataContextStack.Push(enumXMLDataContext.xdc_None)

		Try
			' Any exception thrown inside this loop, including XmlConvert failures on attribute
			' values, leaves the loop through the outer Catch, which ends the read but still runs
			' the post-processing below.
			While o__XmlReader.Read()
				Select Case o__XmlReader.NodeType
					Case XmlNodeType.Element
						' Elements not listed here push nothing, so their descendants are matched
						' against whichever context is already on top of the stack.
						Select Case o__XmlReader.Name
							Case T_XmlEN_Map
								' Only a top-level ap:Map opens the map context; a nested one is
								' ignored.
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If (e_XMLDataContext = enumXMLDataContext.xdc_None) Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_Map)
								End If
							Case T_XmlEN_OneTopic
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If (e_XMLDataContext = enumXMLDataContext.xdc_Map) Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_OneTopic)
								End If
							Case T_XmlEN_FloatingTopics
								'n.b.Mindmanager's agenda deviates from its own schema here
								'agenda shows callout topics active even when there are no floating topics
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' The same element name pushes different contexts depending on its
								' parent: under the central topic it holds floating topics, under
								' any other topic it holds callouts, and anywhere else nothing is
								' pushed.
								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_CentralTopic
										col_XMLDataContextStack.Push(enumXMLDataContext.xdc_FloatingTopics)
									Case enumXMLDataContext.xdc_Topic
										col_XMLDataContextStack.Push(enumXMLDataContext.xdc_CalloutTopics)
								End Select
							Case T_XmlEN_SubTopics
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' SubTopics opens a child list only directly under an open topic
								' context; elsewhere it pushes nothing.
								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic Or e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_SubTopics)
								End If

							' The context to push is chosen from the parent: under OneTopic a
							' topic is central, under FloatingTopics it is a parentless topic, and
							' under SubTopics or callouts it is a child. b_IsContextAttribute
							' marks that last case, where a parent link is recorded.
							Case T_XmlEN_Topic
								e_Context = enumXMLDataContext.xdc_None
								b_IsContextAttribute = False
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_OneTopic
										e_Context = enumXMLDataContext.xdc_CentralTopic
									Case enumXMLDataContext.xdc_FloatingTopics
										e_Context = enumXMLDataContext.xdc_Topic
									Case enumXMLDataContext.xdc_SubTopics, enumXMLDataContext.xdc_CalloutTopics
										e_Context = enumXMLDataContext.xdc_Topic
										b_IsContextAttribute = True
								End Select

								' A Topic element in any other context, or one without an OId
								' attribute, pushes nothing, so its children attach to whatever
								' topic is already open.
								If e_Context <> enumXMLDataContext.xdc_None Then
									If o__XmlReader.HasAttributes Then
										s_Base64Guid = o__XmlReader.GetAttribute(T_XmlAN_Guid)
										If s_Base64Guid IsNot Nothing Then
											Try
												' OId is the base64 form of the 16 GUID bytes. Bad
												' base64 or a byte count other than 16 throws, and
												' the Catch logs it before any push, so both stacks
												' stay in step.
												l_VCOGuid = New Guid(Convert.FromBase64String(s_Base64Guid))

												' Each topic gets a fresh VCO tied to the source
												' document, and its GUID is stored in the VCO as
												' well as being used as the collection key.
												o_NewWrapper = New clsVCOWrapper(New clsVCO(o__SourceDoc, Nothing), clsVCOWrapper.enumVCOWrapperType.cwt_Topic)
												o_NewWrapper.VCO.VCOGuid = l_VCOGuid
												' Parent and child are linked in both directions;
												' floating and central topics skip this step and
												' stay roots.
												If b_IsContextAttribute AndAlso col_VCOWrapperStack.Count > 0 Then
													o_NewWrapper.ParentWrapper = CType(col_VCOWrapperStack.Peek, clsVCOWrapper)
													CType(col_VCOWrapperStack.Peek, clsVCOWrapper).AddChildWrapper(o_NewWrapper)
												End If
												' Keyed by GUID so that relationship ends, which
												' carry only an OIdRef, can be resolved to this
												' wrapper after the read.
												l_VCOWrappers.Add(l_VCOGuid, o_NewWrapper)

												col_VCOWrapperStack.Push(o_NewWrapper)
												col_XMLDataContextStack.Push(e_Context)
											Catch ex_GUIDConvert As Exception
												ErrorLog = ex_GUIDConvert.ToString
											End Try
										End If
									End If
								End If
							Case T_XmlEN_Text
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Summary comes from the PlainText attribute; if that attribute is
								' missing, GetAttribute returns Nothing and Summary is set to
								' Nothing.
								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If o__XmlReader.HasAttributes Then
										If col_VCOWrapperStack.Count > 0 Then
											CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.Summary = o__XmlReader.GetAttribute(T_XmlAN_PlainText)
										End If
									End If
								End If
							Case T_XmlEN_Font
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A font colour becomes a non-inheriting tag asset on the current
								' topic, holding the raw Color attribute value.
								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If o__XmlReader.HasAttributes Then
										If col_VCOWrapperStack.Count > 0 Then
											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Color)
											If s_AttrValue IsNot Nothing Then _
												CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerFontColour, False, s_AttrValue, "", "", "", "")
										End If
									End If
								End If
							Case T_XMLEN_Color
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A fill colour is recorded the same way as the font colour, using
								' the FillColor attribute of ap:Color.
								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If o__XmlReader.HasAttributes Then
										If col_VCOWrapperStack.Count > 0 Then
											s_AttrValue = o__XmlReader.GetAttribute(T_XMLAN_FillColor)
											If s_AttrValue IsNot Nothing Then _
												CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerFillColour, False, s_AttrValue, "", "", "", "")
										End If
									End If
								End If
							Case T_XmlEN_BusinessData
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Only one specific Uri value is turned into a query asset;
								' business data with any other Uri is ignored.
								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If o__XmlReader.HasAttributes Then
										If col_VCOWrapperStack.Count > 0 Then
											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_BusinessDataUri)
											If s_AttrValue IsNot Nothing Then
												If s_AttrValue = "www.peldelix.com/uri/rm/bt/rmquery" Then
													CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Query, clsAsset.enumFormat.asf_MindManagerBusinessTopic, False, s_AttrValue, "", "", "", "")
												End If
											End If
										End If
									End If
								End If
							Case T_XmlEN_CustomAttr
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' cor:Custom directly under the map carries document-level flags
								' (the Else branch); under a topic it carries per-topic settings.
								' In any other context the element is ignored.
								If e_XMLDataContext <> enumXMLDataContext.xdc_Map Then
									If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
										If o__XmlReader.HasAttributes Then
											If col_VCOWrapperStack.Count > 0 Then
												' e_Area re-reads the same stack top, so the
												' DashOwner check below runs only on the central
												' topic.
												e_Area = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

												If e_Area = enumXMLDataContext.xdc_CentralTopic Then
													' A non-empty DashOwner attribute marks the central
													' topic as blocked; the existing note explains why
													' processing continues.
													s_AttrValue = o__XmlReader.GetAttribute("DashOwner", "http://schemas.peldelix.com/resultmanager")
													If Not s_AttrValue Is Nothing AndAlso s_AttrValue.Length > 0 Then
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).IsBlocked = True
														'n.b. do not break out of the SWT
														'the mapper must still relay its "current VCO" to mapreader
														'so that mapreader will register asset and nextaction-dash relationships from its descendants
													End If
												End If

												s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CAExclude, T_XmlNS_RM3)
												' XmlConvert.ToBoolean accepts "true", "false", "1"
												' or "0"; any other text throws and ends the read
												' through the outer Catch.
												If s_AttrValue IsNot Nothing Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).IsExcluded = XmlConvert.ToBoolean(s_AttrValue)

												' In RM2 compatibility mode the HidCats value is
												' parsed twice with the same buffer: first for
												' "@"-marked contexts and then for "^"-marked areas.
												' Each name starts with the role chosen by the
												' constants above, is handed to
												' Utilities.p_GetInheritBlocked together with that
												' role, and is then added as an attribute text-label
												' asset under the Contexts or Areas name.
												If ConnectFunctions.o_G.Options.RM2Compat Then
													s_AttrValue = o__XmlReader.GetAttribute("HidCats", "http://schemas.peldelix.com/resultmanager")
													If s_AttrValue IsNot Nothing Then
														If Commons.f_ParseRM2HidCats(l_HidCats, s_AttrValue, "@") Then
															For Each s_HidCat In l_HidCats
																e_TLInheritBlocked = CType(IIf(B_InheritContexts, clsAsset.enumRole.asr_Inherit, clsAsset.enumRole.asr_NoInherit), clsAsset.enumRole)
																Utilities.p_GetInheritBlocked(s_HidCat, e_TLInheritBlocked)
																CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(e_TLInheritBlocked, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerTextLabel, True, s_HidCat, My.Resources.T_AssetNameContexts, s_HidCat, "", "")
															Next 's_HidCat
														End If 'f_parse@categories

														If Commons.f_ParseRM2HidCats(l_HidCats, s_AttrValue, "^") Then
															For Each s_HidCat In l_HidCats
																e_TLInheritBlocked = CType(IIf(B_InheritAreas, clsAsset.enumRole.asr_InheritAdd, clsAsset.enumRole.asr_NoInherit), clsAsset.enumRole)
																Utilities.p_GetInheritBlocked(s_HidCat, e_TLInheritBlocked)
																CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(e_TLInheritBlocked, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerTextLabel, True, s_HidCat, My.Resources.T_AssetNameAreas, s_HidCat, "", "")
															Next 's_HidCat
														End If 'f_parse@areas
													End If
												End If

												' Exactly one source of start date applies: with
												' PrivateStartDates set it comes from this custom
												' attribute in the configured storage format, and
												' otherwise from the task's StartDate further down.
												' A value that does not parse is ignored.
												If ConnectFunctions.o_G.Options.PrivateStartDates Then
													s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CAStartDate, T_XmlNS_RM3)
													If s_AttrValue IsNot Nothing AndAlso Date.TryParseExact(s_AttrValue, ConnectFunctions.o_G.Options.DateStorageFormat, Nothing, System.Globalization.DateTimeStyles.None, dt_StartDateRaw) Then
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.DTStartRaw = dt_StartDateRaw
													End If
												End If

												' Recurrence period and interval must be XML
												' integers, because XmlConvert.ToInt32 throws on
												' anything else. The interval is cast straight to
												' Utilities.enumRecurringTaskInterval.
												s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CARTPeriod, T_XmlNS_RM3)
												If s_AttrValue IsNot Nothing Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.RTPeriod = XmlConvert.ToInt32(s_AttrValue)
												s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CARTInterval, T_XmlNS_RM3)
												If s_AttrValue IsNot Nothing Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.RTInterval = CType(XmlConvert.ToInt32(s_AttrValue), Utilities.enumRecurringTaskInterval)

												' The ghost XML is read only in publish-only mode,
												' so a normal load never fills VCO.GhostVCO from the
												' map.
												If b_PublishOnly Then
													s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CAGhostVCO, T_XmlNS_RM3)
													If s_AttrValue IsNot Nothing AndAlso s_AttrValue.Length > 0 Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.GhostVCO.XML = s_AttrValue
												End If
											End If
										End If
									End If

								Else
									' Shared and ScanJournals are set on the source document
									' itself rather than on a topic, and the same
									' XmlConvert.ToBoolean rules apply.
									If o__XmlReader.HasAttributes Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CAIsShared, T_XmlNS_RM3)
										If s_AttrValue IsNot Nothing Then o__SourceDoc.IsShared = XmlConvert.ToBoolean(s_AttrValue)

										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_CAScanJournals, T_XmlNS_RM3)
										If s_AttrValue IsNot Nothing Then o__SourceDoc.ScanJournals = XmlConvert.ToBoolean(s_AttrValue)
									End If

								End If
							Case T_XmlEN_IconsGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' The icons context is pushed only under a topic, so ap:Icon
								' elements elsewhere are ignored.
								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_IconsGroup)
								End If
							Case T_XmlEN_Icon
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_IconsGroup Then
									If o__XmlReader.HasAttributes Then
										If col_VCOWrapperStack.Count > 0 Then

											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_IconType)
											If s_AttrValue IsNot Nothing Then
												If s_AttrValue = T_XmlAV_StockIcon1 Then
													s_IconURN = o__XmlReader.GetAttribute(T_XmlAN_StockIconURN)
												ElseIf s_AttrValue = T_XmlAV_CustomIcon1 Then
													s_IconURN = o__XmlReader.GetAttribute(T_XmlAN_IconSignature)
												End If

												If s_IconURN Is Nothing Then s_IconURN = String.Empty

												' The signatures listed in the resources stand for
												' flags on the topic (blocked, project, subproject,
												' committed, someday, deadline) rather than for
												' tags. Each match sets its flag and clears the URN
												' so that no tag asset is added for it.
												Select Case s_IconURN
													Case My.Resources.T_IconBlockingSig
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).IsBlocked = True
														s_IconURN = String.Empty
													Case My.Resources.T_IconProjectSig
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOType = clsVCO.enumVCOType.vct_Project
														s_IconURN = String.Empty
													Case My.Resources.T_IconSubprojectSig
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOType = clsVCO.enumVCOType.vct_Subproject
														s_IconURN = String.Empty
													Case My.Resources.T_IconCommittedSig
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.CommittedRaw = True
														s_IconURN = String.Empty
													Case My.Resources.T_IconSomedaySig
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.CommittedRaw = False
														s_IconURN = String.Empty
													Case My.Resources.T_IconDeadlineSig
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.Deadline = True
														s_IconURN = String.Empty
												End Select
												If s_IconURN.Length > 0 Then
													If s_AttrValue = T_XmlAV_StockIcon1 Then
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerStockIcon, False, s_IconURN, "", "", "", "")
													ElseIf s_AttrValue = T_XmlAV_CustomIcon1 Then
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerCustomIcon, False, s_IconURN, "", "", "", "")
													End If
												End If
											End If
										End If
									End If
								End If
							Case T_XmlEN_Task
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If o__XmlReader.HasAttributes Then
										If col_VCOWrapperStack.Count > 0 Then

											' Percent complete is accepted only if the trimmed
											' attribute is an integer; unparsable text leaves the
											' VCO unchanged.
											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_TaskPercentage)
											If s_AttrValue IsNot Nothing Then
												If Integer.TryParse(s_AttrValue.Trim, i_PercentComplete) Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.PercentComplete = i_PercentComplete
											End If

											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_TaskPriority)
											If s_AttrValue IsNot Nothing AndAlso s_AttrValue.StartsWith(T_XmlAV_TaskPriority) Then
												' The digits after the prefix become the priority,
												' and 0 is mapped to clsVCO.N_LowestPriority. For
												' example "urn:mindjet:Prio0" gives
												' N_LowestPriority, while "urn:mindjet:Prio2" gives
												' 2.
												If Integer.TryParse(s_AttrValue.Substring(T_XmlAV_TaskPriority.Length), i_PriorityRaw) Then
													If i_PriorityRaw = 0 Then
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.PriorityRaw = clsVCO.N_LowestPriority
													Else
														CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.PriorityRaw = i_PriorityRaw
													End If
												End If
											End If

											' A Resources value that is blank after trimming adds
											' no contacts.
											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Resources)
											If s_AttrValue IsNot Nothing Then
												s_AttrValue = s_AttrValue.Trim
												If s_AttrValue.Length > 0 Then p_ParseTopicResources(CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO, s_AttrValue)
											End If

											If Not ConnectFunctions.o_G.Options.PrivateStartDates Then
												s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_StartDate)
												If s_AttrValue IsNot Nothing Then
													' Task dates use the "s" sortable pattern
													' yyyy-MM-ddTHH:mm:ss; a value in any other layout
													' is silently skipped.
													If Date.TryParseExact(s_AttrValue, "s", Nothing, System.Globalization.DateTimeStyles.None, dt_StartDateRaw) Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.DTStartRaw = dt_StartDateRaw
												End If
											End If

											' The deadline is read from the task whatever
											' PrivateStartDates is set to.
											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_DueDate)
											If s_AttrValue IsNot Nothing Then
												If Date.TryParseExact(s_AttrValue, "s", Nothing, System.Globalization.DateTimeStyles.None, dt_DueDateRaw) Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.DTEndRaw = dt_DueDateRaw

											End If
										End If
									End If
								End If
							Case T_XmlEN_NotesXHTML
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If col_VCOWrapperStack.Count > 0 Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_NotesPlain)
										' Notes come from the plain-text preview; only CR+LF pairs
										' are replaced by spaces, so a lone CR or LF stays in
										' Description.
										If s_AttrValue IsNot Nothing Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.Description = s_AttrValue.Replace(ControlChars.NewLine, " ")
									End If
								End If
							Case T_XmlEN_Hyperlink, T_XmlEN_IndexedHyperlink
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If col_VCOWrapperStack.Count > 0 Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Url)
										If s_AttrValue IsNot Nothing Then
											' Entities are decoded first, so a URL stored as
											' "&quot;x&quot;" becomes "x" after the quote
											' stripping below.
											s_AttrValue = f_UnescapeHTMLEntities(s_AttrValue)

											' And binds tighter than Or, so this tests for a
											' matching pair of single quotes or a matching pair of
											' double quotes around the value.
											If s_AttrValue.StartsWith(C_SingleQuote) And s_AttrValue.EndsWith(C_SingleQuote) Or s_AttrValue.StartsWith(C_DoubleQuote) And s_AttrValue.EndsWith(C_DoubleQuote) Then
												s_AttrValue = s_AttrValue.Substring(1, s_AttrValue.Length - 2)
											End If

											Dim s_DocLinkPath As String = String.Empty
											Dim e_DocLinkedDocumentType As Commons.enumDocumentType = Commons.enumDocumentType.edt_None
											' f_ParseURL resolves the link against the source
											' document's path. On success the resolved path is
											' stored; otherwise the unparsed URL text is stored as
											' the hyperlink asset.
											If Utilities.f_ParseURL(s_AttrValue, o__SourceDoc.FilePath, False, s_DocLinkPath, e_DocLinkedDocumentType, Nothing) Then
												CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Hyperlink, clsAsset.enumFormat.asf_MindManagerHyperlink, False, s_DocLinkPath, "", "", "", "")
											Else
												CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(clsAsset.enumRole.asr_NoInherit, True, clsAsset.enumType.ast_Hyperlink, clsAsset.enumFormat.asf_MindManagerHyperlink, False, s_AttrValue, "", "", "", "")
											End If
										End If
									End If
								End If

							Case T_XmlEN_TextLabel
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_CentralTopic OrElse e_XMLDataContext = enumXMLDataContext.xdc_Topic Then
									If col_VCOWrapperStack.Count > 0 Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_TextLabel)
										If s_AttrValue IsNot Nothing Then
											' Label names are decoded from entities. The role
											' starts as asr_Unresolved and is passed to
											' Utilities.p_GetInheritBlocked with the name before
											' the tag asset is added.
											s_AttrValue = f_UnescapeHTMLEntities(s_AttrValue)
											e_TLInheritBlocked = clsAsset.enumRole.asr_Unresolved
											Utilities.p_GetInheritBlocked(s_AttrValue, e_TLInheritBlocked)
											CType(col_VCOWrapperStack.Peek, clsVCOWrapper).VCO.VCOAssets.Add(e_TLInheritBlocked, True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_MindManagerTextLabel, False, s_AttrValue, "", s_AttrValue, "", "")
										End If
									End If
								End If

							Case T_XmlEN_Relationships
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Relationships are recognised only directly under the map.
								If e_XMLDataContext = enumXMLDataContext.xdc_Map Then col_XMLDataContextStack.Push(enumXMLDataContext.xdc_Relationships)
							Case T_XmlEN_Relationship
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A relationship wrapper has no VCO. It is registered by its GUID
								' and pushed so that the connection elements inside it can fill in
								' its two ends.
								If e_XMLDataContext = enumXMLDataContext.xdc_Relationships Then
									If o__XmlReader.HasAttributes Then
										s_Base64Guid = o__XmlReader.GetAttribute(T_XmlAN_Guid)
										If s_Base64Guid IsNot Nothing Then
											Try
												l_VCOGuid = New Guid(Convert.FromBase64String(s_Base64Guid))
												o_NewWrapper = New clsVCOWrapper(Nothing, clsVCOWrapper.enumVCOWrapperType.cwt_Relationship)
												l_VCOWrappers.Add(l_VCOGuid, o_NewWrapper)

												col_VCOWrapperStack.Push(o_NewWrapper)
												col_XMLDataContextStack.Push(enumXMLDataContext.xdc_Relationship)
											Catch ex_GUIDConvert As Exception
												ErrorLog = ex_GUIDConvert.ToString
											End Try
										End If
									End If
								End If
							Case T_XmlEN_ConnectionGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' ConnectionGroup Index 0 or 1 selects which end is being
								' described; any other index, or an unparsable one, pushes
								' nothing, and the group's contents are ignored.
								If e_XMLDataContext = enumXMLDataContext.xdc_Relationship Then
									If o__XmlReader.HasAttributes Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Index)
										If s_AttrValue IsNot Nothing Then
											If Integer.TryParse(s_AttrValue, i_ConnectionIndex) Then
												If i_ConnectionIndex = 0 Then
													col_XMLDataContextStack.Push(enumXMLDataContext.xdc_ConnectionGroup0)
												ElseIf i_ConnectionIndex = 1 Then
													col_XMLDataContextStack.Push(enumXMLDataContext.xdc_ConnectionGroup1)
												End If
											End If
										End If
									End If
								End If
							Case T_XmlEN_Connection
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A Connection counts only inside a recognised group, and it
								' inherits that group's end index.
								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_ConnectionGroup0
										col_XMLDataContextStack.Push(enumXMLDataContext.xdc_Connection0)
									Case enumXMLDataContext.xdc_ConnectionGroup1
										col_XMLDataContextStack.Push(enumXMLDataContext.xdc_Connection1)
								End Select
							Case T_XmlEN_ObjectReference
								b_IsContextAttribute = False
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' The OIdRef of an ObjectReference inside a connection is decoded
								' like an OId and stored as the GUID for that end on the
								' relationship wrapper at the top of the stack.
								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_Connection0
										i_ConnectionIndex = 0
										b_IsContextAttribute = True
									Case enumXMLDataContext.xdc_Connection1
										i_ConnectionIndex = 1
										b_IsContextAttribute = True
								End Select

								If b_IsContextAttribute Then
									If o__XmlReader.HasAttributes AndAlso col_VCOWrapperStack.Count > 0 Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_OIdRef)
										If s_AttrValue IsNot Nothing Then
											Try
												CType(col_VCOWrapperStack.Peek, clsVCOWrapper).ConnectionGuid(i_ConnectionIndex) = New Guid(Convert.FromBase64String(s_AttrValue))
											Catch ex_GUIDConvert As Exception
												ErrorLog = ex_GUIDConvert.ToString
											End Try
										End If
									End If
								End If
							Case T_XmlEN_ConnectionStyle
								b_IsContextAttribute = False
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' ConnectionStyle is read at group level, not inside Connection,
								' and it sets whether that end of this relationship draws an
								' arrowhead.
								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_ConnectionGroup0
										i_ConnectionIndex = 0
										b_IsContextAttribute = True
									Case enumXMLDataContext.xdc_ConnectionGroup1
										i_ConnectionIndex = 1
										b_IsContextAttribute = True
								End Select

								If b_IsContextAttribute Then
									s_AttrValue = Nothing
									If o__XmlReader.HasAttributes Then
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_ConnectionShape)
										If s_AttrValue IsNot Nothing AndAlso col_VCOWrapperStack.Count > 0 Then CType(col_VCOWrapperStack.Peek, clsVCOWrapper).ConnectionHasArrow(i_ConnectionIndex) = f_ConnectionHasArrow(s_AttrValue)
									End If
								End If

							Case T_XmlEN_StyleGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' The style group, the relationship defaults group and the default
								' connection style must nest in exactly this order under the map
								' to be recognised.
								If e_XMLDataContext = enumXMLDataContext.xdc_Map Then col_XMLDataContextStack.Push(enumXMLDataContext.xdc_StyleGroup)
							Case T_XmlEN_RelationshipDefaultsGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_StyleGroup Then col_XMLDataContextStack.Push(enumXMLDataContext.xdc_RelationshipDefaultsGroup)
							Case T_XmlEN_DefaultConnectionStyle
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_RelationshipDefaultsGroup AndAlso o__XmlReader.HasAttributes Then
									s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Index)
									' The index must parse and be 0 or 1. The map-wide default for
									' that end is set only while it is still UseDefault, so once
									' it is True or False a later default for the same index
									' cannot replace it; ApplyDefaultArrowheads uses these
									' defaults after the read.
									If s_AttrValue IsNot Nothing AndAlso Integer.TryParse(s_AttrValue, i_ConnectionIndex) AndAlso (i_ConnectionIndex >= 0 And i_ConnectionIndex <= 1) Then
										If l_VCOWrappers.ConnectionHasArrow(i_ConnectionIndex) = TriState.UseDefault Then
											s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_ConnectionShape)
											If s_AttrValue IsNot Nothing Then l_VCOWrappers.ConnectionHasArrow(i_ConnectionIndex) = f_ConnectionHasArrow(s_AttrValue)
										End If
									End If
								End If

							Case T_XmlEN_IconMarkersSet
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Opening a marker set clears the set name until its ap:Name is
								' seen.
								If e_XMLDataContext = enumXMLDataContext.xdc_Map Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_IconMarkersSet)
									s_TLSet = String.Empty
								End If
							Case T_XmlEN_TextLabelMarkersSet
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_Map Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_TextLabelMarkersSet)
									s_TLSet = String.Empty
								End If
							Case T_XmlEN_IconMarkers
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Marker lists are accepted directly under the map as well as
								' inside a set. Markers outside a set are recorded with an empty
								' set name, because closing a list clears s_TLSet.
								If e_XMLDataContext = enumXMLDataContext.xdc_Map OrElse e_XMLDataContext = enumXMLDataContext.xdc_IconMarkersSet Then col_XMLDataContextStack.Push(enumXMLDataContext.xdc_IconMarkers)
							Case T_XmlEN_TextLabelMarkers
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_Map OrElse e_XMLDataContext = enumXMLDataContext.xdc_TextLabelMarkersSet Then col_XMLDataContextStack.Push(enumXMLDataContext.xdc_TextLabelMarkers)
							Case T_XmlEN_Name
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Inside a set, Name gives the set name, and a case-insensitive
								' match with the Contexts or Areas resource name marks the set's
								' labels as attributes. Inside a marker, Name gives the item name.
								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_IconMarkersSet, enumXMLDataContext.xdc_TextLabelMarkersSet
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Name)
										If s_AttrValue IsNot Nothing Then
											s_TLSet = s_AttrValue

											If String.Compare(s_TLSet, My.Resources.T_AssetNameContexts, True) = 0 Then
												b_TLSetIsAttribute = True
											ElseIf String.Compare(s_TLSet, My.Resources.T_AssetNameAreas, True) = 0 Then
												b_TLSetIsAttribute = True
											Else
												b_TLSetIsAttribute = False
											End If
										End If
									Case enumXMLDataContext.xdc_IconMarker, enumXMLDataContext.xdc_TextLabelMarker
										s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_Name)
										If s_AttrValue IsNot Nothing Then s_TLItem = s_AttrValue
								End Select
							Case T_XmlEN_IconMarker
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Every per-marker field is reset so that a value from the
								' previous marker cannot leak into this one; the xsi:type chosen
								' here decides at close time whether the marker is a stock or a
								' custom icon.
								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarkers Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_IconMarker)
									s_TLItem = String.Empty : s_IconType = String.Empty : e_TLInheritBlocked = clsAsset.enumRole.asr_None : s_IconURN = String.Empty : s_ImageType = String.Empty : s_ImageData = String.Empty
									s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_IconType)
									If s_AttrValue IsNot Nothing Then s_IconType = s_AttrValue
								End If
							Case T_XmlEN_TextLabelMarker
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_TextLabelMarkers Then
									col_XMLDataContextStack.Push(enumXMLDataContext.xdc_TextLabelMarker)
									s_TLItem = String.Empty : s_IconType = String.Empty : e_TLInheritBlocked = clsAsset.enumRole.asr_None : s_IconURN = String.Empty : s_ImageType = String.Empty : s_ImageData = String.Empty
								End If
							Case T_XmlEN_OneStockIcon
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A stock icon marker takes its URN from OneStockIcon's IconType
								' attribute.
								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarker Then
									s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_StockIconURN)
									If s_AttrValue IsNot Nothing Then s_IconURN = s_AttrValue
								End If
							Case T_XmlEN_CustomIconImageData
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A custom icon marker takes its URN from the signature and also
								' records the image type to be stored with it.
								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarker Then
									s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_IconSignature)
									If s_AttrValue IsNot Nothing Then s_IconURN = s_AttrValue
									s_AttrValue = o__XmlReader.GetAttribute(T_XmlAN_ImageType)
									If s_AttrValue IsNot Nothing Then s_ImageType = s_AttrValue
								End If
							Case T_XmlEN_Base64
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarker Then
									' ReadElementContentAsString returns the base64 text and moves
									' the reader past the element's end tag.
									s_ImageData = o__XmlReader.ReadElementContentAsString()
								End If
						End Select

						' Steps through every attribute of the current element until
						' MoveToNextAttribute reports none left; the next Read then carries on to
						' the following node.
						While o__XmlReader.HasAttributes
							If Not o__XmlReader.MoveToNextAttribute() Then Exit While
						End While

					' Each end element pops only when the top of the stack is its own context, so
					' start elements that pushed nothing are not matched by a pop here.
					Case XmlNodeType.EndElement
						Select Case o__XmlReader.Name
							Case T_XmlEN_Map
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_Map
										col_XMLDataContextStack.Pop()
								End Select
							Case T_XmlEN_OneTopic
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_OneTopic
										col_XMLDataContextStack.Pop()
								End Select
							Case T_XmlEN_FloatingTopics
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_FloatingTopics, enumXMLDataContext.xdc_CalloutTopics
										col_XMLDataContextStack.Pop()
								End Select
							Case T_XmlEN_SubTopics
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_SubTopics
										col_XMLDataContextStack.Pop()
								End Select
							Case T_XmlEN_Topic
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A topic end pops both stacks. An empty wrapper stack here is
								' logged instead of throwing.
								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_CentralTopic, enumXMLDataContext.xdc_Topic
										col_XMLDataContextStack.Pop()
										If col_VCOWrapperStack.Count > 0 Then
											col_VCOWrapperStack.Pop()
										Else
											ErrorLog = String.Format("<{0}> closed but not already open", o__XmlReader.Name)
										End If
								End Select
							Case T_XmlEN_IconsGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_IconsGroup Then col_XMLDataContextStack.Pop()
							Case T_XmlEN_Relationships
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_Relationships Then col_XMLDataContextStack.Pop()
							Case T_XmlEN_Relationship
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A relationship end pops its context and its wrapper together, in
								' the same way as a topic end.
								If e_XMLDataContext = enumXMLDataContext.xdc_Relationship Then
									col_XMLDataContextStack.Pop()
									If col_VCOWrapperStack.Count > 0 Then
										col_VCOWrapperStack.Pop()
									Else
										ErrorLog = String.Format("<{0}> closed but not already open", o__XmlReader.Name)
									End If
								End If
							Case T_XmlEN_ConnectionGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_ConnectionGroup0, enumXMLDataContext.xdc_ConnectionGroup1
										col_XMLDataContextStack.Pop()
								End Select
							Case T_XmlEN_Connection
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								Select Case e_XMLDataContext
									Case enumXMLDataContext.xdc_Connection0, enumXMLDataContext.xdc_Connection1
										col_XMLDataContextStack.Pop()
								End Select
							Case T_XmlEN_StyleGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_StyleGroup Then col_XMLDataContextStack.Pop()
							Case T_XmlEN_RelationshipDefaultsGroup
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_RelationshipDefaultsGroup Then col_XMLDataContextStack.Pop()
							Case T_XmlEN_IconMarkersSet
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarkersSet Then col_XMLDataContextStack.Pop()
							Case T_XmlEN_IconMarkers
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' Closing a marker list clears the set name for any markers that
								' follow outside a set.
								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarkers Then col_XMLDataContextStack.Pop() : s_TLSet = String.Empty
							Case T_XmlEN_IconMarker
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' An icon marker becomes a source-document asset only when both
								' the item name and the URN were found. A custom icon also stores
								' the image type and the base64 image data gathered from its child
								' elements.
								If e_XMLDataContext = enumXMLDataContext.xdc_IconMarker Then
									col_XMLDataContextStack.Pop()

									Select Case s_IconType
										Case T_XmlAV_StockIcon2
											If s_TLItem.Length > 0 And s_IconURN.Length > 0 Then
												o__SourceDoc.Assets.AddAsset(clsAsset.enumType.ast_Tag, False, False, clsAsset.enumFormat.asf_MindManagerStockIcon, s_IconURN, s_TLSet, s_TLItem, "", "")
											End If
										Case T_XmlAV_CustomIcon2
											If s_TLItem.Length > 0 And s_IconURN.Length > 0 Then
												o__SourceDoc.Assets.AddAsset(clsAsset.enumType.ast_Tag, False, False, clsAsset.enumFormat.asf_MindManagerCustomIcon, s_IconURN, s_TLSet, s_TLItem, s_ImageType, s_ImageData)
											End If
									End Select
								End If
							Case T_XmlEN_TextLabelMarkersSet
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_TextLabelMarkersSet Then col_XMLDataContextStack.Pop()
							Case T_XmlEN_TextLabelMarkers
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								If e_XMLDataContext = enumXMLDataContext.xdc_TextLabelMarkers Then col_XMLDataContextStack.Pop() : s_TLSet = String.Empty
							Case T_XmlEN_TextLabelMarker
								e_XMLDataContext = CType(col_XMLDataContextStack.Peek, enumXMLDataContext)

								' A text-label marker with a blank name adds nothing. In RM2
								' compatibility mode, items in a set named "Categories" (matched
								' case-insensitively) are split by their first character. "@"
								' items are added as Contexts with the "@" still in the value, "^"
								' items are stripped and added as Areas (so "^Home" gives "Home"),
								' and clearing s_TLItem then skips the general add below.
								If e_XMLDataContext = enumXMLDataContext.xdc_TextLabelMarker Then
									col_XMLDataContextStack.Pop()

									If s_TLItem.Trim.Length > 0 Then
										If ConnectFunctions.o_G.Options.RM2Compat AndAlso String.Compare(s_TLSet, "Categories", True) = 0 Then
											If s_TLItem.StartsWith("@") Then
												If s_TLItem.Trim.Length > 0 Then
													s_IconURN = s_TLItem
													o__SourceDoc.Assets.AddAsset(clsAsset.enumType.ast_Tag, True, False, clsAsset.enumFormat.asf_MindManagerTextLabel, s_IconURN, My.Resources.T_AssetNameContexts, s_TLItem, "", "")
												End If
												s_TLItem = String.Empty
											ElseIf s_TLItem.StartsWith("^") Then
												s_TLItem = s_TLItem.Substring("^".Length)
												If s_TLItem.Trim.Length > 0 Then
													s_IconURN = s_TLItem
													o__SourceDoc.Assets.AddAsset(clsAsset.enumType.ast_Tag, True, False, clsAsset.enumFormat.asf_MindManagerTextLabel, s_IconURN, My.Resources.T_AssetNameAreas, s_TLItem, "", "")
												End If
												s_TLItem = String.Empty
											End If
										End If

										' Any other label is added under its own set name, flagged
										' as an attribute when that set is Contexts or Areas.
										If s_TLItem.Trim.Length > 0 Then
											s_IconURN = s_TLItem
											o__SourceDoc.Assets.AddAsset(clsAsset.enumType.ast_Tag, b_TLSetIsAttribute, False, clsAsset.enumFormat.asf_MindManagerTextLabel, s_IconURN, s_TLSet, s_TLItem, "", "")
										End If

									End If
								End If
						End Select

					' Text nodes carry nothing this reader uses; all the data it takes comes from
					' attributes and cor:Base64.
					Case XmlNodeType.Text
				End Select
			End While

			' The reader is closed only when the loop finishes without an exception.
			o__XmlReader.Close()
		Catch ex_Read As Exception
			ErrorLog = ex_Read.ToString
		End Try

		' Wrappers left open by an incomplete document remain in l_VCOWrappers and still go
		' through the processing below.
		col_VCOWrapperStack.Clear() : col_VCOWrapperStack = Nothing
		col_XMLDataContextStack.Clear() : col_XMLDataContextStack = Nothing

		' For a normal load the wrapper collection is resolved in a fixed order, starting with
		' map-default arrowheads for relationship ends still at UseDefault. Tree inheritance of
		' general properties runs only when the InheritInTrees option is set.
		If Not b_PublishOnly Then
			With l_VCOWrappers
				.ApplyDefaultArrowheads()
				.InheritBlocking()
				If ConnectFunctions.o_G.Options.InheritInTrees Then .InheritGenericProperties()
				.ConnectDependencies()
				.CalculateNextAction()
			End With

			' VCO additions are bracketed by StartAddingVCOs and EndAddingVCOs on the source
			' document.
			o__SourceDoc.StartAddingVCOs()

			For Each o_KVP As KeyValuePair(Of Guid, clsVCOWrapper) In l_VCOWrappers.Wrappers
				With o_KVP.Value
					If .WrapperType = clsVCOWrapper.enumVCOWrapperType.cwt_Topic Then
						If Not .IsExcluded Then

							' Only LoadAll and ReloadAll register document links. Each hyperlink
							' asset of a kept topic is looked up in the source document's asset
							' table by its ID and parsed without a base path, and links that parse
							' successfully are added with the current action.
							If e_Action = clsDocLink.enumDocLinkAction.dla_LoadAll Or e_Action = clsDocLink.enumDocLinkAction.dla_ReloadAll Then
								Dim l_VCOAssets As New List(Of clsVCOAsset)
								If .VCO.VCOAssets.GetList(l_VCOAssets, clsAsset.enumRole.asr_None, TriState.UseDefault, clsAsset.enumType.ast_Hyperlink, clsAsset.enumFormat.asf_None, TriState.UseDefault) Then
									Dim s_DocLinkPath As String = String.Empty 'for dochardlink path
									Dim e_DocLinkedDocumentType As Commons.enumDocumentType = Commons.enumDocumentType.edt_None 'for doclinkdoctype

									For Each o_VCOAsset As clsVCOAsset In l_VCOAssets
										If Utilities.f_ParseURL(o__SourceDoc.Assets(o_VCOAsset.ID).Value, Nothing, False, s_DocLinkPath, e_DocLinkedDocumentType, Nothing) Then o__SourceDoc.DocLinks.Add(s_DocLinkPath, e_Action)
									Next 'o_VCOAsset
								End If

							End If

							' Only viable, non-excluded topic VCOs are passed to the source
							' document; relationship wrappers never contribute a VCO.
							If .IsViable Then
								o__SourceDoc.AddVCO(.VCO)
							Else
								'exclude all unbacked up VCOs that have no project above them
								'destroy the local VCO - we won't be submitting it to the datacontroller
								.VCO.Destroy()
							End If
						End If
					End If
					' Every wrapper is destroyed, whatever its type or outcome, once its VCO has
					' been handed over or destroyed.
					.Destroy()
				End With
			Next 'o_KVP

			o__SourceDoc.EndAddingVCOs()

			'do all vco adds before doing doclinks because doclinks wants to snapshot
			o__SourceDoc.GetDocLinksSQL()
			' Asset SQL follows the doc-link SQL, and everything is submitted with the action so
			' that the action decides how the batch is applied.
			o__SourceDoc.GetAssetsSQL()
			o__SourceDoc.SubmitSQL(e_Action)

		Else
			' In publish-only mode the wrappers publish their edits through the source document,
			' and then the VCOs of non-excluded topics are destroyed, because nothing is added.
			l_VCOWrappers.PublishVCOEdits(True, o__SourceDoc)

			For Each o_KVP As KeyValuePair(Of Guid, clsVCOWrapper) In l_VCOWrappers.Wrappers
				With o_KVP.Value
					If .WrapperType = clsVCOWrapper.enumVCOWrapperType.cwt_Topic Then
						If Not .IsExcluded Then .VCO.Destroy()
					End If
					.Destroy()
				End With
			Next 'o_KVP

		End If 'publishonly

		o_NewWrapper = Nothing
		l_VCOWrappers.Destroy()
		l_VCOWrappers = Nothing

		' Any logged message, including a bad GUID that was skipped, makes the load report failure
		' even though the rest of the map was processed.
		Return Not Me.HasErrors
	End Function

	''' <summary>
	''' Splits the Resources value on commas and walks the entries from last to first. With
	''' AutoDelegation, an "@" prefix or suffix makes a partner; the first unmarked entry met
	''' becomes owner, the second manager and the rest partners, so "Ann, Bob, Cy" gives Cy owner,
	''' Bob manager and Ann partner. Without AutoDelegation every entry is a partner.
	''' </summary>
	Private Sub p_ParseTopicResources(ByVal o_VCO As clsVCO, ByVal s_ResourcesString As String)
		Dim a_Contacts() As String = s_ResourcesString.Split(C_ResourceSep)
		Dim s_Contact As String
		Dim i_Contact As Integer = 0
		Dim e_Role As clsAsset.enumRole
		Dim i_UnmarkedCount As Integer = 0

		For i_Contact = UBound(a_Contacts) To 0 Step -1
			s_Contact = a_Contacts(i_Contact).Trim

			If ConnectFunctions.o_G.Options.AutoDelegation Then
				If s_Contact.StartsWith("@") Then
					s_Contact = s_Contact.Substring("@".Length)

					e_Role = clsAsset.enumRole.asr_ActivityPartner
				ElseIf s_Contact.EndsWith("@") Then
					s_Contact = s_Contact.Substring(0, s_Contact.Length - "@".Length)

					e_Role = clsAsset.enumRole.asr_ActivityPartner
				Else
					'preserve order
					If i_UnmarkedCount = 0 Then
						e_Role = clsAsset.enumRole.asr_ActivityOwner
						i_UnmarkedCount = 1
					ElseIf i_UnmarkedCount = 1 Then
						e_Role = clsAsset.enumRole.asr_ActivityManager
						i_UnmarkedCount = 2
					Else
						e_Role = clsAsset.enumRole.asr_ActivityPartner
					End If
				End If
			Else
				e_Role = clsAsset.enumRole.asr_ActivityPartner
			End If

			' Entries that are empty after trimming, such as the gap in "Ann,,Bob" or a lone "@",
			' are skipped.
			If s_Contact.Length > 0 Then
				' The Me or MyName resource words, compared case-insensitively, are replaced by
				' the configured user name before the contact asset is added.
				If String.Compare(s_Contact, My.Resources.T_AssetNameMe, True) = 0 Then
					s_Contact = ConnectFunctions.o_G.Options.MyName
				ElseIf String.Compare(s_Contact, My.Resources.T_AssetNameMyName, True) = 0 Then
					s_Contact = ConnectFunctions.o_G.Options.MyName
				End If

				o_VCO.VCOAssets.Add(e_Role, True, clsAsset.enumType.ast_Contact, clsAsset.enumFormat.asf_MindManagerResource, False, s_Contact, "", s_Contact, "", "")
			End If
		Next
	End Sub

	''' <summary>
	''' Turns a stock icon enum value into its URN by replacing the "mmStockIcon" part of the enum
	''' name with the URN prefix, so a name "mmStockIconX" gives "urn:mindjet:X". An undefined value
	''' makes GetName return Nothing, and the resulting exception is caught and returned as an empty
	''' string.
	''' </summary>
	Friend Function f_StockIconURN(ByVal m_StockIcon As Mindjet.MindManager.Interop.MmStockIcon) As String
		Try
			Return System.Enum.GetName(GetType(Mindjet.MindManager.Interop.MmStockIcon), m_StockIcon).Replace("mmStockIcon", T_UrnMindjet)
		Catch ex_Enum As Exception
			Return String.Empty
		End Try
	End Function

	''' <summary>
	''' Without the URN prefix the result is UseDefault. With the prefix, the three arrow shapes
	''' give True and any other shape gives False, so "urn:mindjet:Arrow" is True and
	''' "urn:mindjet:None" is False. Matching is case-sensitive, and callers check for Nothing
	''' before calling.
	''' </summary>
	Friend Function f_ConnectionHasArrow(ByVal s_ConnectionShape As String) As TriState
		Dim e_ConnectionHasArrow As TriState = TriState.UseDefault

		If s_ConnectionShape.StartsWith(T_UrnMindjet) Then
			e_ConnectionHasArrow = TriState.False
			s_ConnectionShape = s_ConnectionShape.Substring(T_UrnMindjet.Length)
			Select Case s_ConnectionShape
				Case T_XmlAV_Arrow, T_XmlAV_OpenArrow, T_XmlAV_StealthArrow : e_ConnectionHasArrow = TriState.True
			End Select
		End If

		Return e_ConnectionHasArrow
	End Function

	''' <summary>
	''' Makes one pass over the characters, counting a run of literal characters from
	''' i_VerbatimStart and tracking a pending entity from i_EntityStart. When ";" closes an entity,
	''' the literal run is flushed and the entity's inner text is decoded. For example "a&amp;amp;b"
	''' becomes "a&amp;b".
	''' </summary>
	Friend Function f_UnescapeHTMLEntities(ByVal s_XHTML As String) As String

		Dim c_Source() As Char = s_XHTML.ToCharArray
		Dim s_Montage As New System.Text.StringBuilder

		Dim i_CopyIndex As Integer = 0
		Dim i_VerbatimStart As Integer = 0

		Dim i_VerbatimCount As Integer = 0
		Dim i_EntityStart As Integer = 0
		Dim i_EntitySpan As Integer = 0

		Dim i_ThisIndex As Integer = 0

		For Each c_ThisChar As Char In c_Source
			' A new "&" abandons any pending entity by adding its span to the literal run, so
			' "&&lt;" becomes "&<".
			If c_ThisChar = C_EntityStart Then
				'character is ampersand, ie start of entity

				i_VerbatimCount += i_EntitySpan
				i_EntityStart = i_ThisIndex
				i_EntitySpan = 1
			ElseIf i_EntitySpan > 0 Then

				If c_ThisChar = C_EntityEnd Then
					If i_VerbatimCount > 0 Then
						s_Montage.Append(New String(c_Source, i_VerbatimStart, i_VerbatimCount))
						i_VerbatimCount = 0
					End If

					' The literal run restarts only after a completed entity, so abandoned entity
					' fragments stay inside the run that is copied as written.
					i_VerbatimStart = i_ThisIndex + 1

					'collect the characters from the start of the entity through to the end and append the raw text representation
					s_Montage.Append(f_UnescapeHTMLEntity(New String(c_Source, i_EntityStart + 1, i_EntitySpan - 1)))
					i_EntitySpan = 0
				Else
					i_EntitySpan += 1
				End If
			Else
				'ordinary character - count so that a new string can be extracted later
				i_VerbatimCount += 1
			End If

			i_ThisIndex += 1
		Next

		' An entity still open at the end of the string, such as a trailing "&x", is copied as
		' written.
		i_VerbatimCount += i_EntitySpan

		If i_VerbatimCount > 0 Then s_Montage.Append(New String(c_Source, i_VerbatimStart, i_VerbatimCount))

		Return s_Montage.ToString
	End Function

	''' <summary>
	''' Receives the text between "&amp;" and ";", matches named entities case-insensitively, and
	''' decodes numeric forms: "#65" and "#x41" both give "A". An unknown name or an unparsable
	''' number is returned re-wrapped as "&amp;name;". A code point outside the Unicode range makes
	''' Char.ConvertFromUtf32 throw, and this function does not catch it.
	''' </summary>
	Friend Function f_UnescapeHTMLEntity(ByVal s_Entity As String) As String
		Dim s_Return As String = Nothing
		Dim i_CharCode As Integer

		Select Case s_Entity.ToUpper
			Case "NBSP" : s_Return = " "
			Case "QUOT" : s_Return = C_DoubleQuote
			Case "LT" : s_Return = "<"
			Case "GT" : s_Return = ">"
			Case "AMP" : s_Return = C_EntityStart
			Case "EXCL" : s_Return = "!"
			Case "COLON" : s_Return = ":"
			Case "SEMI" : s_Return = ";"
			Case "EQUALS" : s_Return = "="
			Case "QUEST" : s_Return = "?"
			Case "COMMAT" : s_Return = "@" 'a.k.a."at"
			Case "DOLLAR" : s_Return = "$"
			Case "PERCNT" : s_Return = "%"
			Case "NUM" : s_Return = C_EntityNum
			Case "APOS" : s_Return = C_SingleQuote
			Case "LPAR" : s_Return = "("
			Case "RPAR" : s_Return = ")"
			Case "AST" : s_Return = "*"
			Case "PLUS" : s_Return = "+"
			Case "HYPHEN", "MINUS", "DASH" : s_Return = "-"
			Case "PERIOD" : s_Return = "."
			Case "SOL" : s_Return = "/"
			Case "POUND" : s_Return = "£"
			Case "COPY" : s_Return = Chr(169)
			Case "REG" : s_Return = Chr(174)
			Case "TILDE", "SIM" : s_Return = "~"

			Case Else
				If s_Entity.StartsWith(C_EntityNum) Then
					' The hex marker may follow spaces after "#", because the remainder is trimmed
					' before the "x" test; the digits after the "x" are parsed as hexadecimal.
					If s_Entity.Substring(1).Trim.StartsWith(C_EntityHex, StringComparison.CurrentCultureIgnoreCase) Then
						If Int32.TryParse(s_Entity.Substring(1).Trim.Substring(1), NumberStyles.HexNumber, CultureInfo.CurrentCulture, i_CharCode) Then s_Return = Char.ConvertFromUtf32(i_CharCode)
					Else
						If Int32.TryParse(s_Entity.Substring(1).Trim, i_CharCode) Then s_Return = Char.ConvertFromUtf32(i_CharCode)
					End If
				End If
		End Select

		If s_Return Is Nothing Then s_Return = C_EntityStart.ToString & s_Entity & C_EntityEnd.ToString

		Return s_Return
	End Function
End Class
