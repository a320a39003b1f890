' Floating TextBox that GridDetail places over the TextBoxCell being edited. On Down, Ctrl+Up or
' Tab it writes its text to the table and to the target cell and raises EndEdit. It then moves to
' the same-named cell in the next or previous row, or asks GridDetail for the next or previous
' cell by tab order, with Shift+Tab going back.
Partial Public Class TextBoxEditingCell
    Inherits TextBox
    Private mTargetCell As TextBoxCell
    Private mGridDetail As GridDetail
    Public Event EndEdit(ByVal sender As Object, ByVal e As GridDetailEventArgs)

    Public Property GridDetail() As GridDetail
        Get
            Return mGridDetail
        End Get
        Set(ByVal value As GridDetail)
            mGridDetail = value
        End Set
    End Property

    Public Property TargetCell() As TextBoxCell
        Get
            Return mTargetCell
        End Get
        Set(ByVal value As TextBoxCell)
            mTargetCell = value
        End Set

    End Property

    Private Sub TextBoxTabEdit_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        ' A single-line TextBox leaves Tab to the form; taking it as an input key lets KeyDown see it.
        If e.KeyCode = Keys.Tab Then e.IsInputKey = True
    End Sub

    ''' <summary>
    ''' Every branch commits in the same order: table first, then the target cell's text, then
    ''' EndEdit, then the move; TargetCell must already be set.
    ''' </summary>
    Private Sub TextBoxTabEdit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim tEndEdit As Boolean = False
        Dim tGridDetailEventArgs As New GridDetailEventArgs
        If e.Control = True Then
            Select Case e.KeyCode
                Case Keys.Up
                    Try
                        GridDetail.ValueSetDataSource(Me)
                        TargetCell.text = Me.Text
                        tGridDetailEventArgs.RowNo = TargetCell.RowNo
                        tGridDetailEventArgs.CellName = TargetCell.Name
                        RaiseEvent EndEdit(mTargetCell, tGridDetailEventArgs)
                        ' In row 0 Rows returns Nothing, so calling Cells throws, the empty Catch
                        ' absorbs it and the editor stays on the current cell.
                        ReStartEditing(GridDetail.Rows(mTargetCell.RowNo - 1).Cells(mTargetCell.Name))

                    Catch

                    End Try
            End Select
        Else
            Select Case e.KeyCode
                Case Keys.Down
                    Try
                        GridDetail.ValueSetDataSource(Me)
                        TargetCell.text = Me.Text
                        tGridDetailEventArgs.RowNo = TargetCell.RowNo
                        tGridDetailEventArgs.CellName = TargetCell.Name
                        RaiseEvent EndEdit(mTargetCell, tGridDetailEventArgs)
                        ' Past the last row the same happens: the exception is absorbed and
                        ' editing stays put, though the commit and EndEdit have already run.
                        ReStartEditing(GridDetail.Rows(mTargetCell.RowNo + 1).Cells(mTargetCell.Name))
                    Catch

                    End Try

                Case Keys.Tab
                    Try
                        GridDetail.ValueSetDataSource(Me)
                        TargetCell.text = Me.Text
                        tGridDetailEventArgs.RowNo = TargetCell.RowNo
                        tGridDetailEventArgs.CellName = TargetCell.Name
                        RaiseEvent EndEdit(mTargetCell, tGridDetailEventArgs)
                        If e.Shift = True Then

                            GridDetail.StartPreviousControlEditing(Me)
                        Else

                            GridDetail.StartNextControlEditing(Me)
                        End If

                    Catch

                    End Try

                Case Keys.Escape
            End Select
        End If


    End Sub

    ''' <summary>
    ''' The destination cell keeps its own text, which the editor takes; StartEditing first commits
    ''' the previous cell again and raises EndEdit a second time.
    ''' </summary>
    Sub ReStartEditing(ByVal iCell As TextBoxCell)
        ' A Nothing cell, such as an unknown name passed to Cells, leaves the editor where it is.
        If iCell IsNot Nothing Then
            iCell.Visible = True
            GridDetail.StartEditing(iCell)
        End If
    End Sub

End Class
