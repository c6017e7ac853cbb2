Imports Word = Microsoft.Office.Interop.Word
Imports Office = Microsoft.Office.Core
Imports System.Windows.Forms
Imports System.Drawing

Public Class ImageWorker

    Private wordApp As Word.Application
    Private rangeStart As Word.Range

    Public Sub New(ByRef applicationObject As Object)
        ' Initialize classwide objects.
        wordApp = CType(applicationObject, Word.Application)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Captured before the list is built, because listing selects every shape in turn. OK_Click
        ' selects this range again to put the cursor back.
        rangeStart = wordApp.Selection.Range
        PutImagesInChecklist()
    End Sub

    Private Function GetSelectionType(ByVal sel As Word.Selection) As String

        Select Case sel.Type
            Case Word.WdSelectionType.wdSelectionBlock
                Return "block"
            Case Word.WdSelectionType.wdSelectionColumn
                Return "column"
            Case Word.WdSelectionType.wdSelectionFrame
                Return "frame"
            Case Word.WdSelectionType.wdSelectionInlineShape
                Return "inline shape"
            Case Word.WdSelectionType.wdSelectionIP
                Return "insertion point"
            Case Word.WdSelectionType.wdSelectionNormal
                Return "normal text"
            Case Word.WdSelectionType.wdNoSelection
                Return "no selection"
            Case Word.WdSelectionType.wdSelectionRow
                Return "row"
            Case Else
                Return "(unknown)"
        End Select
    End Function

    Private Function GetShapeType(ByVal shape As Word.Shape) As String
        Return shape.Type.ToString()
    End Function

    ''' <summary>
    ''' Standard Windows clipboard format number for an enhanced metafile.
    ''' </summary>
    Private Const CF_ENHMETAFILE As Integer = 14

    Private Sub GetShapeBitmap(ByRef shape As Word.Shape, ByRef bmp As Bitmap)
        Dim bResult As Boolean
        Dim hpict As IntPtr
        Dim metaFile As Imaging.Metafile

        ' CopyAsPicture acts on the selection, so the shape must be selected first.
        shape.Select()

        '--Copy the shape image to the clipboard.
        wordApp.Selection.CopyAsPicture()

        '--Open the Clipboard and obtain the needed shape.
        bResult = ClipboardAPI.OpenClipboard(Me.Handle)

        '--Get the data from the picture clipboard.
        If bResult = True Then
            ' When the clipboard cannot be opened or holds no metafile, hpict stays zero and bmp
            ' is left unset, so the caller adds an empty image.
            bResult = ClipboardAPI.IsClipboardFormatAvailable(CF_ENHMETAFILE)

            If bResult <> False Then
                hpict = ClipboardAPI.GetClipboardData(CF_ENHMETAFILE)

            End If
        End If

        '--If data has been obtained from the Clipboard...
        If IntPtr.Zero.Equals(hpict) = False Then
            '--Convert the handle to a Metafile object; the clipboard keeps the handle.
            metaFile = New Imaging.Metafile(hpict, False)

            Me.MyImage.Image = metaFile
            ' Scaled to 20 by 20 here; the image list stores its images at 16 by 16.
            bmp = New Bitmap(metaFile, 20, 20)
        End If

        '--Close the Clipboard to unlock it.
        ClipboardAPI.CloseClipboard()
    End Sub

    ''' <summary>
    ''' Inline shapes are read through the managed clipboard as a bitmap; when no bitmap is present
    ''' an empty image is added for this shape, so each row keeps its own image.
    ''' </summary>
    Private Sub AddInlineShapeToImageList(ByVal inlineShape As Word.InlineShape)

        inlineShape.Select()
        wordApp.Selection.CopyAsPicture()

        Dim dataObj As IDataObject
        Dim bmp As Bitmap

        dataObj = Clipboard.GetDataObject()

        If dataObj.GetDataPresent(GetType(System.Drawing.Bitmap)) Then
            bmp = CType(dataObj.GetData(GetType(System.Drawing.Bitmap)), Bitmap)
            Me.ImageList.Images.Add(bmp)
        Else
            Me.ImageList.Images.Add(New Bitmap(1, 1))
        End If
    End Sub

    ''' <summary>
    ''' Floating shapes go through the Win32 clipboard as an enhanced metafile instead.
    ''' </summary>
    Private Sub AddShapeToImageList(ByVal shape As Word.Shape)

        Dim bmp As Bitmap

        GetShapeBitmap(shape, bmp)

        If Not bmp Is Nothing Then
            Me.ImageList.Images.Add(bmp)
        Else
            Me.ImageList.Images.Add(New Bitmap(1, 1))
        End If
    End Sub

    Private Sub PutImagesInChecklist()
        Dim i As Integer
        Dim shapeCount As Integer
        Dim inlineCount As Integer

        Dim doc As Word.Document = wordApp.ActiveDocument

        If ImageCheckedListBox.Columns.Count = 0 Then
            ImageCheckedListBox.Columns.Add("Image", 200, HorizontalAlignment.Left)
            ImageCheckedListBox.Columns.Add("Type", 200, HorizontalAlignment.Left)
        End If

        Dim item As System.Windows.Forms.ListViewItem
        For Each item In ImageCheckedListBox.Items
            item.Remove()
        Next

        Dim totalCount As Integer = doc.InlineShapes.Count + doc.Shapes.Count

        Dim InlineEnumerator As System.Collections.IEnumerator = doc.InlineShapes.GetEnumerator
        Dim shapeEnumerator As System.Collections.IEnumerator

        ' Dim with an upper bound gives totalCount + 1 slots. Inline entries fill 0 to inlineCount
        ' - 1 and floating shapes follow, so with 3 inline and 2 floating shapes the second
        ' floating shape lands at index 4.
        Dim textArray(totalCount) As String
        Dim typeArray(totalCount) As String

        Try
            inlineCount = 0
            shapeCount = 0

            While InlineEnumerator.MoveNext
                inlineCount = inlineCount + 1
                Dim shape As Word.InlineShape = DirectCast(InlineEnumerator.Current, Word.InlineShape)
                AddInlineShapeToImageList(shape)
                ' Caption_Click parses this text. The number after the last '#' is the 1-based
                ' collection index, and the 'Inline' prefix picks the collection; 'Noninline'
                ' fails that case-sensitive test.
                textArray(inlineCount - 1) = "Inline shape, index #" & inlineCount.ToString()
                typeArray(inlineCount - 1) = shape.Type.ToString()
            End While

            shapeEnumerator = doc.Shapes.GetEnumerator

            While shapeEnumerator.MoveNext
                shapeCount = shapeCount + 1
                Dim shape As Word.Shape = DirectCast(shapeEnumerator.Current, Word.Shape)
                AddShapeToImageList(shape)
                textArray(inlineCount + shapeCount - 1) = "Noninline shape, index #" & shapeCount.ToString()
                typeArray(inlineCount + shapeCount - 1) = shape.Type.ToString()
            End While
        Catch ex As Exception
            ' After an error the remaining slots stay Nothing, and the loop below stops at the
            ' first of them.
            MsgBox(ex.Message)
        End Try

        ImageCheckedListBox.SmallImageList = ImageList

        For i = 0 To totalCount - 1
            If textArray(i) Is Nothing Then Exit For
            ImageCheckedListBox.Items.Add(textArray(i))
            ImageCheckedListBox.Items(i).SubItems.Add(typeArray(i))
            ' The image list holds one image per row, in the same order.
            ImageCheckedListBox.Items(i).ImageIndex = i
        Next
    End Sub

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        rangeStart.Select()
        Me.Close()
    End Sub

    Private Sub Caption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Caption.Click

        Dim item As System.Windows.Forms.ListViewItem
        Dim str As String
        Dim start As Integer
        Dim selected As Boolean
        Dim shapeType As String
        Dim index As Integer
        Dim offset As Integer

        selected = False
        offset = 0

        For Each item In ImageCheckedListBox.Items

            If item.Checked Then
                selected = True

                shapeType = item.Text
                ' For 'Noninline shape, index #3' this yields 3.
                start = shapeType.LastIndexOf("#")
                str = shapeType.Substring(start + 1)
                index = CInt(str)

                If shapeType.StartsWith("Inline") Then
                    ' offset starts at 0 for each click and is shared by all checked inline items,
                    ' so an offset reached for one item shifts every later one.
                    SelectInlineShape(index, offset)
                Else
                    SelectShape(index)
                End If
                ' Word numbers the 'Figure' caption itself; ExcludeLabel False keeps the label in
                ' the caption text.
                wordApp.Selection.InsertCaption("Figure", "", "", Word.WdCaptionPosition.wdCaptionPositionBelow, False)

            End If
        Next

        If (selected = False) Then
            MsgBox("Check one or more images to add a caption to.")
        End If

    End Sub

    ''' <summary>
    ''' Each failed lookup adds offset to the index and retries until offset reaches 100. Starting
    ''' at index 2 with offset 0, the tries are 2, 3, 5, 8 and so on.
    ''' </summary>
    Private Sub SelectInlineShape(ByVal index As Integer, ByRef offset As Integer)
        index = index + offset
        Try
            Dim inlineShape As Word.InlineShape = wordApp.ActiveDocument.InlineShapes.Item(index)
            inlineShape.Select()
        Catch ex As Exception
            offset = offset + 1
            Dim offsetLimit As Integer = 100

            If offset < offsetLimit Then
                SelectInlineShape(index, offset)
            Else
                MsgBox(ex.Message)
            End If
        End Try
    End Sub

    Private Sub SelectShape(ByVal index As Integer)
        wordApp.ActiveDocument.Shapes.Item(index).Select()
    End Sub

    Private Sub SelectAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllButton.Click
        Dim item As System.Windows.Forms.ListViewItem
        For Each item In ImageCheckedListBox.Items

            If item.Checked = False Then
                item.Checked = True
            End If
        Next
    End Sub

    Private Sub DeselectAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeselectAllButton.Click

        Dim item As System.Windows.Forms.ListViewItem
        For Each item In ImageCheckedListBox.Items

            If item.Checked = True Then
                item.Checked = False
            End If
        Next
    End Sub

End Class
