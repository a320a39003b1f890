''' <summary>
''' Panel that builds data rows by cloning a design row and binds their cells to a DataTable.
''' Setting DataSource adds one row per table row, then fills each TextBoxCell and CheckBoxCell
''' whose DataField names a column. Edits go back to the table row whose index is the cell's RowNo.
''' One shared TextBoxEditingCell moves over whichever cell is edited: StartEditing commits the
''' previous target and raises EndEdit, and the next/previous methods choose a neighbour by
''' TabIndex. RowCount is both the number of rows added and the RowNo of the next row.
''' </summary>
Public Class GridDetail
    Inherits System.Windows.Forms.Panel
    ''' <summary>
    ''' Template whose child cells AddRow clones for each new row; it must be assigned before
    ''' DataSource or AddRow is used.
    ''' </summary>
    Private mRowDesign As GridRow
    ''' <summary>
    ''' Number of rows added so far; also the RowNo and vertical slot given to the next added row.
    ''' </summary>
    Private mRowCount As Integer
    Private mDataSource As DataTable
    ''' <summary>
    ''' Vertical gap in pixels between rows, added to the design row's height when AddRow places a
    ''' row.
    ''' </summary>
    Private mRowMargin As Integer
    ''' <summary>
    ''' The single editor shared by all text cells; as a child of this panel its Location is in
    ''' panel coordinates.
    ''' </summary>
    Private WithEvents wTextBoxEditingCell As New TextBoxEditingCell
    ''' <summary>
    ''' When true, InitializeGridDetail appends a trailing unfixed row, and unfixed rows also append
    ''' an empty row to DataSource.
    ''' </summary>
    Private mAllowAddRows As Boolean
    Public Event EndEdit(ByVal sender As Object, ByVal e As GridDetailEventArgs)
    Public Property AllowAddRows() As Boolean
        Get
            Return mAllowAddRows
        End Get
        Set(ByVal value As Boolean)
            mAllowAddRows = value
        End Set
    End Property
    Public Property DataSource() As DataTable
        Get
            Return mDataSource
        End Get
        Set(ByVal value As DataTable)
            mDataSource = value
            ' Assigning a table builds and fills rows at once; assigning Nothing keeps the rows
            ' already shown.
            If Not (mDataSource Is Nothing) Then
                SetDataSource()
            End If
        End Set
    End Property

#Region "Property"
    Public Property RowDesign() As GridRow
        Get
            Return mRowDesign
        End Get
        Set(ByVal value As GridRow)
            mRowDesign = value
        End Set
    End Property

    Public Property RowCount() As Integer
        Get
            Return mRowCount
        End Get
        Set(ByVal value As Integer)
            mRowCount = value
        End Set
    End Property

    Public Property RowMargin() As Integer
        Get
            Return mRowMargin
        End Get
        Set(ByVal value As Integer)
            mRowMargin = value
        End Set
    End Property
#End Region
    Public Sub New()
        MyBase.New
        ' Being a child of this panel is what lets StartEditing position the editor by row plus
        ' cell offsets; the back reference lets its key handlers call into this grid.
        Me.Controls.Add(wTextBoxEditingCell)
        wTextBoxEditingCell.GridDetail = Me
    End Sub
    ''' <summary>
    ''' New rows are looked up by RowNo 0 to Count-1, which matches the rows just added when
    ''' RowCount was 0 beforehand.
    ''' </summary>
    Private Sub SetDataSource()
        AddRow(DataSource.Rows.Count)
        For Each tColumn In DataSource.Columns
            Dim tFieldName As String = CType(tColumn, DataColumn).ColumnName
            For tRowIndex = 0 To DataSource.Rows.Count - 1

                For Each tControl In Rows(tRowIndex).Controls
                    If TypeOf tControl Is TextBoxCell AndAlso _
                        CType(tControl, TextBoxCell).DataField = tFieldName Then

                        ' DBNull leaves the cell's existing text unchanged; other values are
                        ' converted with CType to String.
                        If Not IsDBNull(DataSource.Rows(tRowIndex).Item(tFieldName)) Then
                            CType(tControl, TextBoxCell).text = _
                                CType(DataSource.Rows(tRowIndex).Item(tFieldName), String)
                        End If
                    End If

                    If TypeOf tControl Is CheckBoxCell AndAlso _
                        CType(tControl, CheckBoxCell).DataField = tFieldName Then

                        If Not IsDBNull(DataSource.Rows(tRowIndex).Item(tFieldName)) Then
                            ' The column is read as an integer flag: 1 checks the box and any
                            ' other number clears it, matching the 1/0 that CheckBoxCellChanged
                            ' writes.
                            If CType(DataSource.Rows(tRowIndex).Item(tFieldName), Integer) = 1 Then
                                CType(tControl, CheckBoxCell).CheckBox1.Checked = True
                            Else
                                CType(tControl, CheckBoxCell).CheckBox1.Checked = False
                            End If
                        End If
                    End If
                Next tControl

            Next tRowIndex

        Next tColumn
    End Sub
    ''' <summary>
    ''' Writes the editor's current text, not the target cell's, into the table row at the target's
    ''' RowNo; columns absent from the table are ignored.
    ''' </summary>
    Sub ValueSetDataSource(ByVal iTargetEditingCell As TextBoxEditingCell)
        If DataSource IsNot Nothing AndAlso _
            DataSource.Columns.Contains(iTargetEditingCell.TargetCell.DataField) Then
            DataSource.Rows.Item(iTargetEditingCell.TargetCell.RowNo).Item(iTargetEditingCell.TargetCell.DataField) = iTargetEditingCell.Text
        End If
    End Sub

    ''' <summary>
    ''' The editor's own EndEdit (Down, Ctrl+Up, Tab) reaches callers as the grid's EndEdit.
    ''' </summary>
    Private Sub wTextBoxEditingCell_EndEdit(ByVal sender As Object, ByVal e As GridDetailEventArgs) Handles wTextBoxEditingCell.EndEdit
        RaiseEvent EndEdit(sender, e)
    End Sub

    ''' <summary>
    ''' Reached from TextBoxCell's DataField setter; a Nothing DataField or a missing column makes
    ''' it do nothing.
    ''' </summary>
    Public Sub ValueSetDataSource(ByVal iCell As TextBoxCell)
        If iCell.DataField IsNot Nothing AndAlso _
           DataSource IsNot Nothing AndAlso _
            DataSource.Columns.Contains(iCell.DataField) Then
            DataSource.Rows.Item(iCell.RowNo).Item(iCell.DataField) = iCell.text
        End If

    End Sub

    ''' <summary>
    ''' A previously edited cell is first committed to the table and to its own text, with EndEdit
    ''' raised for it, before the editor takes iCell's text, size and position.
    ''' </summary>
    Public Sub StartEditing(ByVal iCell As TextBoxCell)

        If wTextBoxEditingCell.TargetCell IsNot Nothing Then
            ValueSetDataSource(wTextBoxEditingCell)
            If iCell IsNot Nothing Then
                CType(iCell.Row, Windows.Forms.Control).Select()
            End If
            wTextBoxEditingCell.TargetCell.text = wTextBoxEditingCell.Text
            Dim tGridDetailEventArgs As New GridDetailEventArgs
            tGridDetailEventArgs.RowNo = wTextBoxEditingCell.TargetCell.RowNo
            tGridDetailEventArgs.CellName = wTextBoxEditingCell.TargetCell.Name
            RaiseEvent EndEdit(wTextBoxEditingCell.TargetCell, tGridDetailEventArgs)
        End If
        wTextBoxEditingCell.TargetCell = iCell
        wTextBoxEditingCell.Text = iCell.text
        wTextBoxEditingCell.Visible = True
        wTextBoxEditingCell.Size = New System.Drawing.Size(iCell.Width, iCell.Height)
        wTextBoxEditingCell.Row = CType(iCell.Row, GridRow)

        ' Cell coordinates are relative to its row, so the row's offset is added: a cell at (5,3)
        ' in a row at (0,44) puts the editor at (5,47).
        wTextBoxEditingCell.Location = New Point((iCell.Location.X + CType(iCell.Row, Control).Location.X), _
                                                 (iCell.Location.Y + CType(iCell.Row, Control).Location.Y))
        wTextBoxEditingCell.Select()
    End Sub

    ''' <summary>
    ''' Clones the design row iCount times, numbering each clone with RowCount and stacking it below
    ''' the last; iFixedState marks rows as fixed (default) or as the trailing editable row. An
    ''' exception ends the loop, shows its message and keeps rows already added.
    ''' </summary>
    Public Sub AddRow(ByVal iCount As Integer, Optional ByVal iFixedState As Boolean = True)
        Try
            For tIndex = 0 To iCount - 1

                Dim tAddRow As New GridRow

                For Each tControl In mRowDesign.Controls
                    If TypeOf tControl Is TextBoxCell Then
                        Dim tType As Type = tControl.getType
                        ' Creates an instance of the template cell's runtime type through its
                        ' parameterless constructor, so subclasses such as TextBoxCellForNo keep
                        ' their type.
                        Dim tObjNewCell As Object = tType.InvokeMember(String.Empty, System.Reflection.BindingFlags.CreateInstance, Nothing, Nothing, Nothing)
                        Dim tType2 As Type = GetType(TextBoxCell)
                        Dim tType2Properties() As System.Reflection.PropertyInfo = tType2.GetProperties
                        Dim tTypeProperties() As System.Reflection.PropertyInfo = tType.GetProperties
                        Dim tIsTextBoxCellProperty As Boolean = False

                        ' Copies only writable properties whose names are not among TextBoxCell's
                        ' public properties, i.e. those the subclass adds; of the shared ones only
                        ' those assigned below carry over.
                        For j = 0 To tTypeProperties.Length - 1
                            For i = 0 To tType2Properties.Length - 1
                                If tType2Properties(i).Name = tTypeProperties(j).Name Then
                                    tIsTextBoxCellProperty = True

                                End If

                            Next i

                            If tIsTextBoxCellProperty = False AndAlso tTypeProperties(j).CanWrite Then
                                tTypeProperties(j).SetValue(tObjNewCell, _
                                                            tTypeProperties(j).GetValue(tControl, Nothing), Nothing)
                            End If
                            tIsTextBoxCellProperty = False
                        Next j
                        CType(tObjNewCell, TextBoxCell).Size = tControl.Size
                        CType(tObjNewCell, TextBoxCell).Location = tControl.Location
                        ' Overwritten again when DataField is assigned below, because that setter
                        ' also sets Name.
                        CType(tObjNewCell, TextBoxCell).Name = tControl.Name
                        CType(tObjNewCell, TextBoxCell).RowNo = RowCount
                        CType(tObjNewCell, TextBoxCell).TabIndex = tControl.TabIndex
                        CType(tObjNewCell, TextBoxCell).BackColor = tControl.BackColor
                        CType(tObjNewCell, TextBoxCell).ForeColor = tControl.ForeColor
                        CType(tObjNewCell, TextBoxCell).Enabled = tControl.Enabled
                        CType(tObjNewCell, TextBoxCell).Row = tAddRow
                        ' DataField is set while GridDetail is still unset, so its setter renames
                        ' the cell without writing anything to the table.
                        CType(tObjNewCell, TextBoxCell).DataField = CType(tControl, TextBoxCell).DataField
                        CType(tObjNewCell, TextBoxCell).GridDetail = Me
                        If TypeOf tObjNewCell Is TextBoxCellForNo Then
                            ' Numbering cells show a 1-based row number: the fourth row, RowCount
                            ' 3, shows "4".
                            CType(tObjNewCell, TextBoxCellForNo).text = CStr(RowCount + 1)
                        End If
                        tAddRow.Controls.Add(CType(tObjNewCell, Control))
                    End If
                    If TypeOf tControl Is CheckBoxCell Then
                        Dim tCheckBoxNewCell As New CheckBoxCell
                        tCheckBoxNewCell.Location = tControl.Location
                        tCheckBoxNewCell.Name = tControl.Name
                        tCheckBoxNewCell.Size = tControl.Size
                        tCheckBoxNewCell.TabIndex = tControl.TabIndex
                        tCheckBoxNewCell.DataField = CType(tControl, CheckBoxCell).DataField
                        tCheckBoxNewCell.RowNo = RowCount
                        tAddRow.Controls.Add(tCheckBoxNewCell)

                    End If
                Next

                tAddRow.GridDetail = Me
                tAddRow.RowNo = RowCount
                tAddRow.BackColor = mRowDesign.BackColor
                tAddRow.Size = mRowDesign.Size
                tAddRow.FixedRowState = iFixedState
                ' Not binds tighter than And, so a table row is appended only for an unfixed row
                ' when adding is allowed and a table exists.
                If (Not DataSource Is Nothing) AndAlso Not iFixedState And AllowAddRows Then
                    DataSource.Rows.Add()
                End If

                ' Y = (design height + RowMargin) * RowCount + design Y; with height 20, margin 2
                ' and design Y 10, row 3 sits at 76.
                tAddRow.Location = (New Point(mRowDesign.Location.X, _
                                              ((mRowDesign.Height + RowMargin) * RowCount) + RowDesign.Location.Y))

                Me.Controls.Add(tAddRow)

                RowCount += 1
            Next tIndex
        Catch Ex As Exception
            MsgBox(Ex.Message)
        Finally

        End Try
    End Sub

    Public Sub SetValue(ByVal iRowNo As Integer, ByVal iCellName As String, ByVal iValue As String)
        ' Set through a Label reference, so TextBoxCell's write-back to the table is skipped.
        CType(Rows(iRowNo).Cells(iCellName), Label).Text = iValue
    End Sub

    ''' <summary>
    ''' Linear search of this panel's children by RowNo; Nothing when no row has that number.
    ''' </summary>
    Function Rows(ByVal iRowNo As Integer) As GridRow
        For Each tControl In Controls
            ' The hidden design row (RowNo -1) is not a grid row, so no row comes before row 0.
            If TypeOf tControl Is GridRow AndAlso Not TypeOf tControl Is RowDesign Then
                If CType(tControl, GridRow).RowNo = iRowNo Then
                    Return CType(tControl, GridRow)
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the check state as 1 or 0 in the bound column of the table row at the cell's RowNo.
    ''' </summary>
    Sub CheckBoxCellChanged(ByVal iChkBox As CheckBoxCell)
        If DataSource IsNot Nothing AndAlso _
            DataSource.Columns.Contains(iChkBox.DataField) Then
            If iChkBox.CheckBox1.Checked Then
                DataSource.Rows.Item(iChkBox.RowNo).Item(iChkBox.DataField) = 1
            Else
                DataSource.Rows.Item(iChkBox.RowNo).Item(iChkBox.DataField) = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Searches the current row for an enabled TextBoxCell at TabIndex+1, then +2 and so on, up to
    ''' Controls.Count tries, skipping gaps and check boxes; from TabIndex 1 with cells at 0, 1 and
    ''' 3 it tries 2, then lands on 3.
    ''' </summary>
    Sub StartNextControlEditing(ByVal iCell As TextBoxEditingCell)
        Dim tTabIndex As Integer = iCell.TargetCell.TabIndex + 1
        For i = 0 To CType(iCell.TargetCell.Parent, GridRow).Controls.Count - 1
            For Each tControl In CType(iCell.TargetCell.Parent, GridRow).Controls
                If tTabIndex = CType(tControl, Control).TabIndex And CType(tControl, Control).Enabled Then
                    If TypeOf tControl Is TextBoxCell Then
                        StartEditing(CType(tControl, TextBoxCell))
                        Exit Sub
                    End If
                End If
            Next
            tTabIndex += 1
        Next

        ' With no later row the editor stays put; otherwise the search restarts at TabIndex 0 in
        ' the next row.
        If Rows(CType(iCell.TargetCell.Parent, GridRow).RowNo + 1) Is Nothing Then Exit Sub
        tTabIndex = 0
        For i = 0 To Rows(CType(iCell.TargetCell.Parent, GridRow).RowNo).Controls.Count - 1
            For Each tControl In Rows(CType(iCell.TargetCell.Parent, GridRow).RowNo + 1).Controls
                If tTabIndex = CType(tControl, Control).TabIndex And CType(tControl, Control).Enabled Then
                    If TypeOf tControl Is TextBoxCell Then
                        StartEditing(CType(tControl, TextBoxCell))
                        Exit Sub
                    End If
                End If
            Next
            tTabIndex += 1
        Next



    End Sub

    ''' <summary>
    ''' Mirror of StartNextControlEditing, counting TabIndex down within the row, then down from the
    ''' design row's last index in the previous row.
    ''' </summary>
    Sub StartPreviousControlEditing(ByVal iCell As TextBoxEditingCell)
        Dim tTabIndex As Integer = iCell.TargetCell.TabIndex - 1
        For i = 0 To CType(iCell.TargetCell.Parent, GridRow).Controls.Count - 1
            For Each tControl In CType(iCell.TargetCell.Parent, GridRow).Controls
                If tTabIndex = CType(tControl, Control).TabIndex And CType(tControl, Control).Enabled Then
                    If TypeOf tControl Is TextBoxCell Then
                        StartEditing(CType(tControl, TextBoxCell))
                        Exit Sub
                    End If
                End If
            Next
            tTabIndex -= 1
        Next

        If Rows(CType(iCell.TargetCell.Parent, GridRow).RowNo - 1) Is Nothing Then Exit Sub
        tTabIndex = mRowDesign.Controls.Count - 1
        For i = 0 To Rows(CType(iCell.TargetCell.Parent, GridRow).RowNo).Controls.Count - 1
            For Each tControl In Rows(CType(iCell.TargetCell.Parent, GridRow).RowNo - 1).Controls
                If tTabIndex = CType(tControl, Control).TabIndex And CType(tControl, Control).Enabled Then
                    If TypeOf tControl Is TextBoxCell Then
                        StartEditing(CType(tControl, TextBoxCell))
                        Exit Sub
                    End If
                End If
            Next
            tTabIndex -= 1
        Next
    End Sub

    ''' <summary>
    ''' Hides any design row on the panel and, when AllowAddRows is set, appends the first trailing
    ''' unfixed row.
    ''' </summary>
    Public Sub InitializeGridDetail()
        For Each tControl In Controls
            If TypeOf tControl Is RowDesign Then
                CType(tControl, RowDesign).Visible = False
            End If
        Next
        If AllowAddRows = True Then
            AddUnFixedRow()
        End If
    End Sub
    Public Sub AddUnFixedRow()
        ' The current last row is made fixed before the new unfixed row is appended, so the new
        ' row takes over as the editable one.
        If RowCount > 0 Then Rows(RowCount - 1).FixedRowState = True
        AddRow(1, False)
    End Sub

    Public Function GetValue(ByVal iRowNo As Integer, ByVal iCellName As String) As String
        Return Rows(iRowNo).Cells(iCellName).text
    End Function
End Class
