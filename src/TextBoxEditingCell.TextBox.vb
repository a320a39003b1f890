' A TextBox that starts hidden and is used to edit grid cells, with Row naming the GridRow being
' edited. KeyPress swallows the Enter and Tab characters. KeyDown may first append an unfixed row,
' then moves editing backward or forward through GridDetail.
Partial Public Class TextBoxEditingCell
    Inherits TextBox

    Dim mRow As GridRow

    Public Sub New()
        BorderStyle = BorderStyle.FixedSingle
        Margin = New Padding(0)
        Visible = False
        AutoSize = False
    End Sub

    ''' <summary>
    ''' These attributes show AutoSize in the designer and serialize it. The constructor sets it to
    ''' False so the box's height is not tied to its font.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always), _
         System.ComponentModel.Browsable(True), _
         System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(value As Boolean)
            MyBase.AutoSize = value
        End Set
    End Property

    Public Property Row() As GridRow
        Get
            Row = mRow
        End Get
        Set(ByVal Value As GridRow)
            mRow = Value
        End Set
    End Property

    Private Sub TextBox1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Marking Enter and Tab as handled stops the beep a single-line TextBox gives and keeps Tab
        ' out of the text. Moving between cells is done in KeyDown.
        If e.KeyChar = vbCr Then e.Handled = True

        If e.KeyChar = vbTab Then e.Handled = True
    End Sub


    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Any key except Enter and the arrows, pressed in the last row while AllowAddRows is set,
        ' adds a row. For example, RowCount 5 and Row.RowNo 4. And does not short-circuit, so Row
        ' must be set for every key.
        If (
                e.KeyCode <> Keys.Enter And _
                e.KeyCode <> Keys.Right And _
                e.KeyCode <> Keys.Down And _
                e.KeyCode <> Keys.Left And _
                e.KeyCode <> Keys.Up And _
                Me.GridDetail.AllowAddRows And _
                Me.GridDetail.RowCount - 1 = Row.RowNo) Then

            Me.GridDetail.AddUnFixedRow()
        End If

        ' And binds tighter than Or. Shift+Enter, or Left with the caret at 0, goes back, and this
        ' is checked before plain Enter.
        If e.KeyCode = Keys.Enter And e.Shift Or _
            e.KeyCode = Keys.Left And Me.SelectionStart = 0 Then

            Me.GridDetail.StartPreviousControlEditing(Me)

        ElseIf e.KeyCode = Keys.Enter Or _
            e.KeyCode = Keys.Right And Me.SelectionStart = Me.TextLength Then

            Me.GridDetail.StartNextControlEditing(Me)
        End If
    End Sub

End Class
