' Binding data for a text cell: its row number, its column name and the grid whose table it writes
' to.
Partial Public Class TextBoxCell

    Private mRowNo As Integer
    Private mDataField As String
    Private mGridDetail As GridDetail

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
            ' Name follows DataField, so GridRow.Cells finds bound cells by field name; once a
            ' grid is set, the text is written to the table at once.
            Me.Name = value
            If mGridDetail IsNot Nothing Then
                mGridDetail.ValueSetDataSource(Me)
            End If
        End Set
    End Property

    Public Property Row() As GridRow
        Get
            Return Me.Parent
        End Get
        Set(ByVal value As GridRow)

        End Set
    End Property

    Public Property GridDetail() As GridDetail
        Get
            Return mGridDetail
        End Get
        Set(ByVal value As GridDetail)
            mGridDetail = value
        End Set

    End Property
End Class
