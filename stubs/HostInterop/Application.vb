' Stand-in for the mind-mapping host: its application object, the root the add-in is given in
' OnConnection, with the host's services (events, commands, ribbon, task panes, option panes,
' business types, options and library folders). The documents come from the document model.

Namespace Mindjet.MindManager.Interop

    Public Class Application

        Private ReadOnly m__Documents As Documents
        Private ReadOnly m__Events As New EventManager()
        Private ReadOnly m__Commands As New Commands()
        Private ReadOnly m__Ribbon As New Ribbon()
        Private ReadOnly m__TaskPanes As New TaskPanes()
        Private ReadOnly m__OptionPanes As New OptionPanes()
        Private ReadOnly m__Options As New Options()
        Private ReadOnly m__BusinessTypeRegistry As New BusinessTypeRegistry()
        Private ReadOnly d__Paths As New Dictionary(Of MmDirectory, String)

        ''' <summary>
        ''' The host's folder under the user's profile, and its library folders inside it, are
        ''' created here, as the host creates them at start.
        ''' </summary>
        Public Sub New()
            Dim s_Base As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Mind Map Host")
            Dim s_Library As String = IO.Path.Combine(s_Base, "Library")
            d__Paths(MmDirectory.mmDirectoryApplication) = s_Base
            d__Paths(MmDirectory.mmDirectoryBackgroundImages) = IO.Path.Combine(s_Library, "Background Images")
            d__Paths(MmDirectory.mmDirectoryIcons) = IO.Path.Combine(s_Library, "Icons")
            d__Paths(MmDirectory.mmDirectoryImages) = IO.Path.Combine(s_Library, "Images")
            d__Paths(MmDirectory.mmDirectoryMapMarkerLists) = IO.Path.Combine(s_Library, "Map Marker Lists")
            d__Paths(MmDirectory.mmDirectoryMapParts) = IO.Path.Combine(s_Library, "Map Parts")
            d__Paths(MmDirectory.mmDirectoryShapes) = IO.Path.Combine(s_Library, "Shapes")
            d__Paths(MmDirectory.mmDirectoryStyles) = IO.Path.Combine(s_Library, "Styles")
            d__Paths(MmDirectory.mmDirectoryTemplates) = IO.Path.Combine(s_Library, "Templates")
            For Each s_Path As String In d__Paths.Values
                IO.Directory.CreateDirectory(s_Path)
            Next
            m__Documents = New Documents(Me)
        End Sub

        ''' <summary>
        ''' One collection of the open documents; every document the stand-in opens is visible, so
        ''' VisibleOnly selects the same documents.
        ''' </summary>
        Public ReadOnly Property Documents(Optional VisibleOnly As Boolean = False) As Documents
            Get
                Return m__Documents
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As Document
            Get
                Return m__Documents.ActiveDocument
            End Get
        End Property

        Public ReadOnly Property Events As EventManager
            Get
                Return m__Events
            End Get
        End Property

        Public ReadOnly Property Commands As Commands
            Get
                Return m__Commands
            End Get
        End Property

        Public ReadOnly Property Ribbon As Ribbon
            Get
                Return m__Ribbon
            End Get
        End Property

        Public ReadOnly Property TaskPanes As TaskPanes
            Get
                Return m__TaskPanes
            End Get
        End Property

        Public ReadOnly Property OptionPanes As OptionPanes
            Get
                Return m__OptionPanes
            End Get
        End Property

        Public ReadOnly Property Options As Options
            Get
                Return m__Options
            End Get
        End Property

        Public ReadOnly Property BusinessTypeRegistry As BusinessTypeRegistry
            Get
                Return m__BusinessTypeRegistry
            End Get
        End Property

        Public ReadOnly Property Path(Directory As MmDirectory) As String
            Get
                Return d__Paths(Directory)
            End Get
        End Property

        ''' <summary>
        ''' The host's version, "major.minor.build".
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return "21.1.0"
            End Get
        End Property

        ''' <summary>
        ''' Host side: fires every enabled sink registered for EventFlag that wants events at
        ''' this Time. The document model raises document and object events through this, the
        ''' host's message loop raises mmEventFlagIdle.
        ''' </summary>
        Public Sub RaiseHostEvent(EventFlag As MmEventFlag, Time As MmEventTime, Source As Object)
            m__Events.Raise(EventFlag, Time, Source)
        End Sub

    End Class

    ''' <summary>
    ''' The host's options; the user name is the login name of the user.
    ''' </summary>
    Public Class Options

        Friend Sub New()
        End Sub

        Public ReadOnly Property UserName As String
            Get
                Return Environment.UserName
            End Get
        End Property

    End Class

    ''' <summary>
    ''' An exception an add-in handler throws is written to the console and the host goes on,
    ''' as a COM host does with a failed call into an add-in.
    ''' </summary>
    Friend Module HostConsole

        Friend Sub p_ReportHandlerError(ByVal s_Where As String, ByVal ex As Exception)
            Console.WriteLine("Add-in handler failed in {0}: {1}", s_Where, ex.ToString())
        End Sub

    End Module

End Namespace
