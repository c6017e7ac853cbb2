' A Word command-bar add-in that puts a "Caption Tool" button on the Standard toolbar and opens
' the ImageWorker dialog when the button is clicked. The host calls OnConnection first, which
' stores the application object. OnStartupComplete then finds or creates the button, and the
' button's Click event reaches MyButton_Click through the WithEvents field. OnBeginShutdown and
' OnDisconnection remove the button again. ClipboardAPI declares the raw user32 clipboard calls.
Imports Microsoft.Office.Core
Imports Office = Microsoft.Office.Core
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Drawing

''' <summary>
''' The ProgId here is the same string that OnAction uses to bind the button back to this class.
''' </summary>
<GuidAttribute("D7232B36-C0A2-4A60-81C4-5057A73C3CA3"), _
ProgId("MyAddin1.Connect")> Public Class Connect
    Implements Extensibility.IDTExtensibility2
    ''' <summary>
    ''' WithEvents routes this button's Click to MyButton_Click, so assigning a new button moves the
    ''' handler with it.
    ''' </summary>
    Private WithEvents MyButton As Office.CommandBarButton

    Private applicationObject As Object
    Private addInInstance As Object

#Region "IDTExtensibility2 Members"
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        ' If MyButton is Nothing, Delete raises an error that is skipped here, and the field is
        ' still cleared.
        On Error Resume Next
        'make sure to delete the control 
        'when the connect is unloaded, 
        'otherwise you will get junk in your Word
        'environment

        MyButton.Delete()
        MyButton = Nothing

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        On Error Resume Next
        Dim CmdBars As Office.CommandBars
        Dim CmdBar As Office.CommandBar

        CmdBars = applicationObject.CommandBars
        CmdBar = CmdBars.Item("Standard")

        MyButton = CType(CmdBar.Controls.Item("Caption Tool"), CommandBarButton)

        ' * If control doesn't exist, create it.
        If MyButton Is Nothing Then
            MyButton = CType(CmdBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, _
             Missing.Value, Missing.Value, Missing.Value), Office.CommandBarButton)
            With MyButton
                .Caption = "Caption Tool"
                .Style = MsoButtonStyle.msoButtonCaption
                .Tag = "Caption Tool"
                .OnAction = "!<MyAddin1.Connect>"
                .Visible = True
            End With
        End If

        CmdBar = Nothing
        CmdBars = Nothing
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        On Error Resume Next
        ' The host raises OnBeginShutdown itself on shutdown, so it is called here only for other
        ' unload modes.
        If RemoveMode <> ext_DisconnectMode.ext_dm_HostShutdown Then
            OnBeginShutdown(custom)
        End If

        applicationObject = Nothing

    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        applicationObject = application
        addInInstance = addInInst

        ' After a late load the host raises no OnStartupComplete, so it is called here to create
        ' the button.
        If connectMode <> Extensibility.ext_ConnectMode.ext_cm_Startup Then
            OnStartupComplete(custom)
        End If
    End Sub

#End Region

    ' this is the handler for your button so clicking on the button will execute
    Private Sub MyButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MyButton.Click
        Dim MyForm As New ImageWorker(applicationObject)
        MyForm.ShowDialog()
        MyForm.Dispose()

    End Sub

End Class


''' <summary>
''' OpenClipboard must succeed before GetClipboardData, and CloseClipboard releases the lock for
''' other programs.
''' </summary>
Public Class ClipboardAPI

    Public Declare Function OpenClipboard Lib "user32.dll" ( _
ByVal hWnd As IntPtr) As Boolean

    Public Declare Function EmptyClipboard Lib "user32.dll" () _
  As Boolean

    Public Declare Function SetClipboardData Lib "user32.dll" ( _
  ByVal uFormat As Integer, ByVal hWnd As IntPtr) As IntPtr

    Public Declare Function CloseClipboard Lib "user32.dll" () _
  As Boolean

    Public Declare Function GetClipboardData Lib "user32.dll" ( _
  ByVal uFormat As Integer) As IntPtr

    Public Declare Function IsClipboardFormatAvailable Lib "user32.dll" ( _
  ByVal uFormat As Integer) As Int16

End Class
