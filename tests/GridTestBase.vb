Imports System.Reflection

' Mono's Windows Forms is not safe with controls made on two threads at once, so the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the grid the tests drive and raises its controls' events as a program's user would.
''' </summary>
Public MustInherit Class GridTestBase
    Friend mEnded As New List(Of String)

    ''' <summary>
    ''' A grid as the example builds it: No, Name and City cells and a Done check box in a 20 high
    ''' design row at Y 10, RowMargin 2, bound to Anna/Oslo/1, Ben/DBNull/0 and Cy/Rome/2.
    ''' </summary>
    Friend Function NewGrid(ByVal iAllowAddRows As Boolean, Optional ByVal iBind As Boolean = True) As GridDetail
        Dim tTable As New DataTable
        tTable.Columns.Add("Name", GetType(String))
        tTable.Columns.Add("City", GetType(String))
        tTable.Columns.Add("Done", GetType(Integer))
        tTable.Rows.Add("Anna", "Oslo", 1)
        tTable.Rows.Add("Ben", DBNull.Value, 0)
        tTable.Rows.Add("Cy", "Rome", 2)

        Dim tDesign As New RowDesign With {.Size = New Size(200, 20), .Location = New Point(0, 10)}
        tDesign.Controls.Add(New TextBoxCellForNo With {.Size = New Size(20, 20), .TabIndex = 0})
        tDesign.Controls.Add(New TextBoxCell With {.DataField = "Name", .Location = New Point(20, 0), .TabIndex = 1})
        tDesign.Controls.Add(New TextBoxCell With {.DataField = "City", .Location = New Point(100, 0), .TabIndex = 2})
        tDesign.Controls.Add(New CheckBoxCell With {.DataField = "Done", .Location = New Point(180, 0), .Size = New Size(20, 20), .TabIndex = 3})
        Dim tGrid As New GridDetail
        tGrid.Controls.Add(tDesign)
        tGrid.RowDesign = tDesign
        tGrid.RowMargin = 2
        tGrid.AllowAddRows = iAllowAddRows
        If iBind Then tGrid.DataSource = tTable
        tGrid.InitializeGridDetail()
        AddHandler tGrid.EndEdit, Sub(sender, e) mEnded.Add(e.RowNo & " " & e.CellName)
        Return tGrid
    End Function

    Friend Shared Sub Raise(ByVal iControl As Control, ByVal iMethod As String, ByVal iArgs As EventArgs)
        iControl.GetType().GetMethod(iMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(iControl, {iArgs})
    End Sub

    Friend Shared Function Editor(ByVal iGrid As GridDetail) As TextBoxEditingCell
        Return iGrid.Controls.OfType(Of TextBoxEditingCell)().Single()
    End Function
End Class
