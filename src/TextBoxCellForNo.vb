''' <summary>
''' A TextBoxCell whose constructor disables it, so it gets no mouse clicks.
''' </summary>
Public Class TextBoxCellForNo
    Inherits TextBoxCell

    Public Sub New()
        Enabled = False
    End Sub

End Class
