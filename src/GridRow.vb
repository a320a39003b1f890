''' <summary>
''' Panel holding one grid row's cells, found by RowNo when GridDetail.Rows searches its children;
''' Cells finds a TextBoxCell by Name. FixedRowState separates ordinary rows from the trailing row
''' that AddUnFixedRow appends.
''' </summary>
Public Class GridRow
    Inherits System.Windows.Forms.Panel
    Private mFixedRowState As Boolean = False
    Private mRowNo As Integer


    Private mGridDetail As GridDetail

    Public Sub New()
        Margin = New Windows.Forms.Padding(0)
    End Sub

    Public Property FixedRowState() As Boolean
        Get
            Return mFixedRowState
        End Get
        Set(ByVal value As Boolean)
            mFixedRowState = value
        End Set
    End Property

    Public Property RowNo() As Integer
        Get
            Return mRowNo
        End Get
        Set(ByVal value As Integer)
            mRowNo = value
        End Set
    End Property

    Public Property GridDetail() As GridDetail
        Get
            ' Comes from the parent control; the setter discards its value, so the link exists
            ' only once the row is added to a GridDetail.
            Return Me.Parent
        End Get
        Set(ByVal value As GridDetail)
        End Set
    End Property

    Function Cells(ByVal iCellName As String) As TextBoxCell
        For Each tControl In Me.Controls
            If TypeOf tControl Is TextBoxCell Then
                If CType(tControl, TextBoxCell).Name = iCellName Then
                    Return CType(tControl, TextBoxCell)
                End If
            End If
        Next
        Return Nothing
    End Function
End Class
