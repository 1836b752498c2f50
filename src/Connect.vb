' Exposes the add-in to the MindManager host as a COM class that implements IDTExtensibility2.
' Each lifecycle callback passes its arguments unchanged to the matching Friend routine in
' ConnectFunctions, and CommandLine forwards to f_CommandLine. All state lives in that module, so
' this class holds nothing between calls.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Mindjet.MindManager.Interop

<Guid("519858FD-73AB-44AA-88D7-AA25AC05EBC8"), ProgId("ResultsManager3.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' The ProgId attribute on the class is written as a literal, so changing T_AddinProgIDBase
    ''' does not change the registered ProgId; keep the two in step.
    ''' </summary>
    Public Const T_AddinProgIDBase As String = "ResultsManager3"
    Public Const T_AddinProgIDAttr As String = T_AddinProgIDBase + ".Connect"
    Public Const T_AddInProgIDSuffix As String = ".1"

#Region "IDTExtensibility2 Implementation"

    Public Sub OnBeginShutdown(ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnBeginShutdown

        p_OnBeginShutdown(custom)

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) _
      Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

        p_OnAddInsUpdate(custom)

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnStartupComplete

        p_OnStartupComplete(custom)

    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, _
    ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnDisconnection

        p_OnDisconnection(RemoveMode, custom)

    End Sub

    Public Sub OnConnection(ByVal application As Object, _
            ByVal connectMode As Extensibility.ext_ConnectMode, _
            ByVal addInInst As Object, _
            ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnConnection

        p_OnConnection(application, connectMode, addInInst, custom)

    End Sub

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Returns the empty string for success, text starting with "!" for an error, or the requested
    ''' value.
    ''' </summary>
    Public Function CommandLine(ByVal i_CommandCode As Integer, ByVal i_CommandArg As Integer, _
                                ByVal s_Arg1 As String, ByVal s_Arg2 As String) As String

        CommandLine = f_CommandLine(i_CommandCode, i_CommandArg, s_Arg1, s_Arg2)

    End Function
#End Region

End Class
