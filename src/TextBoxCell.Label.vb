' A label-based grid cell that shows text and hands editing to its grid. A click casts the parent
' to a GridRow and asks that row's GridDetail to start editing this cell. Setting text through
' this class also calls GridDetail.ValueSetDataSource when GridDetail is set. Clone builds a copy
' with no grid.
Partial Public Class TextBoxCell
    Inherits Label

    Dim mPropertyCell As Object

    Public Sub New()
        BackColor = Color.LightBlue
        TextAlign = ContentAlignment.MiddleLeft
        BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        Margin = New Padding(0)
        Size = New Size(80, 20)
    End Sub

    Private Sub TextBoxCell1_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' AutoSize is turned off on every layout so the 80 by 20 size set in the constructor
        ' holds.
        Me.AutoSize = False
    End Sub

    Public Property PropertyCell() As Object
        Get
            Return mPropertyCell
        End Get
        Set(ByVal value As Object)
            mPropertyCell = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides Label.Text only for calls through a TextBoxCell reference. Setting Text
    ''' through a Label or Control reference skips the ValueSetDataSource call.
    ''' </summary>
    Public Shadows Property text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value

            If Me.GridDetail IsNot Nothing Then Me.GridDetail.ValueSetDataSource(Me)
        End Set
    End Property

    Private Sub Me_clicked() Handles Me.Click
        ' The cell must sit directly inside a GridRow, or this conversion fails.
        Dim lRowData As GridRow = Me.Parent
        lRowData.GridDetail.StartEditing(Me)
    End Sub

    Public Overridable Function Clone() As Object
        ' A new cell of the same type with this cell's values. No grid is set, so the copy writes
        ' nothing back; Name is set after DataField, which overwrites it.
        Dim lClone As TextBoxCell = CType(Activator.CreateInstance(Me.GetType), TextBoxCell)
        lClone.DataField = DataField
        lClone.Name = Name
        lClone.RowNo = RowNo
        lClone.Bounds = Bounds
        lClone.TabIndex = TabIndex
        lClone.BackColor = BackColor
        lClone.ForeColor = ForeColor
        lClone.Enabled = Enabled
        lClone.PropertyCell = PropertyCell
        lClone.text = text
        Return lClone
    End Function
End Class
