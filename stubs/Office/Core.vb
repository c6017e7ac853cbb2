' Stand-in for Office's command bars: the toolbars Word holds, and their buttons.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    Public Enum MsoShapeType
        msoPicture = 13
    End Enum

    Public Class CommandBars
        Private ReadOnly bars As New Dictionary(Of String, CommandBar) From {{"Standard", New CommandBar}}

        Public Function Item(ByVal name As String) As CommandBar
            Return bars(name)
        End Function
    End Class

    Public Class CommandBar
        Public ReadOnly Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Private ReadOnly buttons As New List(Of CommandBarButton)

        ' Raises an error when no control has that caption.
        Public Function Item(ByVal caption As String) As CommandBarButton
            Return buttons.First(Function(b) b.Caption = caption)
        End Function

        ''' <summary>
        ''' Every argument is ignored here, so the button always goes last and Temporary has no
        ''' effect; Office inserts it before the control numbered Before and deletes a Temporary
        ''' control when the host closes.
        ''' </summary>
        Public Function Add(ByVal Type As Object, ByVal Id As Object, ByVal Parameter As Object, ByVal Before As Object, ByVal Temporary As Object) As CommandBarButton
            Dim button As New CommandBarButton(buttons)
            buttons.Add(button)
            Return button
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return buttons.GetEnumerator()
        End Function
    End Class

    Public Class CommandBarButton
        Public Caption, Tag, OnAction As String
        Public Style As MsoButtonStyle
        Public Visible As Boolean
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Private ReadOnly bar As List(Of CommandBarButton)

        Friend Sub New(ByVal bar As List(Of CommandBarButton))
            Me.bar = bar
        End Sub

        Public Sub Delete()
            bar.Remove(Me)
        End Sub

        ' Word raises Click when the button is pressed.
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

End Namespace
