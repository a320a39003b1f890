''' <summary>
''' Keys raised on the editor that GridDetail holds, as a key press raises them.
''' </summary>
Public Class KeyboardTests
    Inherits GridTestBase

    Private Shared Sub Press(ByVal iEditor As TextBoxEditingCell, ByVal iKeys As Keys)
        Dim tPreview As New PreviewKeyDownEventArgs(iKeys)
        Raise(iEditor, "OnPreviewKeyDown", tPreview)
        ' A single-line TextBox leaves Tab to the form unless PreviewKeyDown takes it as input.
        If (iKeys And Keys.KeyCode) = Keys.Tab AndAlso Not tPreview.IsInputKey Then Return
        Raise(iEditor, "OnKeyDown", New KeyEventArgs(iKeys))
    End Sub

    <Fact>
    Public Sub KeysMoveToNextOrPreviousTextCellOnce()
        Dim tGrid = NewGrid(False)
        Raise(tGrid.Rows(0).Cells("City"), "OnClick", EventArgs.Empty)
        Dim tEditor = Editor(tGrid)
        Dim tSteps = {Keys.Tab, Keys.Tab Or Keys.Shift, Keys.Enter, Keys.Enter Or Keys.Shift}
        Dim tWhere = {"1 Name", "0 City", "1 Name", "0 City"}
        For i = 0 To tSteps.Length - 1
            Press(tEditor, tSteps(i))
            Assert.Equal(tWhere(i), tEditor.TargetCell.RowNo & " " & tEditor.TargetCell.Name)
        Next
        tEditor.SelectionStart = tEditor.TextLength
        Press(tEditor, Keys.Right)
        Assert.Same(tGrid.Rows(1).Cells("Name"), tEditor.TargetCell)
        tEditor.SelectionStart = 0
        Press(tEditor, Keys.Left)
        Assert.Same(tGrid.Rows(0).Cells("City"), tEditor.TargetCell)
        Assert.Equal("Ben", tGrid.DataSource.Rows(1)("Name"))
    End Sub

    <Fact>
    Public Sub DownAndCtrlUpMoveRowsAndLastRowStillCommits()
        Dim tGrid = NewGrid(False)
        Raise(tGrid.Rows(1).Cells("City"), "OnClick", EventArgs.Empty)
        Dim tEditor = Editor(tGrid)
        Press(tEditor, Keys.Down)
        Assert.Same(tGrid.Rows(2).Cells("City"), tEditor.TargetCell)
        ' The destination keeps its own value, in the cell, the editor and the table.
        Assert.Equal({"Rome", "Rome", "Rome"}, {tGrid.GetValue(2, "City"), tEditor.Text, tGrid.DataSource.Rows(2)("City")})
        Press(tEditor, Keys.Up Or Keys.Control)
        Assert.Same(tGrid.Rows(1).Cells("City"), tEditor.TargetCell)
        Assert.Equal("Rome", tGrid.GetValue(2, "City"))
        Press(tEditor, Keys.Down)
        mEnded.Clear()
        tEditor.Text = "Lima"
        Press(tEditor, Keys.Down)
        Assert.Same(tGrid.Rows(2).Cells("City"), tEditor.TargetCell)
        Assert.Equal("Lima", tGrid.DataSource.Rows(2)("City"))
        Assert.Equal({"2 City"}, mEnded)
        ' Above the first row there is no row either; the hidden design row is not one.
        Raise(tGrid.Rows(0).Cells("Name"), "OnClick", EventArgs.Empty)
        Press(tEditor, Keys.Up Or Keys.Control)
        Press(tEditor, Keys.Tab Or Keys.Shift)
        Assert.Same(tGrid.Rows(0).Cells("Name"), tEditor.TargetCell)
    End Sub

    <Fact>
    Public Sub TypingInBlankLastRowAddsRow()
        Dim tGrid = NewGrid(True)
        Raise(tGrid.Rows(3).Cells("Name"), "OnClick", EventArgs.Empty)
        Press(Editor(tGrid), Keys.Z)
        Assert.Equal(5, tGrid.RowCount)
        Assert.Equal(5, tGrid.DataSource.Rows.Count)
        Assert.False(tGrid.Rows(4).FixedRowState)
    End Sub
End Class
