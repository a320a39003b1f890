''' <summary>
''' Template row that AddRow clones; GridDetail.Rows skips it by type.
''' </summary>
Public Class RowDesign
    Inherits GridRow
    Public Sub New()
        Me.RowNo = -1
    End Sub
End Class
