Partial Class ImageWorker
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MyImage As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents ImageCheckedListBox As System.Windows.Forms.ListView
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Caption As System.Windows.Forms.Button
    Friend WithEvents SelectAllButton As System.Windows.Forms.Button
    Friend WithEvents DeselectAllButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MyImage = New System.Windows.Forms.PictureBox
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.OK = New System.Windows.Forms.Button
        Me.ImageCheckedListBox = New System.Windows.Forms.ListView
        Me.Caption = New System.Windows.Forms.Button
        Me.SelectAllButton = New System.Windows.Forms.Button
        Me.DeselectAllButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'MyImage
        '
        Me.MyImage.Location = New System.Drawing.Point(696, 16)
        Me.MyImage.Name = "MyImage"
        Me.MyImage.Size = New System.Drawing.Size(48, 48)
        Me.MyImage.TabIndex = 1
        Me.MyImage.TabStop = False
        '
        'ImageList
        '
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'OK
        '
        Me.OK.Location = New System.Drawing.Point(272, 376)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(105, 23)
        Me.OK.TabIndex = 2
        Me.OK.Text = "&Close"
        '
        'ImageCheckedListBox
        '
        Me.ImageCheckedListBox.CheckBoxes = True
        Me.ImageCheckedListBox.Location = New System.Drawing.Point(8, 8)
        Me.ImageCheckedListBox.Name = "ImageCheckedListBox"
        Me.ImageCheckedListBox.Size = New System.Drawing.Size(369, 330)
        Me.ImageCheckedListBox.TabIndex = 3
        Me.ImageCheckedListBox.View = System.Windows.Forms.View.Details
        '
        'Caption
        '
        Me.Caption.Location = New System.Drawing.Point(272, 344)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(105, 23)
        Me.Caption.TabIndex = 4
        Me.Caption.Text = "&Add Captions"
        '
        'SelectAllButton
        '
        Me.SelectAllButton.Location = New System.Drawing.Point(8, 344)
        Me.SelectAllButton.Name = "SelectAllButton"
        Me.SelectAllButton.Size = New System.Drawing.Size(105, 23)
        Me.SelectAllButton.TabIndex = 5
        Me.SelectAllButton.Text = "&Select All"
        '
        'DeselectAllButton
        '
        Me.DeselectAllButton.Location = New System.Drawing.Point(139, 344)
        Me.DeselectAllButton.Name = "DeselectAllButton"
        Me.DeselectAllButton.Size = New System.Drawing.Size(105, 23)
        Me.DeselectAllButton.TabIndex = 6
        Me.DeselectAllButton.Text = "&Deselect All"
        '
        'ImageWorker
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(386, 406)
        Me.Controls.Add(Me.DeselectAllButton)
        Me.Controls.Add(Me.SelectAllButton)
        Me.Controls.Add(Me.Caption)
        Me.Controls.Add(Me.ImageCheckedListBox)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.MyImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ImageWorker"
        Me.Text = "Image Worker"
        Me.ResumeLayout(False)

    End Sub

End Class
