' Stand-in for Word, the program that loads the add-in: it opens a document made of the picture files
' on its command line (-f before one makes it floating), loads the add-in by its ProgId as Word does at
' its start, and shows the Standard bar and the document's text.
Imports System.Windows.Forms
Imports Extensibility
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

Module WordHost
    Private ReadOnly app As New Word.Application
    Private ReadOnly toolbar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Private ReadOnly documentText As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True}
    Private custom As Array = New Object() {}

    Sub Main(ByVal args() As String)
        Dim floating = False
        For Each arg In args
            If arg = "-f" Then
                floating = True
            ElseIf floating Then
                app.ActiveDocument.Shapes.AddPicture(arg)
                floating = False
            Else
                app.ActiveDocument.InlineShapes.AddPicture(arg)
            End If
        Next

        Dim addIn As IDTExtensibility2 = CreateObject("MyAddin1.Connect")
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)

        ' Word's COM Add-Ins dialog: unchecking unloads the add-in, checking loads it again.
        Dim loaded As New CheckBox With {.Text = "MyAddin1.Connect", .Checked = True, .Dock = DockStyle.Bottom}
        AddHandler loaded.CheckedChanged,
            Sub()
                If loaded.Checked Then
                    addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, Nothing, custom)
                Else
                    addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
                End If
                Redraw()
            End Sub

        Dim window As New Form With {.Text = "Word", .Width = 480, .Height = 360}
        window.Controls.AddRange({documentText, toolbar, loaded})
        AddHandler window.FormClosed,
            Sub()
                addIn.OnBeginShutdown(custom)
                addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
                Console.WriteLine(app.ActiveDocument.Text)
            End Sub
        Redraw()
        Application.Run(window)
    End Sub

    ' Draws the Standard bar's visible controls and the document's text again.
    Private Sub Redraw()
        toolbar.Controls.Clear()
        For Each control As CommandBarButton In app.CommandBars.Item("Standard").Controls
            If control.Visible Then
                Dim button As New Button With {.Text = control.Caption, .AutoSize = True}
                AddHandler button.Click,
                    Sub()
                        control.Execute()
                        Redraw()
                    End Sub
                toolbar.Controls.Add(button)
            End If
        Next
        documentText.Text = app.ActiveDocument.Text
    End Sub
End Module
