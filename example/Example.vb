''' <summary>
''' Hosts a GridDetail on a form and writes each EndEdit, with the value now in the data table, to
''' standard output.
''' </summary>
Module Example
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on mGrid_EndEdit attach to this grid's EndEdit
    ''' event.
    ''' </summary>
    Private WithEvents mGrid As New GridDetail
    Private mTable As New DataTable

    Sub Main()
        mTable.Columns.Add("Name", GetType(String))
        mTable.Columns.Add("City", GetType(String))
        mTable.Columns.Add("Done", GetType(Integer))
        mTable.Rows.Add("Anna", "Oslo", 1)
        ' DBNull for Ben's City leaves that cell's text empty, and Done 0 leaves his box
        ' unchecked.
        mTable.Rows.Add("Ben", DBNull.Value, 0)

        ' The cells fill the 200-wide design row left to right: number 0–20, Name 20–100, City
        ' 100–180 and the Done box 180–200.
        Dim tDesign As New RowDesign With {.Size = New Size(200, 20)}
        tDesign.Controls.Add(New TextBoxCellForNo With {.Size = New Size(20, 20), .TabIndex = 0})
        tDesign.Controls.Add(New TextBoxCell With {.DataField = "Name", .Location = New Point(20, 0), .TabIndex = 1})
        tDesign.Controls.Add(New TextBoxCell With {.DataField = "City", .Location = New Point(100, 0), .TabIndex = 2})
        tDesign.Controls.Add(New CheckBoxCell With {.DataField = "Done", .Location = New Point(180, 0), .Size = New Size(20, 20), .TabIndex = 3})
        mGrid.Controls.Add(tDesign)
        mGrid.Dock = DockStyle.Fill
        ' Every setting is made before InitializeGridDetail, which builds the rows from them and
        ' hides the design row.
        mGrid.RowDesign = tDesign
        mGrid.RowMargin = 2
        ' With AllowAddRows on, initializing adds a blank entry row to both the grid and mTable,
        ' so the table holds three rows here.
        mGrid.AllowAddRows = True
        mGrid.DataSource = mTable
        mGrid.InitializeGridDetail()

        Dim tForm As New Form With {.Text = "GridDetail example", .ClientSize = New Size(220, 160)}
        tForm.Controls.Add(mGrid)
        Application.Run(tForm)
    End Sub

    Private Sub mGrid_EndEdit(ByVal sender As Object, ByVal e As GridDetailEventArgs) Handles mGrid.EndEdit
        ' The value is read back from mTable, so it shows what the commit wrote; editing Ben's
        ' City to Paris prints "EndEdit row 1 City: Paris".
        Console.WriteLine("EndEdit row {0} {1}: {2}", e.RowNo, e.CellName, mTable.Rows(e.RowNo).Item(e.CellName))
    End Sub
End Module
