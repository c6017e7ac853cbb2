' Stand-in for Word's type library: one document held in memory, made of picture files and captions.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word

    Public Enum WdSelectionType
        wdNoSelection = 0
        wdSelectionIP = 1
        wdSelectionNormal = 2
        wdSelectionFrame = 3
        wdSelectionColumn = 4
        wdSelectionRow = 5
        wdSelectionBlock = 6
        wdSelectionInlineShape = 7
        wdSelectionShape = 8
    End Enum

    Public Enum WdCaptionPosition
        wdCaptionPositionAbove = 0
        wdCaptionPositionBelow = 1
    End Enum

    Public Enum WdInlineShapeType
        wdInlineShapePicture = 3
    End Enum

    Public Class Application
        Public ReadOnly ActiveDocument As New Document
        Public ReadOnly Selection As Selection = ActiveDocument.Selection
        Public ReadOnly CommandBars As New CommandBars
    End Class

    Public Class Document
        ' Pictures and captions, in document order.
        Friend ReadOnly Items As New List(Of Object)
        Friend ReadOnly Selection As New Selection(Me)
        Public ReadOnly InlineShapes As New Pictures(Of InlineShape)(Me)
        Public ReadOnly Shapes As New Pictures(Of Shape)(Me)

        ' The pictures in order, each with its captions, captions numbered per label.
        Public ReadOnly Property Text As String
            Get
                Dim numbers As New Dictionary(Of String, Integer)
                Dim lines As New List(Of String)
                For Each item In Items
                    Dim caption = TryCast(item, Caption)
                    If caption Is Nothing Then
                        lines.Add(item.ToString())
                    Else
                        Dim number As Integer
                        numbers.TryGetValue(caption.Label, number)
                        numbers(caption.Label) = number + 1
                        lines.Add(If(caption.ExcludeLabel, "", caption.Label & " ") & (number + 1) & caption.Title)
                    End If
                Next
                Return String.Join(Environment.NewLine, lines)
            End Get
        End Property
    End Class

    Friend Class Caption
        Public Label, Title As String
        Public ExcludeLabel As Boolean
    End Class

    Public MustInherit Class Picture
        Friend Document As Document
        Friend FileName As String

        Public Sub [Select]()
            Document.Selection.Item = Me
        End Sub

        Public Overrides Function ToString() As String
            Return "[" & TypeName(Me) & ": " & IO.Path.GetFileName(FileName) & "]"
        End Function
    End Class

    Public Class InlineShape
        Inherits Picture

        Public ReadOnly Property Type As WdInlineShapeType = WdInlineShapeType.wdInlineShapePicture
    End Class

    Public Class Shape
        Inherits Picture

        Public ReadOnly Property Type As MsoShapeType = MsoShapeType.msoPicture
    End Class

    ' The pictures of one kind, numbered from 1.
    Public Class Pictures(Of T As {Picture, New})
        Implements IEnumerable
        Private ReadOnly document As Document

        Friend Sub New(ByVal document As Document)
            Me.document = document
        End Sub

        Private Function List() As List(Of T)
            Return document.Items.OfType(Of T)().ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ' Raises an error when there is no picture with that number.
        Public Function Item(ByVal index As Integer) As T
            Return List(index - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function

        ''' <summary>
        ''' FileName is the only argument used, so the picture always goes to the end of the
        ''' document. Word instead inserts an inline picture at its Range argument and places a
        ''' floating one by its Left and Top.
        ''' </summary>
        Public Function AddPicture(ByVal FileName As String) As T
            Dim picture As New T With {.Document = document, .FileName = FileName}
            document.Items.Add(picture)
            Return picture
        End Function
    End Class

    Public Class Selection
        ' The picture selected; Nothing is the insertion point.
        Friend Item As Picture
        Private ReadOnly document As Document

        Friend Sub New(ByVal document As Document)
            Me.document = document
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(Me, Item)
            End Get
        End Property

        Public ReadOnly Property Type As WdSelectionType
            Get
                If TypeOf Item Is InlineShape Then Return WdSelectionType.wdSelectionInlineShape
                If TypeOf Item Is Shape Then Return WdSelectionType.wdSelectionShape
                ' Only three values ever come back, since this stub holds no text to select; Word
                ' also reports wdSelectionNormal and the other kinds for text selections.
                Return WdSelectionType.wdSelectionIP
            End Get
        End Property

        ' Puts the selected picture on the clipboard: as a Bitmap, and an enhanced metafile's handle under its format.
        ' Raises an error while another window holds the clipboard open.
        Public Sub CopyAsPicture()
            Dim image = System.Drawing.Image.FromFile(Item.FileName)
            If Not OpenClipboard(IntPtr.Zero) Then Throw New ExternalException("The clipboard is in use.")
            Dim data As New DataObject
            data.SetData(GetType(Bitmap), New Bitmap(image))
            Clipboard.SetDataObject(data)
            EmptyClipboard()
            If TypeOf image Is Metafile Then SetClipboardData(CF_ENHMETAFILE, DirectCast(image, Metafile).GetHenhmetafile())
            CloseClipboard()
        End Sub

        Public Sub InsertCaption(ByVal Label As String, ByVal Title As String, ByVal TitleAutoText As String, ByVal Position As WdCaptionPosition, ByVal ExcludeLabel As Boolean)
            ' TitleAutoText is ignored here. At the insertion point IndexOf gives -1, which
            ' becomes 0 with either Position, so the caption goes to the document's start; Word
            ' puts it where the insertion point is.
            Dim index = document.Items.IndexOf(Item) + If(Position = WdCaptionPosition.wdCaptionPositionBelow, 1, 0)
            document.Items.Insert(Math.Max(index, 0), New Caption With {.Label = Label, .Title = Title, .ExcludeLabel = ExcludeLabel})
        End Sub

        Private Const CF_ENHMETAFILE As Integer = 14
        Private Declare Function OpenClipboard Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean
        Private Declare Function CloseClipboard Lib "user32.dll" () As Boolean
        Private Declare Function EmptyClipboard Lib "user32.dll" () As Boolean
        Private Declare Function SetClipboardData Lib "user32.dll" (ByVal uFormat As Integer, ByVal hMem As IntPtr) As IntPtr
    End Class

    Public Class Range
        Private ReadOnly selection As Selection
        Private ReadOnly item As Picture

        Friend Sub New(ByVal selection As Selection, ByVal item As Picture)
            Me.selection = selection
            Me.item = item
        End Sub

        Public Sub [Select]()
            selection.Item = item
        End Sub
    End Class

End Namespace
