' Stand-in for the mind-mapping host's interop library: the map file format. A map (.mmap),
' template (.mmat) or map part (.mmmp) file is a zip whose root holds Document.xml:
'
'   <ap:Map xmlns:ap=".../Application/2003" xmlns:cor=".../Core/2003" xmlns:xsi="...">
'     <cor:Custom p:Name="value" .../>             map attributes, one element per namespace
'     <ap:OneTopic><ap:Topic OId="...">...</ap:Topic></ap:OneTopic>
'     relationships and other map-level elements read from the file, unchanged
'     <ap:IconMarkersSet MutuallyExclusive="..."><ap:Name Name="group"/><ap:IconMarkers>
'       <ap:IconMarker xsi:type="ap:StockIconMarker"><ap:Name Name="label"/><ap:OneStockIcon IconType="urn:mindjet:X"/></ap:IconMarker>
'       <ap:IconMarker xsi:type="ap:CustomIconMarker"><ap:Name Name="label"/><ap:OneCustomIcon>
'         <ap:CustomIconImageData IconSignature="md5 hex" ImageType="image/png"><cor:Base64>...</cor:Base64></ap:CustomIconImageData>
'       </ap:OneCustomIcon></ap:IconMarker></ap:IconMarkers></ap:IconMarkersSet>
'     <ap:TextLabelMarkersSet MutuallyExclusive="..."><ap:Name Name="group"/><ap:TextLabelMarkers>
'       <ap:TextLabelMarker><ap:Name Name="label"/></ap:TextLabelMarker></ap:TextLabelMarkers></ap:TextLabelMarkersSet>
'   </ap:Map>
'
' A topic is written as
'   <ap:Topic OId="Base64 of the Guid's 16 bytes"><ap:Text PlainText="..."/>
'     <ap:Task TaskPercentage="0..100" TaskPriority="urn:mindjet:PrioN" Resources="..." StartDate="yyyy-MM-ddTHH:mm:ss" DeadlineDate="..."/>
'     <ap:IconsGroup><ap:Icons><ap:Icon xsi:type="ap:StockIcon" IconType="urn:mindjet:X"/><ap:Icon xsi:type="ap:CustomIcon" IconSignature="..."/></ap:Icons></ap:IconsGroup>
'     <ap:TextLabels><ap:TextLabel TextLabelName="..."/></ap:TextLabels>
'     <ap:NotesGroup><ap:NotesXhtmlData PreviewPlainText="..." ReadOnly="...">XHTML as text</ap:NotesXhtmlData></ap:NotesGroup>
'     <ap:HyperlinkGroup><ap:IndexedHyperlink Index="0" Url="..."/></ap:HyperlinkGroup>
'     <ap:Color FillColor="RRGGBB"/><ap:Font Color="RRGGBB"/>
'     <ap:BusinessData Uri="..." Visible=".." Resizable=".." ViewMode=".."><ap:CustomProperty Uri=".." Type=".." Value=".."/></ap:BusinessData>
'     <cor:Custom p:Name="value"/>                  topic attributes, one element per namespace
'     <ap:TopicViewGroup><ap:Collapsed Collapsed="true"/></ap:TopicViewGroup>
'     <ap:SubTopics>...</ap:SubTopics><ap:FloatingTopics>...</ap:FloatingTopics>
'   </ap:Topic>
' Floating topics are the central topic's ap:FloatingTopics; under other topics they are callouts.
' Elements that open a list or a topic always get an end tag (never <x/>), since a reader that
' tracks nesting by start and end tags would otherwise lose its place.

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Mindjet.MindManager.Interop

    ''' <summary>
    ''' Converts the map model to and from the Document.xml text inside a zipped map file, and maps
    ''' stock icons and image files to URNs, signatures and MIME types. Saving writes map
    ''' attributes, then the central topic's branch through the recursive p_WriteTopic, then the
    ''' kept unknown elements, then the marker groups, before p_WriteMapFile stores the text.
    ''' Loading suspends the document's events while p_ReadMap rebuilds topics and groups, resuming
    ''' them even on failure. p_ReadTopic drops a topic's old branch first and passes one set of
    ''' used Guids down the recursion, so an OId that is already taken gets a new Guid.
    ''' </summary>
    Friend Module MapXml

        Friend Const T_NS_Application As String = "http://schemas.mindjet.com/MindManager/Application/2003"
        Friend Const T_NS_Core As String = "http://schemas.mindjet.com/MindManager/Core/2003"
        Friend Const T_NS_Xsi As String = "http://www.w3.org/2001/XMLSchema-instance"
        Friend Const T_UrnPrefix As String = "urn:mindjet:"
        Friend Const T_PriorityUrn As String = "urn:mindjet:Prio"
        Friend Const T_DocumentXml As String = "Document.xml"
        Friend Const T_DateFormat As String = "yyyy-MM-ddTHH:mm:ss"
        Private Const T_StockIconPrefix As String = "mmStockIcon"

#Region "Icons and files"

        Friend Function f_StockIconToUrn(ByVal e_StockIcon As MmStockIcon) As String
            Dim s_Name As String = [Enum].GetName(GetType(MmStockIcon), e_StockIcon)
            If s_Name Is Nothing Then s_Name = [Enum].GetName(GetType(MmStockIcon), MmStockIcon.mmStockIconUnknown)
            Return T_UrnPrefix & s_Name.Substring(T_StockIconPrefix.Length)
        End Function

        Friend Function f_UrnName(ByVal s_Urn As String) As String
            If s_Urn.StartsWith(T_UrnPrefix) Then Return s_Urn.Substring(T_UrnPrefix.Length)
            Return s_Urn
        End Function

        Friend Function f_UrnToStockIcon(ByVal s_Urn As String) As MmStockIcon
            If s_Urn.StartsWith(T_UrnPrefix) Then
                Dim s_Name As String = T_StockIconPrefix & s_Urn.Substring(T_UrnPrefix.Length)
                For Each s_Member As String In [Enum].GetNames(GetType(MmStockIcon))
                    If s_Member = s_Name Then Return CType([Enum].Parse(GetType(MmStockIcon), s_Member), MmStockIcon)
                Next
            End If
            Return MmStockIcon.mmStockIconUnknown
        End Function

        ''' <summary>
        ''' A custom icon's signature: the lower-case hex MD5 hash of the image file's bytes.
        ''' </summary>
        Friend Function f_IconSignature(ByVal a_Bytes As Byte()) As String
            Using o_Md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
                Return BitConverter.ToString(o_Md5.ComputeHash(a_Bytes)).Replace("-", String.Empty).ToLowerInvariant()
            End Using
        End Function

        Friend Function f_ImageType(ByVal s_File As String) As String
            Select Case System.IO.Path.GetExtension(s_File).ToLowerInvariant()
                Case ".jpg", ".jpeg"
                    Return "image/jpeg"
                Case ".ico"
                    Return "image/x-icon"
                Case ".gif"
                    Return "image/gif"
                Case ".bmp"
                    Return "image/bmp"
                Case Else
                    Return "image/png"
            End Select
        End Function

        Friend Function f_DocumentTypeFromFile(ByVal s_File As String) As MmDocumentType
            Select Case System.IO.Path.GetExtension(s_File).ToLowerInvariant()
                Case ".mmat"
                    Return MmDocumentType.mmDocumentTypeMapTemplate
                Case ".mmmp"
                    Return MmDocumentType.mmDocumentTypeMapPart
                Case Else
                    Return MmDocumentType.mmDocumentTypeMap
            End Select
        End Function

        ''' <summary>
        ''' The text of the Document.xml entry at the root of a map file.
        ''' </summary>
        Friend Function f_ReadMapFile(ByVal s_File As String) As String
            Using o_Zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(s_File)
                Dim o_Entry As Ionic.Zip.ZipEntry = o_Zip(T_DocumentXml)
                If o_Entry Is Nothing Then Throw New InvalidDataException(s_File & " holds no " & T_DocumentXml)
                Using o_Stream As New MemoryStream
                    o_Entry.Extract(o_Stream)
                    o_Stream.Position = 0
                    Using o_Reader As New StreamReader(o_Stream, Encoding.UTF8, True)
                        Return o_Reader.ReadToEnd()
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Writes the XML as the Document.xml entry of the map file; other entries of an existing
        ''' file are kept.
        ''' </summary>
        Friend Sub p_WriteMapFile(ByVal s_File As String, ByVal s_Xml As String)
            Dim a_Bytes As Byte() = New UTF8Encoding(False).GetBytes(s_Xml)
            If File.Exists(s_File) AndAlso Ionic.Zip.ZipFile.IsZipFile(s_File) Then
                Using o_Zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(s_File)
                    o_Zip.UpdateEntry(T_DocumentXml, a_Bytes)
                    o_Zip.Save()
                End Using
            Else
                Using o_Zip As New Ionic.Zip.ZipFile
                    o_Zip.AddEntry(T_DocumentXml, a_Bytes)
                    o_Zip.Save(s_File)
                End Using
            End If
        End Sub

#End Region

#Region "Writing"

        Private Function f_NewWriter(ByVal o_Stream As Stream, ByVal b_Declaration As Boolean) As XmlWriter
            Dim o_Settings As New XmlWriterSettings
            o_Settings.Encoding = New UTF8Encoding(False)
            o_Settings.Indent = True
            o_Settings.OmitXmlDeclaration = Not b_Declaration
            Return XmlWriter.Create(o_Stream, o_Settings)
        End Function

        Private Sub p_DeclareNamespaces(ByVal o_Writer As XmlWriter)
            o_Writer.WriteAttributeString("xmlns", "ap", Nothing, T_NS_Application)
            o_Writer.WriteAttributeString("xmlns", "cor", Nothing, T_NS_Core)
            o_Writer.WriteAttributeString("xmlns", "xsi", Nothing, T_NS_Xsi)
        End Sub

        Friend Function f_MapToXml(ByVal m_Document As Document) As String
            Using o_Stream As New MemoryStream
                Using o_Writer As XmlWriter = f_NewWriter(o_Stream, True)
                    o_Writer.WriteStartDocument()
                    o_Writer.WriteStartElement("ap", "Map", T_NS_Application)
                    p_DeclareNamespaces(o_Writer)
                    p_WriteAttributes(o_Writer, m_Document.AttributeStore)
                    o_Writer.WriteStartElement("ap", "OneTopic", T_NS_Application)
                    If m_Document.CentralTopicValue IsNot Nothing Then p_WriteTopic(o_Writer, m_Document.CentralTopicValue, False)
                    o_Writer.WriteFullEndElement()
                    For Each o_Element As XmlElement In m_Document.PreservedElements
                        o_Element.WriteTo(o_Writer)
                    Next
                    For Each m_Group As MapMarkerGroup In m_Document.MapMarkerGroups.Groups
                        p_WriteMarkerGroup(o_Writer, m_Group)
                    Next
                    o_Writer.WriteFullEndElement()
                    o_Writer.WriteEndDocument()
                End Using
                Return New UTF8Encoding(False).GetString(o_Stream.ToArray())
            End Using
        End Function

        Friend Function f_TopicToXml(ByVal m_Topic As Topic) As String
            Using o_Stream As New MemoryStream
                Using o_Writer As XmlWriter = f_NewWriter(o_Stream, False)
                    p_WriteTopic(o_Writer, m_Topic, True)
                End Using
                Return New UTF8Encoding(False).GetString(o_Stream.ToArray())
            End Using
        End Function

        ''' <summary>
        ''' One cor:Custom element per attribute namespace, the attributes in that namespace.
        ''' </summary>
        Private Sub p_WriteAttributes(ByVal o_Writer As XmlWriter, ByVal o_Store As AttributeStore)
            For Each o_Bag As KeyValuePair(Of String, Dictionary(Of String, String)) In o_Store.Bags
                If o_Bag.Key.Length > 0 AndAlso o_Bag.Value.Count > 0 Then
                    o_Writer.WriteStartElement("cor", "Custom", T_NS_Core)
                    For Each o_Attribute As KeyValuePair(Of String, String) In o_Bag.Value
                        o_Writer.WriteAttributeString("cst", XmlConvert.EncodeLocalName(o_Attribute.Key), o_Bag.Key, o_Attribute.Value)
                    Next
                    o_Writer.WriteEndElement()
                End If
            Next
        End Sub

        Private Function f_Bool(ByVal b_Value As Boolean) As String
            Return XmlConvert.ToString(b_Value)
        End Function

        Private Sub p_WriteTopic(ByVal o_Writer As XmlWriter, ByVal m_Topic As Topic, ByVal b_Root As Boolean)
            o_Writer.WriteStartElement("ap", "Topic", T_NS_Application)
            If b_Root Then p_DeclareNamespaces(o_Writer)
            o_Writer.WriteAttributeString("OId", m_Topic.Guid)

            o_Writer.WriteStartElement("ap", "Text", T_NS_Application)
            o_Writer.WriteAttributeString("PlainText", m_Topic.TextValue)
            o_Writer.WriteEndElement()

            With m_Topic.TaskValue
                If Not .IsEmpty Then
                    o_Writer.WriteStartElement("ap", "Task", T_NS_Application)
                    If .CompleteValue <> -1 Then o_Writer.WriteAttributeString("TaskPercentage", .CompleteValue.ToString(CultureInfo.InvariantCulture))
                    If .PriorityValue <> MmTaskPriority.mmTaskPriorityNone Then o_Writer.WriteAttributeString("TaskPriority", T_PriorityUrn & CInt(.PriorityValue).ToString(CultureInfo.InvariantCulture))
                    If .ResourcesValue.Length > 0 Then o_Writer.WriteAttributeString("Resources", .ResourcesValue)
                    If .StartDateValue <> Task.NoDate Then o_Writer.WriteAttributeString("StartDate", .StartDateValue.ToString(T_DateFormat, CultureInfo.InvariantCulture))
                    If .DueDateValue <> Task.NoDate Then o_Writer.WriteAttributeString("DeadlineDate", .DueDateValue.ToString(T_DateFormat, CultureInfo.InvariantCulture))
                    o_Writer.WriteEndElement()
                End If
            End With

            If m_Topic.IconList.Count > 0 Then
                o_Writer.WriteStartElement("ap", "IconsGroup", T_NS_Application)
                o_Writer.WriteStartElement("ap", "Icons", T_NS_Application)
                For Each o_Icon As Icon In m_Topic.IconList
                    o_Writer.WriteStartElement("ap", "Icon", T_NS_Application)
                    If o_Icon.Type = MmIconType.mmIconTypeStock Then
                        o_Writer.WriteAttributeString("xsi", "type", T_NS_Xsi, "ap:StockIcon")
                        o_Writer.WriteAttributeString("IconType", o_Icon.Urn)
                    Else
                        o_Writer.WriteAttributeString("xsi", "type", T_NS_Xsi, "ap:CustomIcon")
                        o_Writer.WriteAttributeString("IconSignature", o_Icon.CustomIconSignature)
                    End If
                    o_Writer.WriteEndElement()
                Next
                o_Writer.WriteFullEndElement()
                o_Writer.WriteFullEndElement()
            End If

            If m_Topic.TextLabelList.Count > 0 Then
                o_Writer.WriteStartElement("ap", "TextLabels", T_NS_Application)
                For Each s_Label As String In m_Topic.TextLabelList
                    o_Writer.WriteStartElement("ap", "TextLabel", T_NS_Application)
                    o_Writer.WriteAttributeString("TextLabelName", s_Label)
                    o_Writer.WriteEndElement()
                Next
                o_Writer.WriteFullEndElement()
            End If

            With m_Topic.NotesValue
                If .PlainValue.Length > 0 OrElse .XhtmlValue.Length > 0 OrElse .ReadOnlyValue Then
                    o_Writer.WriteStartElement("ap", "NotesGroup", T_NS_Application)
                    o_Writer.WriteStartElement("ap", "NotesXhtmlData", T_NS_Application)
                    o_Writer.WriteAttributeString("PreviewPlainText", .PlainValue)
                    If .ReadOnlyValue Then o_Writer.WriteAttributeString("ReadOnly", f_Bool(True))
                    If .XhtmlValue.Length > 0 Then o_Writer.WriteString(.XhtmlValue)
                    o_Writer.WriteFullEndElement()
                    o_Writer.WriteFullEndElement()
                End If
            End With

            If m_Topic.HyperlinkList.Count > 0 Then
                o_Writer.WriteStartElement("ap", "HyperlinkGroup", T_NS_Application)
                For i_Index As Integer = 0 To m_Topic.HyperlinkList.Count - 1
                    o_Writer.WriteStartElement("ap", "IndexedHyperlink", T_NS_Application)
                    o_Writer.WriteAttributeString("Index", i_Index.ToString(CultureInfo.InvariantCulture))
                    o_Writer.WriteAttributeString("Url", m_Topic.HyperlinkList(i_Index))
                    o_Writer.WriteEndElement()
                Next
                o_Writer.WriteFullEndElement()
            End If

            If Not m_Topic.FillColorValue.IsAutomatic Then
                o_Writer.WriteStartElement("ap", "Color", T_NS_Application)
                o_Writer.WriteAttributeString("FillColor", (m_Topic.FillColorValue.ValueValue And &HFFFFFF).ToString("X6"))
                o_Writer.WriteEndElement()
            End If
            If Not m_Topic.TextColorValue.IsAutomatic Then
                o_Writer.WriteStartElement("ap", "Font", T_NS_Application)
                o_Writer.WriteAttributeString("Color", (m_Topic.TextColorValue.ValueValue And &HFFFFFF).ToString("X6"))
                o_Writer.WriteEndElement()
            End If

            With m_Topic.DataContainerValue
                If m_Topic.BusinessTypeUriValue.Length > 0 OrElse .CustomProperties.Values.Count > 0 Then
                    o_Writer.WriteStartElement("ap", "BusinessData", T_NS_Application)
                    o_Writer.WriteAttributeString("Uri", m_Topic.BusinessTypeUriValue)
                    o_Writer.WriteAttributeString("Visible", f_Bool(.VisibleValue))
                    o_Writer.WriteAttributeString("Resizable", f_Bool(.ResizableValue))
                    o_Writer.WriteAttributeString("ViewMode", CInt(.CustomProperties.ViewModeValue).ToString(CultureInfo.InvariantCulture))
                    For Each o_Value As KeyValuePair(Of String, Object) In .CustomProperties.Values
                        o_Writer.WriteStartElement("ap", "CustomProperty", T_NS_Application)
                        o_Writer.WriteAttributeString("Uri", o_Value.Key)
                        p_WriteValue(o_Writer, o_Value.Value)
                        o_Writer.WriteEndElement()
                    Next
                    o_Writer.WriteFullEndElement()
                End If
            End With

            p_WriteAttributes(o_Writer, m_Topic.AttributeStore)

            If m_Topic.CollapsedValue Then
                o_Writer.WriteStartElement("ap", "TopicViewGroup", T_NS_Application)
                o_Writer.WriteStartElement("ap", "Collapsed", T_NS_Application)
                o_Writer.WriteAttributeString("Collapsed", f_Bool(True))
                o_Writer.WriteEndElement()
                o_Writer.WriteFullEndElement()
            End If

            p_WriteTopicList(o_Writer, "SubTopics", m_Topic.SubList)
            p_WriteTopicList(o_Writer, "FloatingTopics", If(m_Topic.Kind = Topic.TopicKind.tk_Central, m_Topic.FloatingList, m_Topic.CalloutList))

            o_Writer.WriteFullEndElement()
        End Sub

        Private Sub p_WriteTopicList(ByVal o_Writer As XmlWriter, ByVal s_Element As String, ByVal l_Topics As List(Of Topic))
            If l_Topics.Count > 0 Then
                o_Writer.WriteStartElement("ap", s_Element, T_NS_Application)
                For Each m_Child As Topic In l_Topics
                    p_WriteTopic(o_Writer, m_Child, False)
                Next
                o_Writer.WriteFullEndElement()
            End If
        End Sub

        ''' <summary>
        ''' A custom property value with its type: Boolean, Integer, Double, Date or String.
        ''' </summary>
        Private Sub p_WriteValue(ByVal o_Writer As XmlWriter, ByVal o_Value As Object)
            Dim s_Type As String = "String"
            Dim s_Value As String = String.Empty
            If TypeOf o_Value Is Boolean Then
                s_Type = "Boolean" : s_Value = XmlConvert.ToString(CBool(o_Value))
            ElseIf TypeOf o_Value Is Integer OrElse TypeOf o_Value Is Short OrElse TypeOf o_Value Is Byte Then
                s_Type = "Integer" : s_Value = XmlConvert.ToString(CInt(o_Value))
            ElseIf TypeOf o_Value Is Double OrElse TypeOf o_Value Is Single OrElse TypeOf o_Value Is Decimal OrElse TypeOf o_Value Is Long Then
                s_Type = "Double" : s_Value = XmlConvert.ToString(CDbl(o_Value))
            ElseIf TypeOf o_Value Is Date Then
                s_Type = "Date" : s_Value = CDate(o_Value).ToString(T_DateFormat, CultureInfo.InvariantCulture)
            ElseIf o_Value IsNot Nothing Then
                s_Value = o_Value.ToString
            End If
            o_Writer.WriteAttributeString("Type", s_Type)
            o_Writer.WriteAttributeString("Value", s_Value)
        End Sub

        Private Sub p_WriteMarkerGroup(ByVal o_Writer As XmlWriter, ByVal m_Group As MapMarkerGroup)
            Dim b_Icons As Boolean = (m_Group.BaseType = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon)
            o_Writer.WriteStartElement("ap", If(b_Icons, "IconMarkersSet", "TextLabelMarkersSet"), T_NS_Application)
            o_Writer.WriteAttributeString("MutuallyExclusive", f_Bool(m_Group.MutuallyExclusiveValue))
            o_Writer.WriteStartElement("ap", "Name", T_NS_Application)
            o_Writer.WriteAttributeString("Name", m_Group.NameValue)
            o_Writer.WriteEndElement()
            o_Writer.WriteStartElement("ap", If(b_Icons, "IconMarkers", "TextLabelMarkers"), T_NS_Application)
            For Each m_Marker As MapMarker In m_Group.Markers
                If b_Icons Then
                    o_Writer.WriteStartElement("ap", "IconMarker", T_NS_Application)
                    If m_Marker.Icon.Type = MmIconType.mmIconTypeStock Then
                        o_Writer.WriteAttributeString("xsi", "type", T_NS_Xsi, "ap:StockIconMarker")
                    Else
                        o_Writer.WriteAttributeString("xsi", "type", T_NS_Xsi, "ap:CustomIconMarker")
                    End If
                    o_Writer.WriteStartElement("ap", "Name", T_NS_Application)
                    o_Writer.WriteAttributeString("Name", m_Marker.LabelValue)
                    o_Writer.WriteEndElement()
                    If m_Marker.Icon.Type = MmIconType.mmIconTypeStock Then
                        o_Writer.WriteStartElement("ap", "OneStockIcon", T_NS_Application)
                        o_Writer.WriteAttributeString("IconType", m_Marker.Icon.Urn)
                        o_Writer.WriteEndElement()
                    Else
                        o_Writer.WriteStartElement("ap", "OneCustomIcon", T_NS_Application)
                        o_Writer.WriteStartElement("ap", "CustomIconImageData", T_NS_Application)
                        o_Writer.WriteAttributeString("IconSignature", m_Marker.Icon.CustomIconSignature)
                        o_Writer.WriteAttributeString("ImageType", m_Marker.Icon.ImageType)
                        o_Writer.WriteAttributeString("Name", m_Marker.Icon.Name)
                        o_Writer.WriteStartElement("cor", "Base64", T_NS_Core)
                        o_Writer.WriteString(m_Marker.Icon.ImageData)
                        o_Writer.WriteFullEndElement()
                        o_Writer.WriteFullEndElement()
                        o_Writer.WriteFullEndElement()
                    End If
                    o_Writer.WriteFullEndElement()
                Else
                    o_Writer.WriteStartElement("ap", "TextLabelMarker", T_NS_Application)
                    o_Writer.WriteStartElement("ap", "Name", T_NS_Application)
                    o_Writer.WriteAttributeString("Name", m_Marker.LabelValue)
                    o_Writer.WriteEndElement()
                    o_Writer.WriteFullEndElement()
                End If
            Next
            o_Writer.WriteFullEndElement()
            o_Writer.WriteFullEndElement()
        End Sub

#End Region

#Region "Reading"

        Private Function f_Is(ByVal o_Node As XmlNode, ByVal s_Namespace As String, ByVal s_Name As String) As Boolean
            Return o_Node.NodeType = XmlNodeType.Element AndAlso o_Node.LocalName = s_Name AndAlso o_Node.NamespaceURI = s_Namespace
        End Function

        Private Function f_Ap(ByVal o_Node As XmlNode, ByVal s_Name As String) As Boolean
            Return f_Is(o_Node, T_NS_Application, s_Name)
        End Function

        Private Function f_Child(ByVal o_Element As XmlElement, ByVal s_Name As String) As XmlElement
            For Each o_Node As XmlNode In o_Element.ChildNodes
                If f_Ap(o_Node, s_Name) Then Return CType(o_Node, XmlElement)
            Next
            Return Nothing
        End Function

        Private Function f_Attribute(ByVal o_Element As XmlElement, ByVal s_Name As String) As String
            If o_Element.HasAttribute(s_Name) Then Return o_Element.GetAttribute(s_Name)
            Return Nothing
        End Function

        ''' <summary>
        ''' The local part of an xsi:type value such as ap:StockIcon.
        ''' </summary>
        Private Function f_XsiType(ByVal o_Element As XmlElement) As String
            Dim s_Type As String = o_Element.GetAttribute("type", T_NS_Xsi)
            Return s_Type.Substring(s_Type.IndexOf(":"c) + 1)
        End Function

        Private Function f_ParseDate(ByVal s_Value As String) As Date
            Dim dt_Value As Date
            If s_Value IsNot Nothing AndAlso Date.TryParseExact(s_Value, "s", CultureInfo.InvariantCulture, DateTimeStyles.None, dt_Value) Then Return dt_Value
            Return Task.NoDate
        End Function

        Private Function f_ParseColor(ByVal s_Value As String, ByRef i_Color As Integer) As Boolean
            Dim l_Color As Long
            If s_Value Is Nothing OrElse Not Long.TryParse(s_Value.Trim, NumberStyles.HexNumber, CultureInfo.InvariantCulture, l_Color) Then Return False
            i_Color = CInt(l_Color And &HFFFFFF)
            Return True
        End Function

        Private Function f_ParseBool(ByVal s_Value As String, ByVal b_Default As Boolean) As Boolean
            If s_Value Is Nothing Then Return b_Default
            Try
                Return XmlConvert.ToBoolean(s_Value)
            Catch ex As FormatException
                Return b_Default
            End Try
        End Function

        Friend Function f_CentralTopicElement(ByVal o_Map As XmlElement) As XmlElement
            Dim o_OneTopic As XmlElement = f_Child(o_Map, "OneTopic")
            If o_OneTopic Is Nothing Then Return Nothing
            Return f_Child(o_OneTopic, "Topic")
        End Function

        ''' <summary>
        ''' Builds the map's topics, attributes and marker groups from its XML. Elements the model
        ''' does not know are kept to be written back.
        ''' </summary>
        Friend Sub p_ReadMap(ByVal m_Document As Document, ByVal s_Xml As String)
            Dim o_Xml As New XmlDocument
            o_Xml.XmlResolver = Nothing
            o_Xml.LoadXml(s_Xml)
            m_Document.p_SuspendEvents()
            Try
                m_Document.CentralTopicValue = New Topic(m_Document, Topic.TopicKind.tk_Central, Nothing)
                For Each o_Node As XmlNode In o_Xml.DocumentElement.ChildNodes
                    If o_Node.NodeType <> XmlNodeType.Element Then Continue For
                    Dim o_Element As XmlElement = CType(o_Node, XmlElement)
                    If f_Is(o_Element, T_NS_Core, "Custom") Then
                        p_ReadAttributes(o_Element, m_Document.AttributeStore)
                    ElseIf f_Ap(o_Element, "OneTopic") Then
                        Dim o_Topic As XmlElement = f_Child(o_Element, "Topic")
                        If o_Topic IsNot Nothing Then p_ReadTopic(m_Document.CentralTopicValue, o_Topic, False)
                    ElseIf f_Ap(o_Element, "IconMarkersSet") OrElse f_Ap(o_Element, "IconMarkers") Then
                        p_ReadMarkerGroup(m_Document, o_Element, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon)
                    ElseIf f_Ap(o_Element, "TextLabelMarkersSet") OrElse f_Ap(o_Element, "TextLabelMarkers") Then
                        p_ReadMarkerGroup(m_Document, o_Element, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel)
                    Else
                        m_Document.PreservedElements.Add(o_Element)
                    End If
                Next
            Finally
                m_Document.p_ResumeEvents()
            End Try
        End Sub

        Private Sub p_ReadAttributes(ByVal o_Element As XmlElement, ByVal o_Store As AttributeStore)
            For Each o_Attribute As XmlAttribute In o_Element.Attributes
                If o_Attribute.NamespaceURI.Length > 0 AndAlso o_Attribute.NamespaceURI <> "http://www.w3.org/2000/xmlns/" Then
                    o_Store.f_Bag(o_Attribute.NamespaceURI)(XmlConvert.DecodeName(o_Attribute.LocalName)) = o_Attribute.Value
                End If
            Next
        End Sub

        Private Sub p_ReadMarkerGroup(ByVal m_Document As Document, ByVal o_Element As XmlElement, ByVal e_Type As MmMapMarkerGroupType)
            Dim b_Icons As Boolean = (e_Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon)
            Dim o_Markers As XmlElement = o_Element
            Dim s_Name As String = String.Empty
            If f_Ap(o_Element, If(b_Icons, "IconMarkersSet", "TextLabelMarkersSet")) Then
                Dim o_Name As XmlElement = f_Child(o_Element, "Name")
                If o_Name IsNot Nothing Then s_Name = o_Name.GetAttribute("Name")
                o_Markers = f_Child(o_Element, If(b_Icons, "IconMarkers", "TextLabelMarkers"))
            End If
            Dim m_Group As New MapMarkerGroup(m_Document.MapMarkerGroups, s_Name, e_Type)
            m_Group.MutuallyExclusiveValue = f_ParseBool(f_Attribute(o_Element, "MutuallyExclusive"), False)
            m_Document.MapMarkerGroups.Groups.Add(m_Group)
            If o_Markers Is Nothing Then Exit Sub

            For Each o_Node As XmlNode In o_Markers.ChildNodes
                If f_Ap(o_Node, If(b_Icons, "IconMarker", "TextLabelMarker")) Then
                    Dim o_Marker As XmlElement = CType(o_Node, XmlElement)
                    Dim o_Name As XmlElement = f_Child(o_Marker, "Name")
                    Dim s_Label As String = If(o_Name Is Nothing, String.Empty, o_Name.GetAttribute("Name"))
                    If Not b_Icons Then
                        m_Group.p_AddMarker(s_Label, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel, Nothing)
                    ElseIf f_XsiType(o_Marker) = "CustomIconMarker" Then
                        Dim o_Data As XmlElement = CType(o_Marker.GetElementsByTagName("CustomIconImageData", T_NS_Application).Item(0), XmlElement)
                        If o_Data IsNot Nothing Then
                            Dim o_Icon As Icon = Icon.f_Custom(o_Data.GetAttribute("IconSignature"), o_Data.GetAttribute("Name"))
                            o_Icon.ImageType = o_Data.GetAttribute("ImageType")
                            Dim o_Base64 As XmlNode = o_Data.GetElementsByTagName("Base64", T_NS_Core).Item(0)
                            If o_Base64 IsNot Nothing Then o_Icon.ImageData = o_Base64.InnerText.Trim
                            m_Group.p_AddMarker(s_Label, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, o_Icon)
                        End If
                    Else
                        Dim o_Stock As XmlElement = f_Child(o_Marker, "OneStockIcon")
                        If o_Stock IsNot Nothing Then m_Group.p_AddMarker(s_Label, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, Icon.f_Stock(o_Stock.GetAttribute("IconType")))
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds a topic and its branch from an ap:Topic element. With b_NewIds every topic gets
        ''' a new Guid; otherwise a topic keeps the OId of the XML unless it is missing, invalid or
        ''' already used by another topic of the map.
        ''' </summary>
        Friend Sub p_ReadTopic(ByVal m_Topic As Topic, ByVal o_Element As XmlElement, ByVal b_NewIds As Boolean)
            ' The old branch goes first, so that its ids may be taken again by the new one.
            For Each m_Child As Topic In m_Topic.SubList.Concat(m_Topic.FloatingList).Concat(m_Topic.CalloutList).ToList()
                m_Child.p_Invalidate()
            Next
            m_Topic.SubList.Clear()
            m_Topic.FloatingList.Clear()
            m_Topic.CalloutList.Clear()

            Dim h_Used As New HashSet(Of System.Guid)
            For Each m_Other As Topic In m_Topic.Document.f_AllTopics()
                If m_Other IsNot m_Topic Then h_Used.Add(m_Other.GuidValue)
            Next
            p_ReadTopicElement(m_Topic, o_Element, b_NewIds, h_Used)
        End Sub

        Private Sub p_ReadTopicElement(ByVal m_Topic As Topic, ByVal o_Element As XmlElement, ByVal b_NewIds As Boolean, ByVal h_Used As HashSet(Of System.Guid))
            Dim g_Guid As System.Guid = System.Guid.NewGuid()
            If Not b_NewIds Then
                Try
                    Dim g_OId As New System.Guid(Convert.FromBase64String(o_Element.GetAttribute("OId")))
                    If Not h_Used.Contains(g_OId) Then g_Guid = g_OId
                Catch ex As Exception
                End Try
            End If
            m_Topic.GuidValue = g_Guid
            h_Used.Add(g_Guid)

            m_Topic.TextValue = String.Empty
            m_Topic.IsDefaultText = False
            m_Topic.CollapsedValue = False
            m_Topic.BusinessTypeUriValue = String.Empty
            m_Topic.TaskValue.p_Clear()
            m_Topic.IconList.Clear()
            m_Topic.TextLabelList.Clear()
            m_Topic.HyperlinkList.Clear()
            m_Topic.NotesValue.p_Clear()
            m_Topic.FillColorValue.IsAutomatic = True
            m_Topic.TextColorValue.IsAutomatic = True
            m_Topic.AttributeStore.p_Clear()
            m_Topic.DataContainerValue.p_Clear()

            For Each o_Node As XmlNode In o_Element.ChildNodes
                If o_Node.NodeType <> XmlNodeType.Element Then Continue For
                Dim o_Child As XmlElement = CType(o_Node, XmlElement)
                If f_Is(o_Child, T_NS_Core, "Custom") Then
                    p_ReadAttributes(o_Child, m_Topic.AttributeStore)
                    Continue For
                End If
                If o_Child.NamespaceURI <> T_NS_Application Then Continue For

                Select Case o_Child.LocalName
                    Case "Text"
                        m_Topic.TextValue = o_Child.GetAttribute("PlainText")
                        Dim o_Font As XmlElement = f_Child(o_Child, "Font")
                        If o_Font IsNot Nothing Then p_ReadColor(m_Topic.TextColorValue, f_Attribute(o_Font, "Color"))
                    Case "Task"
                        p_ReadTask(m_Topic.TaskValue, o_Child)
                    Case "IconsGroup", "Icons"
                        For Each o_Icon As XmlElement In o_Child.GetElementsByTagName("Icon", T_NS_Application)
                            Select Case f_XsiType(o_Icon)
                                Case "StockIcon"
                                    m_Topic.IconList.Add(Icon.f_Stock(o_Icon.GetAttribute("IconType")))
                                Case "CustomIcon"
                                    Dim s_Signature As String = o_Icon.GetAttribute("IconSignature")
                                    m_Topic.IconList.Add(Icon.f_Custom(s_Signature, m_Topic.Document.MapMarkerGroups.f_CustomIconName(s_Signature)))
                            End Select
                        Next
                    Case "TextLabels", "TextLabel"
                        If o_Child.LocalName = "TextLabel" Then m_Topic.TextLabelList.Add(o_Child.GetAttribute("TextLabelName"))
                        For Each o_Label As XmlElement In o_Child.GetElementsByTagName("TextLabel", T_NS_Application)
                            m_Topic.TextLabelList.Add(o_Label.GetAttribute("TextLabelName"))
                        Next
                    Case "NotesGroup", "NotesXhtmlData"
                        Dim o_Notes As XmlElement = If(o_Child.LocalName = "NotesXhtmlData", o_Child, f_Child(o_Child, "NotesXhtmlData"))
                        If o_Notes IsNot Nothing Then
                            With m_Topic.NotesValue
                                .PlainValue = o_Notes.GetAttribute("PreviewPlainText")
                                .ReadOnlyValue = f_ParseBool(f_Attribute(o_Notes, "ReadOnly"), False)
                                Dim b_Elements As Boolean = False
                                For Each o_Part As XmlNode In o_Notes.ChildNodes
                                    If o_Part.NodeType = XmlNodeType.Element Then b_Elements = True
                                Next
                                .XhtmlValue = If(b_Elements, o_Notes.InnerXml, o_Notes.InnerText)
                            End With
                        End If
                    Case "HyperlinkGroup", "Hyperlink", "IndexedHyperlink"
                        If o_Child.LocalName = "HyperlinkGroup" Then
                            For Each o_Link As XmlNode In o_Child.ChildNodes
                                If f_Ap(o_Link, "IndexedHyperlink") OrElse f_Ap(o_Link, "Hyperlink") Then m_Topic.HyperlinkList.Add(CType(o_Link, XmlElement).GetAttribute("Url"))
                            Next
                        Else
                            m_Topic.HyperlinkList.Add(o_Child.GetAttribute("Url"))
                        End If
                    Case "Color"
                        p_ReadColor(m_Topic.FillColorValue, f_Attribute(o_Child, "FillColor"))
                    Case "Font"
                        p_ReadColor(m_Topic.TextColorValue, f_Attribute(o_Child, "Color"))
                    Case "BusinessData"
                        p_ReadBusinessData(m_Topic, o_Child)
                    Case "TopicViewGroup"
                        Dim o_Collapsed As XmlElement = f_Child(o_Child, "Collapsed")
                        If o_Collapsed IsNot Nothing Then m_Topic.CollapsedValue = f_ParseBool(f_Attribute(o_Collapsed, "Collapsed"), False)
                    Case "SubTopics"
                        p_ReadTopicList(m_Topic, o_Child, Topic.TopicKind.tk_Sub, b_NewIds, h_Used)
                    Case "FloatingTopics"
                        p_ReadTopicList(m_Topic, o_Child, If(m_Topic.Kind = Topic.TopicKind.tk_Central, Topic.TopicKind.tk_Floating, Topic.TopicKind.tk_Callout), b_NewIds, h_Used)
                End Select
            Next
        End Sub

        Private Sub p_ReadTopicList(ByVal m_Parent As Topic, ByVal o_List As XmlElement, ByVal e_Kind As Topic.TopicKind, ByVal b_NewIds As Boolean, ByVal h_Used As HashSet(Of System.Guid))
            For Each o_Node As XmlNode In o_List.ChildNodes
                If f_Ap(o_Node, "Topic") Then
                    Dim m_Child As New Topic(m_Parent.Document, e_Kind, m_Parent)
                    m_Parent.f_ListOf(e_Kind).Add(m_Child)
                    p_ReadTopicElement(m_Child, CType(o_Node, XmlElement), b_NewIds, h_Used)
                End If
            Next
        End Sub

        Private Sub p_ReadColor(ByVal o_Color As TopicColor, ByVal s_Value As String)
            Dim i_Color As Integer
            If f_ParseColor(s_Value, i_Color) Then
                o_Color.ValueValue = i_Color
                o_Color.IsAutomatic = False
            End If
        End Sub

        Private Sub p_ReadTask(ByVal o_Task As Task, ByVal o_Element As XmlElement)
            Dim i_Value As Integer
            Dim s_Value As String = f_Attribute(o_Element, "TaskPercentage")
            If s_Value IsNot Nothing AndAlso Integer.TryParse(s_Value.Trim, NumberStyles.Integer, CultureInfo.InvariantCulture, i_Value) Then o_Task.CompleteValue = i_Value
            s_Value = f_Attribute(o_Element, "TaskPriority")
            If s_Value IsNot Nothing AndAlso s_Value.StartsWith(T_PriorityUrn) AndAlso Integer.TryParse(s_Value.Substring(T_PriorityUrn.Length), NumberStyles.Integer, CultureInfo.InvariantCulture, i_Value) Then
                If i_Value >= 1 AndAlso i_Value <= 9 Then o_Task.PriorityValue = CType(i_Value, MmTaskPriority)
            End If
            s_Value = f_Attribute(o_Element, "Resources")
            If s_Value IsNot Nothing Then o_Task.ResourcesValue = s_Value
            o_Task.StartDateValue = f_ParseDate(f_Attribute(o_Element, "StartDate"))
            o_Task.DueDateValue = f_ParseDate(f_Attribute(o_Element, "DeadlineDate"))
        End Sub

        Private Sub p_ReadBusinessData(ByVal m_Topic As Topic, ByVal o_Element As XmlElement)
            m_Topic.BusinessTypeUriValue = o_Element.GetAttribute("Uri")
            With m_Topic.DataContainerValue
                .VisibleValue = f_ParseBool(f_Attribute(o_Element, "Visible"), True)
                .ResizableValue = f_ParseBool(f_Attribute(o_Element, "Resizable"), True)
                Dim i_Mode As Integer
                If Integer.TryParse(o_Element.GetAttribute("ViewMode"), i_Mode) Then .CustomProperties.ViewModeValue = CType(i_Mode, MmCustomPropertiesViewMode)
                For Each o_Node As XmlNode In o_Element.ChildNodes
                    If f_Ap(o_Node, "CustomProperty") Then
                        Dim o_Property As XmlElement = CType(o_Node, XmlElement)
                        .CustomProperties.Values(o_Property.GetAttribute("Uri")) = f_ReadValue(o_Property.GetAttribute("Type"), o_Property.GetAttribute("Value"))
                    End If
                Next
            End With
        End Sub

        Private Function f_ReadValue(ByVal s_Type As String, ByVal s_Value As String) As Object
            Select Case s_Type
                Case "Boolean"
                    Return XmlConvert.ToBoolean(s_Value)
                Case "Integer"
                    Return XmlConvert.ToInt32(s_Value)
                Case "Double"
                    Return XmlConvert.ToDouble(s_Value)
                Case "Date"
                    Return f_ParseDate(s_Value)
                Case Else
                    Return s_Value
            End Select
        End Function

#End Region

    End Module

End Namespace
