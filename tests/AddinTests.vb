Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports Xunit
Imports Word = Microsoft.Office.Interop.Word

' The add-in as Word loads it, on a document of two inline pictures and one floating EMF picture.
Public Class AddinTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with its own document and
    ''' Standard bar, with no caption or selection left over from another test.
    ''' </summary>
    Private ReadOnly app As New Word.Application
    ''' <summary>
    ''' The add-in is created through its ProgId, as the host does, so the tests can only run once
    ''' the Connect class is registered under that name for COM.
    ''' </summary>
    Private ReadOnly addIn As IDTExtensibility2 = CreateObject("MyAddin1.Connect")
    Private custom As Array = New Object() {}
    ''' <summary>
    ''' The sample pictures are read from a samples folder beside the test assembly, so they must be
    ''' copied there with the build.
    ''' </summary>
    Private ReadOnly folder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples")

    ''' <summary>
    ''' Document order is blue.png inline, drawing.emf floating, then green.png inline. This makes
    ''' InlineShapes 1 and 2 the two PNGs and Shapes 1 the EMF, and Text lists the pictures in that
    ''' order.
    ''' </summary>
    Public Sub New()
        app.ActiveDocument.InlineShapes.AddPicture(IO.Path.Combine(folder, "blue.png"))
        app.ActiveDocument.Shapes.AddPicture(IO.Path.Combine(folder, "drawing.emf"))
        app.ActiveDocument.InlineShapes.AddPicture(IO.Path.Combine(folder, "green.png"))
    End Sub

    Private Sub Load(ByVal addIn As IDTExtensibility2, ByVal mode As ext_ConnectMode)
        addIn.OnConnection(app, mode, Nothing, custom)
        ' Only a start-up connection is followed by OnStartupComplete, as in the host; a later
        ' load, as from the COM Add-Ins check box, gets OnConnection alone.
        If mode = ext_ConnectMode.ext_cm_Startup Then addIn.OnStartupComplete(custom)
    End Sub

    Private Function CaptionTools() As List(Of CommandBarButton)
        ' Callers apply Single to this list, so zero buttons or two buttons with that caption fail
        ' the test.
        Return app.CommandBars.Item("Standard").Controls.Cast(Of CommandBarButton)().Where(Function(b) b.Caption = "Caption Tool").ToList()
    End Function

    ' Presses the add-in's button and runs act on Image Worker once it is open; message boxes are closed
    ' as they come up and their texts returned.
    Private Function Press(ByVal act As Action(Of Form, ListView)) As List(Of String)
        ' Messages, failure and opened are written by the timer and read after Execute returns;
        ' they are the only link between the test and the open windows.
        Dim messages As New List(Of String)
        Dim failure As Exception = Nothing
        Dim opened = False
        ' A Windows Forms timer ticks only while this thread pumps messages. Ticks therefore come
        ' during Execute only if the code it runs shows a form that runs its own message loop.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' The open forms are copied first because closing a form inside the loop changes
                ' Application.OpenForms.
                For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    ' Mono's message box keeps its text in msgbox_text.
                    Dim message = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    ' Any form with that field is treated as a message box: its text is kept and
                    ' the box is closed, so it never blocks the test.
                    If message IsNot Nothing Then
                        messages.Add(message.GetValue(form))
                        form.Close()
                    ElseIf TypeOf form Is ImageWorker AndAlso Not opened Then
                        opened = True
                        ' BeginInvoke queues act to run after this tick returns, on the form's
                        ' thread, with the form already shown.
                        form.BeginInvoke(New MethodInvoker(
                            Sub()
                                Try
                                    ' The list passed to act is the control named
                                    ' ImageCheckedListBox; if no control has that name, act gets
                                    ' Nothing.
                                    act(form, form.Controls("ImageCheckedListBox"))
                                Catch ex As Exception
                                    ' A failing assertion is kept here and rethrown after Execute
                                    ' returns, so it fails the test from the test's own call
                                    ' rather than inside the form's message loop.
                                    failure = ex
                                End Try
                                ' The form is closed even after a failure, so Execute can return
                                ' instead of waiting on an open window.
                                form.Close()
                            End Sub))
                    End If
                Next
            End Sub
        timer.Start()
        CaptionTools.Single().Execute()
        ' The timer is disposed so it stops looking for windows once the press is over.
        timer.Dispose()
        Assert.True(opened, "Image Worker did not open")
        If failure IsNot Nothing Then Throw failure
        Return messages
    End Function

    Private Shared Sub Click(ByVal form As Form, ByVal button As String)
        ' The button is found by its Name; if no button has that name, DirectCast gives Nothing
        ' and PerformClick throws.
        DirectCast(form.Controls(button), Button).PerformClick()
    End Sub

    <Theory>
    <InlineData(ext_ConnectMode.ext_cm_Startup)>
    <InlineData(ext_ConnectMode.ext_cm_AfterStartup)>
    Public Sub LoadingPutsOneCaptionToolButtonOnTheStandardBar(ByVal mode As ext_ConnectMode)
        Load(addIn, mode)
        ' A second add-in finds the button already there.
        Load(New Connect, mode)
        ' After two loads there must be exactly one button, so the second Connect has to reuse the
        ' existing button rather than add another.
        Dim button = CaptionTools.Single()
        Assert.Equal(MsoButtonStyle.msoButtonCaption, button.Style)
        Assert.True(button.Visible)
    End Sub

    <Fact>
    Public Sub UnloadingAndShuttingDownLeaveNoButton()
        Load(addIn, ext_ConnectMode.ext_cm_Startup)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
        Assert.Empty(CaptionTools)

        ' The second round loads after start-up and then unloads in the host's shutdown order,
        ' OnBeginShutdown then OnDisconnection; both ways of unloading must remove the button.
        Load(addIn, ext_ConnectMode.ext_cm_AfterStartup)
        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        Assert.Empty(CaptionTools)
    End Sub

    ' A floating picture that isn't a metafile gets an empty thumbnail, and the clipboard is free for the next one.
    <Fact>
    Public Sub ButtonOpensImageWorkerListingEveryPicture()
        ' These two floating pictures make the list inline #1 and #2, then floating #1
        ' drawing.emf, #2 green.png and #3 drawing.emf.
        app.ActiveDocument.Shapes.AddPicture(IO.Path.Combine(folder, "green.png"))
        app.ActiveDocument.Shapes.AddPicture(IO.Path.Combine(folder, "drawing.emf"))
        Load(addIn, ext_ConnectMode.ext_cm_Startup)
        Dim messages = Press(Sub(form, list)
                  Assert.Equal({"Inline shape, index #1 wdInlineShapePicture", "Inline shape, index #2 wdInlineShapePicture", "Noninline shape, index #1 msoPicture",
                                "Noninline shape, index #2 msoPicture", "Noninline shape, index #3 msoPicture"},
                               list.Items.Cast(Of ListViewItem)().Select(Function(row) row.Text & " " & row.SubItems(1).Text))
                  ' A thumbnail counts as empty when its pixel at (8, 8) is fully transparent.
                  ' Only the fourth row, the floating PNG, is expected to be empty.
                  Assert.Equal({True, True, True, False, True},
                               list.Items.Cast(Of ListViewItem)().Select(Function(row) DirectCast(list.SmallImageList.Images(row.ImageIndex), Bitmap).GetPixel(8, 8).A > 0))
              End Sub)
        ' No message box may appear: the floating PNG comes after the first floating EMF and is
        ' followed by another EMF, and neither may report an error.
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub SelectAllAndDeselectAllCheckEveryRow()
        Load(addIn, ext_ConnectMode.ext_cm_Startup)
        Press(Sub(form, list)
                  Click(form, "SelectAllButton")
                  ' The default document has three pictures, so Select All checks all three rows.
                  Assert.Equal(3, list.CheckedItems.Count)
                  Click(form, "DeselectAllButton")
                  Assert.Equal(0, list.CheckedItems.Count)
              End Sub)
    End Sub

    <Fact>
    Public Sub AddCaptionsNumbersTheCheckedPicturesInDocumentOrder()
        Load(addIn, ext_ConnectMode.ext_cm_Startup)
        Dim messages = Press(Sub(form, list)
                                 ' Rows 1 and 2 are drawing.emf and green.png. Each caption goes
                                 ' below its picture, and Text numbers them by position: Figure 1
                                 ' after drawing.emf, Figure 2 after green.png.
                                 list.Items(1).Checked = True
                                 list.Items(2).Checked = True
                                 Click(form, "Caption")
                                 Click(form, "DeselectAllButton")
                                 ' With nothing checked, this second press must only show the
                                 ' message below and add no caption.
                                 Click(form, "Caption")
                             End Sub)
        Assert.Equal({"[InlineShape: blue.png]", "[Shape: drawing.emf]", "Figure 1", "[InlineShape: green.png]", "Figure 2"},
                     app.ActiveDocument.Text.Split({Environment.NewLine}, StringSplitOptions.None))
        Assert.Equal({"Check one or more images to add a caption to."}, messages)
    End Sub

    <Fact>
    Public Sub CloseSelectsAgainWhatWasSelectedAndCloses()
        Load(addIn, ext_ConnectMode.ext_cm_Startup)
        Press(Sub(form, list)
                  ' While Image Worker is open the selection is a floating picture, although the
                  ' document started at the insertion point.
                  Assert.Equal(Word.WdSelectionType.wdSelectionShape, app.Selection.Type)
                  Click(form, "OK")
                  Assert.False(form.Visible)
              End Sub)
        ' After OK the selection is back at the insertion point it held before the button was
        ' pressed.
        Assert.Equal(Word.WdSelectionType.wdSelectionIP, app.Selection.Type)
    End Sub
End Class
