''' <summary>
''' Event data naming the row (RowNo) and cell Name of the cell whose edit ended, filled in before
''' EndEdit is raised.
''' </summary>
Public Class GridDetailEventArgs
    Inherits EventArgs
    Private mRowNo As Integer
    Private mCellName As String
    Public Property RowNo() As Integer
        Get
            Return mRowNo
        End Get
        Set(ByVal value As Integer)
            mRowNo = value
        End Set
    End Property
    Public Property CellName() As String
        Get
            Return mCellName
        End Get
        Set(ByVal value As String)
            mCellName = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
