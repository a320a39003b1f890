''' <summary>
''' Binding, editing, check boxes and the calls without a table, through the library's own classes
''' as a program joins them.
''' </summary>
Public Class GridDetailTests
    Inherits GridTestBase

    ''' <summary>
    ''' Single throws unless the row holds exactly one check-box cell.
    ''' </summary>
    Private Shared Function CheckCell(ByVal iGrid As GridDetail, ByVal iRowNo As Integer) As CheckBoxCell
        Return iGrid.Rows(iRowNo).Controls.OfType(Of CheckBoxCell)().Single()
    End Function

    <Fact>
    Public Sub BindingTableFillsStackedRows()
        Dim tGrid = NewGrid(False)
        Assert.Equal(3, tGrid.RowCount)
        ' Rows stack from the design row's Y of 10 in steps of 20 high plus RowMargin 2, so row n
        ' starts at 10 + 22n and row 2 starts at 54.
        Assert.Equal((20 + 2) * 2 + 10, tGrid.Rows(2).Top)
        ' Number cells show each row's 1-based position.
        Assert.Equal({"1", "2", "3"}, Enumerable.Range(0, 3).Select(Function(i) tGrid.Rows(i).Controls.OfType(Of TextBoxCellForNo)().Single().Text))
        Assert.Equal("Oslo", tGrid.GetValue(0, "City"))
        ' DBNull leaves the text; only 1 checks a box.
        Assert.Equal("", tGrid.GetValue(1, "City"))
        ' Done holds 1, 0 and 2; only 1 checks a box, so Cy's 2 leaves it unchecked.
        Assert.Equal({True, False, False}, Enumerable.Range(0, 3).Select(Function(i) CheckCell(tGrid, i).CheckBox1.Checked))
    End Sub

    <Fact>
    Public Sub InitializeHidesDesignAndAddsBlankEntryRow()
        Dim tGrid = NewGrid(True)
        Assert.False(tGrid.RowDesign.Visible)
        ' Three bound rows plus the blank entry row, which is also added to the table.
        Assert.Equal(4, tGrid.RowCount)
        Assert.Equal(4, tGrid.DataSource.Rows.Count)
        Assert.True(tGrid.Rows(2).FixedRowState)
        Assert.False(tGrid.Rows(3).FixedRowState)
        ' With no rows yet the blank row is the first one.
        tGrid = NewGrid(True, False)
        Assert.Equal(1, tGrid.RowCount)
        Assert.False(tGrid.Rows(0).FixedRowState)
    End Sub

    <Fact>
    Public Sub ClickOpensEditorOverTheCell()
        Dim tGrid = NewGrid(False)
        Dim tCell = tGrid.Rows(1).Cells("Name")
        ' Raise calls the protected OnClick by reflection, as a user's click would.
        Raise(tCell, "OnClick", EventArgs.Empty)
        Dim tEditor = Editor(tGrid)
        Assert.True(tEditor.Visible)
        Assert.Same(tCell, tEditor.TargetCell)
        Assert.Equal("Ben", tEditor.Text)
        ' The editor takes the cell's bounds inside its row: X 20 from the cell and Y 32 from row
        ' 1's top of 10 + 22.
        Assert.Equal(New Rectangle(20, 32, 80, 20), tEditor.Bounds)
        ' The number cell is disabled, so it raises no Click.
        Assert.False(tGrid.Rows(1).Controls.OfType(Of TextBoxCellForNo)().Single().Enabled)
    End Sub

    <Fact>
    Public Sub LeavingCellCommitsAndRaisesEndEdit()
        Dim tGrid = NewGrid(False)
        Raise(tGrid.Rows(1).Cells("City"), "OnClick", EventArgs.Empty)
        Editor(tGrid).Text = "Paris"
        ' Clicking another cell commits the open edit to the cell and the table and raises EndEdit
        ' once, for row 1 City.
        Raise(tGrid.Rows(0).Cells("Name"), "OnClick", EventArgs.Empty)
        Assert.Equal("Paris", tGrid.GetValue(1, "City"))
        Assert.Equal("Paris", tGrid.DataSource.Rows(1)("City"))
        Assert.Equal({"1 City"}, mEnded)
    End Sub

    <Fact>
    Public Sub ToggleCheckBoxWritesOneOrZero()
        Dim tGrid = NewGrid(False)
        ' Setting Checked raises CheckedChanged, which goes through the parent GridRow to the
        ' grid's CheckBoxCellChanged.
        CheckCell(tGrid, 1).CheckBox1.Checked = True
        Assert.Equal(1, tGrid.DataSource.Rows(1)("Done"))
        CheckCell(tGrid, 0).CheckBox1.Checked = False
        Assert.Equal(0, tGrid.DataSource.Rows(0)("Done"))
    End Sub

    <Fact>
    Public Sub CallsWithoutDataSource()
        Dim tGrid = NewGrid(False, False)
        tGrid.AddRow(2)
        Assert.Equal("2", tGrid.Rows(1).Controls.OfType(Of TextBoxCellForNo)().Single().Text)
        tGrid.SetValue(1, "City", "Rome")
        Assert.Equal("Rome", tGrid.Rows(1).Cells("City").Text)
        Assert.Equal("Rome", tGrid.GetValue(1, "City"))
        ' A row index past the end gives Nothing, and Cells finds no text cell named Done because
        ' Done is a check box.
        Assert.Null(tGrid.Rows(2))
        Assert.Null(tGrid.Rows(1).Cells("Done"))
        ' A clone is a new cell with the same values; adding it elsewhere leaves the original.
        Dim tClone As TextBoxCell = tGrid.Rows(1).Cells("City").Clone()
        tGrid.Rows(0).Controls.Add(tClone)
        Assert.Equal({"Rome", "City"}, {tClone.Text, tClone.DataField})
        Assert.Same(tGrid.Rows(1), tGrid.Rows(1).Cells("City").Parent)
    End Sub

    <Fact>
    Public Sub SetValueWritesTheCellNotTheTable()
        Dim tGrid = NewGrid(False)
        tGrid.SetValue(0, "City", "Rome")
        Assert.Equal("Rome", tGrid.GetValue(0, "City"))
        ' SetValue changes only the cell, so the table still holds Oslo.
        Assert.Equal("Oslo", tGrid.DataSource.Rows(0)("City"))
    End Sub
End Class
