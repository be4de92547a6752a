''' <summary>
''' One train's control box. Every event hands back the train's index.
''' </summary>
Public Class UserControl1

    Public Event Stop_Click(index As Integer)
    Public Event Revers_Click(index As Integer)
    Public Event Point_Click(index As Integer)
    Public Event Henkou_Click(index As Integer)
    Public Event Color_DClick(index As Integer)

    Dim Index As Integer

    Public Sub New(index As Integer)
        InitializeComponent()
        Me.Index = index
    End Sub

    ''' <summary>
    ''' The requested speed, 0 to 127.
    ''' </summary>
    Public Property Speed_Cont As Integer
        Get
            Return TrackBar1.Value
        End Get
        Set(value As Integer)
            TrackBar1.Value = value
        End Set
    End Property

    ''' <summary>
    ''' The reported speed, drawn as a bar rising from the bottom of its frame.
    ''' </summary>
    Public WriteOnly Property Speed_Meter As Integer
        Set(value As Integer)
            Panel2.Height = value / TrackBar1.Maximum * Panel1.ClientSize.Height
            Panel2.Top = Panel1.ClientSize.Height - Panel2.Height
        End Set
    End Property

    Public WriteOnly Property Revers As Boolean
        Set(value As Boolean)
            Button2.BackColor = If(value, Color.Pink, SystemColors.Control)
        End Set
    End Property

    Public WriteOnly Property PointBtn As Boolean
        Set(value As Boolean)
            Button3.BackColor = If(value, Color.Pink, SystemColors.Control)
        End Set
    End Property

    ''' <summary>
    ''' 0 安全, 1 減速, 2 停止, 9 運休.
    ''' </summary>
    Public WriteOnly Property SignalLabel As Integer
        Set(value As Integer)
            Select Case value
                Case 0
                    Label2.Text = "安全"
                    Label2.BackColor = Color.LightGreen
                Case 1
                    Label2.Text = "減速"
                    Label2.BackColor = Color.Yellow
                Case 2
                    Label2.Text = "停止"
                    Label2.BackColor = Color.LightPink
                Case 9
                    Label2.Text = "運休"
                    Label2.BackColor = Color.LightGray
            End Select
        End Set
    End Property

    ''' <summary>
    ''' True while route and section are being edited.
    ''' </summary>
    Public ReadOnly Property Henkou As Boolean
        Get
            Return CheckBox1.Checked
        End Get
    End Property

    Public Property Rosen As Integer
        Get
            Return NumericUpDown1.Value
        End Get
        Set(value As Integer)
            NumericUpDown1.Value = value
        End Set
    End Property

    Public Property Kukan As Integer
        Get
            Return NumericUpDown2.Value
        End Get
        Set(value As Integer)
            NumericUpDown2.Value = value
        End Set
    End Property

    Public Property Train_Color As Color
        Get
            Return Label1.BackColor
        End Get
        Set(value As Color)
            Label1.BackColor = value
        End Set
    End Property

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        RaiseEvent Stop_Click(Index)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        RaiseEvent Revers_Click(Index)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        RaiseEvent Point_Click(Index)
    End Sub

    ''' <summary>
    ''' Route and section can be edited only while 変更 is on. The event follows the change, so
    ''' turning it off applies them.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        NumericUpDown1.Enabled = CheckBox1.Checked
        NumericUpDown2.Enabled = CheckBox1.Checked
        RaiseEvent Henkou_Click(Index)
    End Sub

    Private Sub Label1_DoubleClick(sender As Object, e As EventArgs) Handles Label1.DoubleClick
        RaiseEvent Color_DClick(Index)
    End Sub

End Class
