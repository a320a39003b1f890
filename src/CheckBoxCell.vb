''' <summary>
''' A check-box cell that lives in a GridRow and writes 1 or 0 to the grid's data table row.
''' </summary>
Public Class CheckBoxCell
    Inherits UserControl

    Public WithEvents CheckBox1 As New CheckBox
    Private mRowNo As Integer
    Private mDataField As String

    Public Sub New()
        Margin = New Padding(0)
        CheckBox1.Dock = DockStyle.Fill
        Controls.Add(CheckBox1)
    End Sub

    Public Property RowNo() As Integer
        Get
            Return mRowNo
        End Get
        Set(ByVal value As Integer)
            mRowNo = value
        End Set
    End Property

    Public Property DataField() As String
        Get
            Return mDataField
        End Get
        Set(ByVal value As String)
            mDataField = value
        End Set
    End Property

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' AddRow gives check-box copies no grid of their own, so the grid is reached through the
        ' GridRow the cell sits in.
        Dim lRowData As GridRow = Me.Parent
        lRowData.GridDetail.CheckBoxCellChanged(Me)
    End Sub
End Class
