' Drives six trains over a serial link. A timer sends each train's speed, target track positions
' and command bytes in a checksummed frame, and received frames report each train's actual speed
' and positions. Each position is one byte: bit 7 direction, bit 6 phase (相), bits 3–5 route, bits
' 0–2 section. receive_data decodes a frame, advances targets on section changes, runs the turnout
' state machine through pnt_array and picks stop, slow or clear through 安全確認; Timer1_Tick then
' ramps speeds toward those choices and transmits. Both run on the UI thread and share the 列車
' array.
Imports System.IO
Imports System.Text

Public Class Form1
    ''' <summary>
    ''' A received frame is 100 bytes, with byte 99 as its checksum; a transmitted frame is 102
    ''' bytes.
    ''' </summary>
    Const RX_BYTE As Integer = 100
    Const TX_BYTE As Integer = 102
    ''' <summary>
    ''' The highest train index, so every per-train array and loop covers six trains, 0 to 5.
    ''' </summary>
    Const 列車数 As Integer = 5
    Public Class train
        Public Index As Integer
        ''' <summary>
        ''' The plain fields hold what the last received frame reported, and the ...set fields hold
        ''' the targets Timer1_Tick sends.
        ''' </summary>
        Public 現位置, 前位置, 次位置, 次々位置, 現位置set, 前位置set, 次位置set, 次々位置set As Byte
        ''' <summary>
        ''' スピード is the speed chosen from the signal, Remスピード the ramped value actually sent, and
        ''' Realスピード the speed reported back.
        ''' </summary>
        Public スピード, Remスピード, Setスピード, Realスピード As Integer
        ''' <summary>
        ''' 区間変化 holds the received section-change flag (&amp;H80 when set) and is sent back. Point
        ''' is the turnout command byte sent each tick, and each received frame resets it to 0.
        ''' </summary>
        Public 区間変化, Point, point_ret As Byte
        Public 安全 As String
        ''' <summary>
        ''' Turnout state: 0 idle, 1 armed by the point button, 2 route granted but not yet sent, 3
        ''' sent and waiting for the exit, 4 held at a stop because the route was not clear.
        ''' </summary>
        Public ポイント As Integer
        ''' <summary>
        ''' 逆転処理 sets this to 3; Timer1_Tick sends the full header once for it and resets it to 0.
        ''' </summary>
        Public 逆転 As Integer
        Public 相変更FLAG As Boolean
        ''' <summary>
        ''' Places the train at route ro, section pos and direction d, and writes the phase chosen
        ''' by 相確認 on its signal label. Previous, next and next-next are always the neighbouring
        ''' sections in ascending order, whatever d is, and each wraps within the route's eight
        ''' sections.
        ''' </summary>
        Public Sub 列車設定(ByVal d As Integer, ByVal ro As Integer, ByVal pos As Integer)
            Dim 相 As Integer

            相 = Form1.相確認(ro, Index)
            Form1.signal_label(Index).Text = 相

            現位置set = 128 * d + 64 * 相 + 8 * ro + pos
            前位置set = 128 * d + 64 * 相 + 8 * ro + ((pos - 1) And 7)
            次位置set = 128 * d + 64 * 相 + 8 * ro + ((pos + 1) And 7)
            次々位置set = 128 * d + 64 * 相 + 8 * ro + ((pos + 2) And 7)
        End Sub
        ''' <summary>
        ''' Runs when the train reports a section change. Only the next-next target moves one
        ''' section further: up while the reported direction bit is clear, down while it is set.
        ''' Direction, phase and route bits come from the reported current position.
        ''' </summary>
        Public Sub 区間変更()
            Dim ro As Integer

            ro = 現位置 And &HF8
            ' Example: current &H15 and next-next &H17 with direction clear give ((7+1) And 7) +
            ' &H10 = &H10, so the section wraps from 7 to 0.
            If (現位置 And &H80) = 0 Then
                次々位置set = ((次々位置 + 1) And 7) + ro
            Else
                次々位置set = ((次々位置 - 1) And 7) + ro
            End If
        End Sub
        ''' <summary>
        ''' Turns the train round. The old previous position, with bit 7 flipped, becomes the
        ''' current target, and the old current becomes the previous. Next and next-next are then
        ''' derived in the new direction. Example: previous &amp;H13 and current &amp;H14 give
        ''' current &amp;H93, previous &amp;H94, next &amp;H92 and next-next &amp;H91.
        ''' </summary>
        Public Sub 逆転処理()
            Dim ro As Integer
            現位置set = 前位置 Xor 128
            前位置set = 現位置 Xor 128
            ro = 現位置set And &HF8
            If (現位置set And &H80) = 0 Then
                次位置set = ((現位置set + 1) And 7) + ro
                次々位置set = ((現位置set + 2) And 7) + ro
            Else
                次位置set = ((現位置set - 1) And 7) + ro
                次々位置set = ((現位置set - 2) And 7) + ro
            End If
            逆転 = 3
        End Sub
        ''' <summary>
        ''' Flips the phase bit of all four targets together and raises 相変更FLAG, so the next tick
        ''' sends the full header. The new phase is taken from the reported current position, not
        ''' from the current target.
        ''' </summary>
        Public Sub 相変更()
            Dim aux As Integer
            ' aux is 0 or 64; 191 (&HBF) clears bit 6 before aux is added.
            aux = ((現位置 Xor 64) And 64)
            現位置set = ((現位置 And 191) + aux)
            前位置set = ((前位置 And 191) + aux)
            次位置set = ((次位置 And 191) + aux)
            次々位置set = ((次々位置 And 191) + aux)
            相変更FLAG = True
        End Sub
        ''' <summary>
        ''' Every position starts at 120 (&amp;H78: phase bit set, route 7, section 0). If the
        ''' current target is still 120 after 設定.csv is read, Form1_Load leaves that train's check
        ''' box clear.
        ''' </summary>
        Public Sub New(ByVal i As Integer)
            Index = i
            現位置 = 120
            前位置 = 120
            次位置 = 120
            次々位置 = 120
            現位置set = 120
            前位置set = 120
            次位置set = 120
            次々位置set = 120
        End Sub
        ''' <summary>
        ''' Exposes the Point command byte as a string; a value that is set is converted back to a
        ''' Byte.
        ''' </summary>
        Public Property Name() As String
            Get
                Return Point
            End Get
            Set(ByVal val As String)
                Point = val
            End Set
        End Property
    End Class
    ''' <summary>
    ''' One control of each kind per train, copied in Form1_Load from the designer's template
    ''' controls and indexed by train number.
    ''' </summary>
    Private Slider1 As New List(Of TrackBar)
    Private DirBtn As New List(Of Button)
    Private PointBtn As New List(Of Button)
    Private Shape1 As New List(Of PowerPacks.RectangleShape)
    Private Shape2 As New List(Of PowerPacks.RectangleShape)
    Private combo1 As New List(Of ComboBox)
    Private combo2 As New List(Of ComboBox)
    Private signal_label As New List(Of Label)
    Private enable_check As New List(Of CheckBox)

    ''' <summary>
    ''' A per-train request, set when a train is placed from its check box, to send the full header
    ''' once on the next tick.
    ''' </summary>
    Private 全転送(10) As Boolean
    Private 逆転(10) As Integer
    Private 処理中 As Boolean

    Private xxxx As Integer

    Public 列車() As train
    Private Inidata() As train
    Public ポイント As pnt_array
    ''' <summary>
    ''' One turnout: an entry position for each travel direction, the position the turnout leads to,
    ''' and the section after that (the exit). Forward values have bit 7 clear and reverse values
    ''' have it set. None of them carry a phase bit, so callers compare with bit 6 masked off.
    ''' </summary>
    Public Class pnt
        Public P番号 As Integer

        Public 正In位置 As Integer   '_in
        Public 逆In位置 As Integer
        Public 正Next位置 As Integer 'Next
        Public 逆Next位置 As Integer
        Public 正Out位置 As Integer  'Out
        Public 逆Out位置 As Integer

        ''' <summary>
        ''' Example: n=1, ri=1, pi=3, ro=2, po=0 gives forward in 11, next 16, out 17, and reverse
        ''' in 144, next 139, out 138 (section 3−1=2 on route 1).
        ''' </summary>
        Public Sub New(ByVal n As Integer, ByVal ri As Integer, ByVal pi As Integer, ByVal ro As Integer, ByVal po As Integer)
            P番号 = n
            正In位置 = 8 * ri + pi
            正Next位置 = 8 * ro + po
            逆In位置 = 128 + 8 * ro + po
            逆Next位置 = 128 + 8 * ri + pi
            正Out位置 = 8 * ro + ((po + 1) And 7)
            逆Out位置 = 128 + 8 * ri + ((pi - 1) And 7)
        End Sub
        Public Function 進入位置(ByVal p As Integer) As Boolean
            If p = 正In位置 Then Return True
            If p = 逆In位置 Then Return True
            Return False
        End Function
        Public Function 出口位置(ByVal p As Integer) As Boolean
            If p = 正Out位置 Then Return True
            If p = 逆Out位置 Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Returns the next position for whichever entry p matches, or 0 when p matches neither;
        ''' Out位置 does the same for exits.
        ''' </summary>
        Public Function Next位置(ByVal p As Integer) As Integer
            If p = 正In位置 Then Return 正Next位置
            If p = 逆In位置 Then Return 逆Next位置
            Return 0
        End Function
        Public Function Out位置(ByVal p As Integer) As Integer
            If p = 正In位置 Then Return 正Out位置
            If p = 逆In位置 Then Return 逆Out位置
            Return 0
        End Function

        Public Property 番号() As String
            Get
                Return P番号
            End Get

            Set(ByVal val As String)
                P番号 = CInt(val)
            End Set
        End Property
        ''' <summary>
        ''' Replaces only bits 0–2 of the forward entry, then rebuilds the reverse next and reverse
        ''' exit from it, so the two directions stay mirror images.
        ''' </summary>
        Public Property 区間1() As String
            Get
                Return 正In位置 And 7
            End Get

            Set(ByVal val As String)
                正In位置 = (正In位置 And &HF8) + val
                逆Next位置 = 128 + 正In位置
                逆Out位置 = ((逆Next位置 And &HF8) + ((val - 1) And 7))
            End Set
        End Property
        ''' <summary>
        ''' 56 (&amp;H38) selects the route bits and 199 (&amp;HC7) clears them. The getter's
        ''' division is exact because the masked value is a multiple of 8.
        ''' </summary>
        Public Property 路線1() As String
            Get
                Return (正In位置 And 56) / 8
            End Get

            Set(ByVal val As String)
                正In位置 = (正In位置 And 199) + val * 8
                逆Next位置 = 128 + 正In位置
                逆Out位置 = ((逆Next位置 And &HF8) + ((正In位置 - 1) And 7))
            End Set
        End Property
        ''' <summary>
        ''' Editing the reverse entry rebuilds the forward next as the same position with bit 7
        ''' cleared, and the forward exit as the section after that.
        ''' </summary>
        Public Property 区間2() As String
            Get
                Return 逆In位置 And 7
            End Get

            Set(ByVal val As String)
                逆In位置 = (逆In位置 And &HF8) + val
                正Next位置 = 逆In位置 And &H7F
                正Out位置 = ((正Next位置 And &HF8) + ((正Next位置 + 1) And 7))
            End Set
        End Property
        Public Property 路線2() As String
            Get
                Return (逆In位置 And 56) / 8
            End Get

            Set(ByVal val As String)
                逆In位置 = (逆In位置 And 199) + val * 8
                正Next位置 = 逆In位置 And &H7F
                正Out位置 = ((正Next位置 And &HF8) + ((正Next位置 + 1) And 7))
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Reads 設定.csv (Shift-JIS) as direction, route, section and places train i from line i.
    ''' Reading stops at end of file or after 列車数+1 lines, so any extra lines are ignored. Each line
    ''' needs at least three fields.
    ''' </summary>
    Sub 設定読込()
        Dim dt() As String
        Dim temp As String
        Dim F1 As New System.IO.StreamReader("設定.csv", System.Text.Encoding.GetEncoding("Shift-JIS"))
        Dim i As Integer

        i = 0
        Do
            temp = F1.ReadLine()
            If IsNothing(temp) Then
                Exit Do
            End If
            dt = temp.Split(",")

            ' A row with route 7 leaves the train at its start value. Placing a train on route 7
            ' would make 相確認 see the other trains still at 120, all on route 7, and end the
            ' program as soon as two of them match.
            If dt(1) <> 7 Then
                列車(i).列車設定(dt(0), dt(1), dt(2))
            End If
            i = i + 1
        Loop Until i > 列車数
        F1.Close()
    End Sub
    ''' <summary>
    ''' Writes one line per train: the direction bit, route and section of its current target, in
    ''' the format 設定読込 reads. The phase is not written; 列車設定 recomputes it on load.
    ''' </summary>
    Sub 設定保存()
        Dim i As Integer
        Dim F1 As New System.IO.StreamWriter("設定.csv")
        Dim temp1, temp2, temp3 As String

        For i = 0 To 列車数
            ' Str puts a leading space before non-negative numbers, so a line looks like " 0, 2,
            ' 5".
            temp1 = Str((列車(i).現位置set And 128) / 128)
            temp2 = Str((列車(i).現位置set And 56) / 8)
            temp3 = Str(列車(i).現位置set And 7)
            F1.WriteLine(temp1 + "," + temp2 + "," + temp3)
        Next
        F1.Close()
    End Sub
    ''' <summary>
    ''' Returns the phase for train i on route ro: the opposite of the phase of the one other train
    ''' whose current target is on that route, or 0 when there is none. A second such train shows a
    ''' message box and ends the whole program.
    ''' </summary>
    Public Function 相確認(ByVal ro As Integer, ByVal i As Integer) As Integer
        Dim j As Integer
        Dim 相 As Integer

        相 = -1
        For j = 0 To 列車数
            If j <> i Then
                ' Example: another train at &H58 (phase bit set, route 3) gives phase 0 for route
                ' 3.
                If (8 * ro) = (列車(j).現位置set And &H38) Then
                    If 相 <> -1 Then
                        MsgBox("相が重複しました。")
                        End
                    End If
                    If (列車(j).現位置set And &H40) = 0 Then
                        相 = 1
                    Else
                        相 = 0
                    End If
                End If
            End If
        Next
        If 相 = -1 Then
            相 = 0
        End If
        Return 相
    End Function
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SerialPort1.Close()
    End Sub

    ''' <summary>
    ''' Opens the serial port, builds the per-train controls and trains, restores placements, loads
    ''' the turnout table, then shows Form3 and starts the timer. 初期 is set before the timer starts,
    ''' so every tick sends the full header until a received frame echoes train 0's targets.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim f As Integer
        Dim dist As Integer
        Dim shapecontainer As PowerPacks.ShapeContainer

        受信BYTE = 10
        SerialPort1.PortName = "COM4"
        SerialPort1.BaudRate = 115200
        SerialPort1.Parity = IO.Ports.Parity.None
        SerialPort1.DataBits = 8
        SerialPort1.StopBits = IO.Ports.StopBits.One
        SerialPort1.Open()

        ' DataReceived is raised once 100 bytes, one full received frame, are waiting.
        SerialPort1.ReceivedBytesThreshold = RX_BYTE

        dist = 100

        ReDim 列車(列車数)
        ReDim Inidata(列車数)
        shapecontainer = New PowerPacks.ShapeContainer
        shapecontainer.Parent = Me
        ' Each copy takes its size and font from a template control and is shifted right by f
        ' times dist, which is 100 pixels.
        For f = 0 To 列車数
            Slider1.Add(New TrackBar)
            DirBtn.Add(New Button)
            PointBtn.Add(New Button)
            signal_label.Add(New Label)
            combo1.Add(New ComboBox)
            combo2.Add(New ComboBox)
            enable_check.Add(New CheckBox)
            Shape1.Add(New PowerPacks.RectangleShape)
            Shape2.Add(New PowerPacks.RectangleShape)

            Slider1(f).Orientation = Orientation.Vertical
            Slider1(f).Height = TrackBar1.Height
            Slider1(f).Top = TrackBar1.Top
            Slider1(f).Left = TrackBar1.Left + f * dist
            Slider1(f).Maximum = 127
            Slider1(f).TickFrequency = 10
            Slider1(f).Parent = Me
            AddHandler Slider1(f).Scroll, AddressOf TrackBar1_Scroll

            DirBtn(f).Height = Button1.Height
            DirBtn(f).Top = Button1.Top
            DirBtn(f).Width = Button1.Width
            DirBtn(f).Left = Button1.Left + f * dist
            ' Str(f) gives " 0", " 1" and so on; the handlers read it back with Val, which skips
            ' the space.
            DirBtn(f).Name = Str(f)
            DirBtn(f).Text = "逆転"
            DirBtn(f).BackColor = Color.Pink
            DirBtn(f).Parent = Me
            AddHandler DirBtn(f).Click, AddressOf Button1_Click

            PointBtn(f).Height = Button2.Height
            PointBtn(f).Top = Button2.Top
            PointBtn(f).Width = Button2.Width
            PointBtn(f).Left = Button2.Left + f * dist
            PointBtn(f).Name = Str(f)
            PointBtn(f).Text = "ﾎﾟｲﾝﾄ"
            PointBtn(f).Parent = Me
            AddHandler PointBtn(f).Click, AddressOf Button2_Click

            combo1(f).Height = ComboBox1.Height
            combo1(f).Top = ComboBox1.Top
            combo1(f).Width = ComboBox1.Width
            combo1(f).Left = ComboBox1.Left + f * dist
            combo1(f).Font = ComboBox1.Font
            ' While a combo box is disabled, receive_data overwrites it with the reported route
            ' and section. Unchecking the train's box enables it for editing.
            combo1(f).Enabled = False
            combo1(f).Parent = Me
            For i As Integer = 0 To 2
                combo1(f).Items.Add(Str(i))
            Next
            combo2(f).Height = ComboBox2.Height
            combo2(f).Top = ComboBox2.Top
            combo2(f).Width = ComboBox2.Width
            combo2(f).Left = ComboBox2.Left + f * dist
            combo2(f).Font = ComboBox2.Font
            combo2(f).Enabled = False
            combo2(f).Parent = Me
            For i As Integer = 0 To 7
                combo2(f).Items.Add(Str(i))
            Next

            signal_label(f).AutoSize = False
            signal_label(f).Height = Label3.Height
            signal_label(f).Top = Label3.Top
            signal_label(f).Width = Label3.Width
            signal_label(f).Left = Label3.Left + f * dist
            signal_label(f).Font = Label3.Font
            signal_label(f).BorderStyle = Label3.BorderStyle
            signal_label(f).Parent = Me

            enable_check(f).AutoSize = False
            enable_check(f).Height = CheckBox1.Height
            enable_check(f).Top = CheckBox1.Top
            enable_check(f).Width = CheckBox1.Width
            enable_check(f).Left = CheckBox1.Left + f * dist
            enable_check(f).Font = CheckBox1.Font
            enable_check(f).Text = CheckBox1.Text
            enable_check(f).Name = Str(f)
            enable_check(f).Checked = False
            Me.Controls.Add(enable_check(f))
            AddHandler enable_check(f).CheckedChanged, AddressOf CheckBox1_CheckedChanged


            Shape1(f).Height = RectangleShape1.Height
            Shape1(f).Location = RectangleShape1.Location
            Shape1(f).Width = RectangleShape1.Width
            Shape1(f).BorderColor = RectangleShape1.BorderColor
            Shape1(f).BorderWidth = 3
            Shape1(f).Left = RectangleShape1.Location.X + f * dist
            Shape1(f).Parent = shapecontainer

            Shape2(f).Height = RectangleShape2.Height
            Shape2(f).Location = RectangleShape2.Location
            Shape2(f).Width = RectangleShape2.Width
            Shape2(f).BorderColor = RectangleShape2.BorderColor
            Shape2(f).FillColor = RectangleShape2.FillColor
            Shape2(f).FillStyle = RectangleShape2.FillStyle
            Shape2(f).BorderWidth = 3
            Shape2(f).Left = RectangleShape2.Location.X + f * dist
            Shape2(f).Parent = shapecontainer

            列車(f) = New train(f)
        Next
        列車(0).列車設定(0, 0, 0)
        設定読込()
        ' Checking a box here raises CheckBox1_CheckedChanged, but 設定Flag is still False, so the
        ' handler returns at once. The positions just read are therefore not replaced from the
        ' combo boxes.
        For i As Integer = 0 To 列車数
            If 列車(i).現位置set <> 120 Then
                enable_check(i).Checked = True
            End If
        Next
        設定Flag = True

        ポイント = New pnt_array
        ポイント.読込()

        初期 = True

        Form3.Show()
        Form3.Location = New Point(Me.Location.X + Me.Size.Width, Me.Location.Y)
        Timer1.Enabled = True
    End Sub

    Dim 受信BYTE As Integer
    Dim 初期 As Boolean
    Dim 設定Flag As Boolean

    Private Sub DataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        ' Serial events arrive on a worker thread. BeginInvoke queues the handler on the UI thread,
        ' so it never runs at the same time as Timer1_Tick, and the worker thread does not wait on
        ' it, so closing the port cannot hang.
        Me.BeginInvoke(New myDelegate(AddressOf receive_data))
    End Sub
    ''' <summary>
    ''' Decodes one frame, then updates reported positions, turnout commands, signals and gauges, in
    ''' that order. DataReceived queues it on the UI thread.
    ''' </summary>
    Public Sub receive_data()
        Dim sum, i As Integer
        Dim rx_array(RX_BYTE - 1) As Byte
        Dim i1, i2, i3, i4 As Integer


        ' A frame is the first 100 waiting bytes; with fewer nothing is read and the bytes stay in
        ' the port buffer.
        If SerialPort1.BytesToRead() < RX_BYTE Then Exit Sub

        t_span = Now - t_check1
        t_check1 = Now

        SerialPort1.Read(rx_array, 0, RX_BYTE)
        ' Byte 99 must equal the sum of bytes 0 to 98 modulo 256, or the whole frame is dropped,
        ' with what waits after it, so that the next frame starts afresh.
        For i = 0 To 98
            sum = sum + rx_array(i)
        Next
        sum = sum Mod 256

        If rx_array(99) <> sum Then
            Label2.Text = "RX_Error"
            SerialPort1.DiscardInBuffer()
            Exit Sub
        End If

        ' During start-up no train data is used. Only train 0's echoed positions (bytes 4–7) are
        ' checked against the targets being sent, and normal processing begins after the first
        ' frame where all four match.
        If 初期 = True Then
            i1 = (rx_array(4) = 列車(0).現位置set)
            i2 = (rx_array(5) = 列車(0).前位置set)
            i3 = (rx_array(6) = 列車(0).次位置set)
            i4 = (rx_array(7) = 列車(0).次々位置set)

            ' Each comparison stores a Boolean in an Integer (True is −1), so the bitwise And is
            ' non-zero only when all four are True.
            If i1 And i2 And i3 And i4 Then
                初期 = False
            End If
        Else

            ' Each train has a 10-byte record at offset 10 times its index. Byte 0 is real speed,
            ' bytes 4–7 are current, previous, next and next-next, byte 8 is the section change
            ' and byte 9 the point return.
            For i = 0 To 列車数
                列車(i).Realスピード = rx_array(受信BYTE * i)
                列車(i).現位置 = rx_array(受信BYTE * i + 4)
                列車(i).前位置 = rx_array(受信BYTE * i + 5)
                列車(i).次位置 = rx_array(受信BYTE * i + 6)
                列車(i).次々位置 = rx_array(受信BYTE * i + 7)
                列車(i).区間変化 = rx_array(受信BYTE * i + 8)
                列車(i).point_ret = rx_array(受信BYTE * i + 9)

                Label2.Text = Strings.Right("0" + Hex(列車(0).現位置), 2) + ":" + Strings.Right("0" + Hex(列車(0).前位置), 2) + ":" + Strings.Right("0" + Hex(列車(0).次位置), 2) + ":" + Strings.Right("0" + Hex(列車(0).次々位置), 2)
                If combo1(i).Enabled = False Then
                    ' (8+16+32) is the route mask &H38, and dividing by 8 gives a route from 0 to
                    ' 7.
                    combo1(i).Text = (列車(i).現位置 And (8 + 16 + 32)) / 8
                    combo2(i).Text = 列車(i).現位置 And (1 + 2 + 4)
                End If

                列車(i).Point = 0
                ' &H80 means the train has entered a new section. Its next-next target moves on,
                ' and if Form3's worker is idle, 位置設定 runs and then the redraw starts.
                If 列車(i).区間変化 = &H80 Then
                    Label2.Text = Hex(列車(i).区間変化)
                    列車(i).区間変更()
                    If Form3.BackgroundWorker1.IsBusy = False Then
                        Form3.位置設定()
                        Form3.BackgroundWorker1.RunWorkerAsync()
                    End If
                End If
            Next


            ' Turnout state machine. In states 1 and 4 the train looks for a turnout entry at its
            ' current position; in state 3 it waits to reach that turnout's exit.
            For i = 0 To 列車数
                Select Case 列車(i).ポイント
                    Case 1, 4
                        ' ポイント位置 stores the matched position in ポイント.pos, which ポイント次位置 and
                        ' ポイントOut位置 read, so it must be called first.
                        i1 = ポイント.ポイント位置(列車(i).現位置)
                        If i1 >= 0 Then
                            ' Each ポイント安全 call is evaluated afresh, and a result of 0 may flip
                            ' another train's phase. If the route is clear, the next targets
                            ' follow the turnout with the train's phase bit added, and state 2
                            ' triggers header &H1C. If it is blocked, state 4 stops the train and
                            ' the check repeats every frame.
                            If ポイント安全(ポイント.ポイント次位置(i1), i) = 0 Then
                                列車(i).Point = &HC0 + ポイント.ポイント番号(i1)
                                列車(i).次位置set = ポイント.ポイント次位置(i1) + (列車(i).現位置 And &H40)
                                列車(i).次々位置set = ポイント.ポイントOut位置(i1) + (列車(i).現位置 And &H40)
                                列車(i).ポイント = 2
                            ElseIf ポイント安全(ポイント.ポイント次位置(i1), i) = 1 Then
                                列車(i).ポイント = 4
                            ElseIf ポイント安全(ポイント.ポイント次位置(i1), i) = 2 Then
                                列車(i).ポイント = 4
                            End If
                        End If
                    ' At an exit the train sends &H80 plus the turnout number and returns to state
                    ' 0, except train 0, which is re-armed at state 1.
                    Case 3
                        i2 = ポイント.ポイント出口位置(列車(i).現位置)
                        If i2 >= 0 Then
                            列車(i).Point = &H80 + ポイント.ポイント番号(i2)
                            列車(i).ポイント = 0
                            If i = 0 Then
                                列車(i).ポイント = 1
                            End If
                            PointBtn(i).BackColor = Button2.BackColor
                        End If
                End Select
            Next

            ' State 4 forces a stop without looking at other trains; otherwise 安全確認 decides.
            For i = 0 To 列車数
                If 列車(i).ポイント = 4 Then
                    列車(i).安全 = "停止"
                Else
                    列車(i).安全 = 安全確認(i)
                End If
                Select Case 列車(i).安全
                    Case "停止"
                        列車(i).スピード = 0
                        signal_label(i).BackColor = Color.LightPink
                    Case "減速"
                        ' The slow signal caps speed at 35: slider 80 gives 35, slider 20 gives
                        ' 20.
                        If Slider1(i).Value > 35 Then
                            列車(i).スピード = 35
                        Else
                            列車(i).スピード = Slider1(i).Value
                        End If
                        signal_label(i).BackColor = Color.Yellow

                    Case "安全"
                        列車(i).スピード = Slider1(i).Value
                        signal_label(i).BackColor = Color.LightGreen
                End Select

                ' The filled bar shows the reported speed as a share of the maximum 127, growing
                ' up from the frame's bottom. Example: speed 64 in a 200-pixel frame gives about
                ' 101 pixels.
                Shape2(i).Height = 列車(i).Realスピード / Slider1(i).Maximum * Shape1(i).Height
                Shape2(i).Top = Shape1(i).Top + Shape1(i).Height - Shape2(i).Height

                If (列車(i).現位置 And &H80) Then
                    DirBtn(i).BackColor = Color.Pink
                Else
                    DirBtn(i).BackColor = Button1.BackColor
                End If

            Next

            ' Measured from when this frame was read; only the milliseconds part is shown.
            t_span = Now - t_check1
            Label4.Text = t_span.Milliseconds
        End If
    End Sub
    Dim t_check1 As DateTime, t_span As TimeSpan

    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As EventArgs) Handles TrackBar1.Scroll
        Dim obj As TrackBar = TryCast(sender, System.Windows.Forms.TrackBar)
        If (obj IsNot Nothing) Then
            Label1.Text = obj.Value
        End If
    End Sub
    Dim TxAux(10) As Byte
    Private Int番号 As Integer
    Private Point_Max As Integer
    ''' <summary>
    ''' Sends the control frame every tick. It ramps the sent speeds, picks one header per train
    ''' from pending requests, then packs the frame with sync bytes and a checksum.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Dim cnt As Integer
        Dim sum As Integer
        Dim tx_b As Integer
        Dim tx_array(TX_BYTE + 1) As Byte
        Dim txHeader(列車数) As Byte
        Dim step1, step2 As Integer
        Dim i As Integer

        step1 = 5
        step2 = 10

        ' Speed rises by 5 and falls by 10 per tick. Rising clamps at the target (30 toward 33
        ' gives 33). Falling clamps only at 0, so 12 toward 5 gives 2, and the next tick climbs
        ' back to 5.
        For i = 0 To 列車数
            If 列車(i).Remスピード < 列車(i).スピード Then
                列車(i).Remスピード = 列車(i).Remスピード + step1
                If 列車(i).Remスピード > 列車(i).スピード Then
                    列車(i).Remスピード = 列車(i).スピード
                End If
            ElseIf 列車(i).Remスピード > 列車(i).スピード Then
                列車(i).Remスピード = 列車(i).Remスピード - step2
                If 列車(i).Remスピード < 0 Then
                    列車(i).Remスピード = 0
                End If
            End If
        Next

        ' Header 8 is a plain update. Start-up, a placement, a phase flip or a reversal asks for
        ' 31, and a section change asks for 24. Only the first pending request in this order is
        ' sent and cleared; the others wait for later ticks.
        For i = 0 To 列車数
            txHeader(i) = 8
            If 初期 Then
                txHeader(i) = 31
            ElseIf (全転送(i) = True) Then
                txHeader(i) = 31
                全転送(i) = False
            ElseIf (列車(i).相変更FLAG = True) Then
                txHeader(i) = 31
                列車(i).相変更FLAG = False
            ElseIf 列車(i).逆転 = 3 Then
                txHeader(i) = 31
                列車(i).逆転 = 0

            ElseIf 列車(i).区間変化 = &H80 Then
                txHeader(i) = 24
                列車(i).区間変化 = 0
            End If
            ' A granted turnout (state 2) overrides the chosen header with &H1C once and moves the
            ' train to state 3.
            If 列車(i).ポイント = 2 Then
                txHeader(i) = &H1C
                列車(i).ポイント = 3
            End If
            ' Bit &H20 is always added, so headers go out as &H28, &H38, &H3C or &H3F.
            txHeader(i) = txHeader(i) Or &H20
        Next

        ' Sync bytes &H55 &HAA come first, then nine bytes per train from byte 2. Six trains fill
        ' bytes 2–55, and bytes 56–100 stay 0.
        tx_array(0) = &H55
        tx_array(1) = &HAA
        tx_b = 2

        For i = 0 To 列車数
            tx_array(tx_b) = txHeader(i) : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).Remスピード : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).現位置set : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).前位置set : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).次位置set : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).次々位置set : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).区間変化 : tx_b = tx_b + 1
            tx_array(tx_b) = 列車(i).Point : tx_b = tx_b + 1
            tx_array(tx_b) = TxAux(i) : tx_b = tx_b + 1
        Next

        ' The checksum is the sum of bytes 2 to 100 modulo 256, placed in byte 101; the sync bytes
        ' are left out. Write then sends bytes 0 to 101.
        For cnt = 2 To RX_BYTE
            sum = sum + tx_array(cnt)
        Next
        sum = sum Mod 256
        tx_array(TX_BYTE - 1) = sum
        SerialPort1.Write(tx_array, 0, TX_BYTE)
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        Dim obj As Button = TryCast(sender, System.Windows.Forms.Button)
        Dim id As Integer
        If (obj IsNot Nothing) Then
            Label1.Text = obj.Name
            id = Val(obj.Name)
            ' Toggles the request between 0 and 1; a press in states 2 to 4 does nothing.
            Select Case 列車(id).ポイント
                Case 0
                    列車(id).ポイント = 1
                    PointBtn(id).BackColor = Color.Pink
                Case 1
                    列車(id).ポイント = 0
                    PointBtn(id).BackColor = Button2.BackColor
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Reverses the train named by the button. The next tick sends the new targets with the full
    ''' header.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim obj As Button = TryCast(sender, System.Windows.Forms.Button)
        Dim id As Integer
        If (obj IsNot Nothing) Then
            Label1.Text = obj.Name
            id = Val(obj.Name)
            列車(id).逆転処理()
        End If
    End Sub

    ''' <summary>
    ''' Compares train n's next and next-next reported positions with every other train's current,
    ''' previous and next, on route and section only (&amp;H3F). A match on next means stop, a match
    ''' on next-next means slow, and stop wins over slow. Example: next &amp;H13 against another
    ''' train's previous &amp;H93 gives stop.
    ''' </summary>
    Public Function 安全確認(ByVal n) As String
        Dim i As Integer
        Dim result1 As String
        Dim hit1, hit2 As Boolean

        hit1 = False
        hit2 = False
        i = 0
        Do
            If i <> n Then
                If (列車(n).次位置 And &H3F) = (列車(i).現位置 And &H3F) Then hit1 = True
                If (列車(n).次位置 And &H3F) = (列車(i).前位置 And &H3F) Then hit1 = True
                If (列車(n).次位置 And &H3F) = (列車(i).次位置 And &H3F) Then hit1 = True
                If (列車(n).次々位置 And &H3F) = (列車(i).現位置 And &H3F) Then hit2 = True
                If (列車(n).次々位置 And &H3F) = (列車(i).前位置 And &H3F) Then hit2 = True
                If (列車(n).次々位置 And &H3F) = (列車(i).次位置 And &H3F) Then hit2 = True
            End If
            i = i + 1
        Loop Until i > 列車数
        result1 = "安全"
        If hit2 Then result1 = "減速"
        If hit1 Then result1 = "停止"
        Return result1
    End Function

    ''' <summary>
    ''' Checks the position a turnout would send train n to. It returns 1 if that position matches,
    ''' on route and section, any of another train's four positions, and 2 if two or more other
    ''' trains are on its route; 2 overrides 1. When the route is clear and exactly one other train
    ''' is on it, that train's phase is flipped if it equals train n's.
    ''' </summary>
    Public Function ポイント安全(ByVal 次 As Object, ByVal n As Object)
        Dim i As Integer
        Dim hit As Boolean = False
        Dim result As Integer
        Dim 同路線数 As Integer
        Dim 同路線 As Integer

        result = 0
        For i = 0 To 列車数
            If i <> n Then
                If (次 And &H3F) = (列車(i).現位置 And &H3F) Then hit = True
                If (次 And &H3F) = (列車(i).前位置 And &H3F) Then hit = True
                If (次 And &H3F) = (列車(i).次位置 And &H3F) Then hit = True
                If (次 And &H3F) = (列車(i).次々位置 And &H3F) Then hit = True
                If (次 And &H38) = (列車(i).現位置 And &H38) Then
                    同路線数 = 同路線数 + 1
                    同路線 = i
                End If
            End If
        Next
        If (hit = True) Then result = 1
        If 同路線数 >= 2 Then result = 2

        If result = 0 Then
            If 同路線数 = 1 Then
                If (列車(同路線).現位置 And &H40) = (列車(n).現位置 And &H40) Then 列車(同路線).相変更()
            End If
        End If

        Return result
    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Form2.Show()
    End Sub

    ''' <summary>
    ''' Ignored until Form1_Load has restored placements. Checking places the train at direction 0
    ''' on the route and section chosen in the combo boxes and asks for a full transfer. Unchecking
    ''' unlocks the combo boxes.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Dim obj As CheckBox = TryCast(sender, System.Windows.Forms.CheckBox)
        Dim id As Integer
        If 設定Flag = True Then
            If (obj IsNot Nothing) Then
                Label1.Text = obj.Name
                id = Val(obj.Name)
                If obj.Checked = True Then
                    combo1(id).Enabled = False
                    combo2(id).Enabled = False
                    列車(id).列車設定(0, Val(combo1(id).Text), Val(combo2(id).Text))
                    全転送(id) = True
                Else
                    combo1(id).Enabled = True
                    combo2(id).Enabled = True
                End If
            End If
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' A click while the map is still being drawn is skipped.
        If Form3.BackgroundWorker1.IsBusy = False Then Form3.BackgroundWorker1.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Sends &amp;HC0 for train 0 on each tick until the next received frame resets Point to 0.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        列車(0).Point = &HC0


    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        設定保存()
    End Sub

    ''' <summary>
    ''' Growable turnout list, with p_max as its last index (−1 when empty). pos keeps the position
    ''' matched by the latest search.
    ''' </summary>
    Public Class pnt_array
        Public ポイント情報() As pnt
        Public p_max As Integer
        Public pos As Integer

        Public Sub New()
            ReDim ポイント情報(-1)
            p_max = -1
        End Sub
        Public Sub Add(ByVal n As Integer, ByVal r1 As Integer, ByVal k1 As Integer, ByVal r2 As Integer, ByVal k2 As Integer)
            p_max = p_max + 1
            ReDim Preserve ポイント情報(p_max)
            ポイント情報(p_max) = New pnt(n, r1, k1, r2, k2)

        End Sub
        ''' <summary>
        ''' Removes entry n by moving later entries down one place; a negative n is ignored.
        ''' </summary>
        Public Sub Del(ByVal n As Integer)
            Dim i As Integer
            If n < 0 Then Exit Sub

            For i = n To p_max - 1
                ポイント情報(i) = ポイント情報(i + 1)
            Next
            p_max = p_max - 1
            ReDim Preserve ポイント情報(p_max)

        End Sub
        ''' <summary>
        ''' Inserts a blank turnout at index n by growing the array and shifting entries from n up
        ''' one place. Example: A, B, C with n=1 becomes A, blank, B, C.
        ''' </summary>
        Public Sub 挿入(ByVal n As Integer)
            Dim i As Integer
            If n < 0 Then Exit Sub

            p_max = p_max + 1
            ReDim Preserve ポイント情報(p_max)
            ポイント情報(p_max) = New pnt(0, 0, 0, 0, 0)

            For i = p_max To n + 1 Step -1
                ポイント情報(i) = ポイント情報(i - 1)
            Next
            ポイント情報(n) = New pnt(0, 0, 0, 0, 0)


        End Sub
        ''' <summary>
        ''' Writes each turnout as number, then route and section of the forward entry, then route
        ''' and section of the reverse entry. This is the argument order of the pnt constructor that
        ''' 読込 uses.
        ''' </summary>
        Public Sub 保存()
            Dim F1 As New System.IO.StreamWriter("data.ini")
            Dim i As Integer

            For i = 0 To p_max
                F1.Write(ポイント情報(i).P番号 & ",")
                F1.Write(ポイント情報(i).路線1 + ",")
                F1.Write(ポイント情報(i).区間1 + ",")
                F1.Write(ポイント情報(i).路線2 + ",")
                F1.WriteLine(ポイント情報(i).区間2)

            Next
            F1.Close()
        End Sub
        ''' <summary>
        ''' Replaces the table from data.ini, one turnout per line as five comma-separated numbers.
        ''' </summary>
        Public Sub 読込()
            Dim dt() As String
            Dim temp As String
            Dim F1 As New System.IO.StreamReader("data.ini", System.Text.Encoding.GetEncoding("Shift-JIS"))

            p_max = -1
            Do
                temp = F1.ReadLine()
                If IsNothing(temp) Then
                    Exit Do
                End If
                p_max = p_max + 1
                ReDim Preserve ポイント情報(p_max)
                dt = temp.Split(",")
                ポイント情報(p_max) = New pnt(dt(0), dt(1), dt(2), dt(3), dt(4))
            Loop

            F1.Close()
        End Sub
        ''' <summary>
        ''' Finds the first turnout whose entry equals the position with bit 6 cleared, so either
        ''' phase matches. It returns the index, or −1 if none matches.
        ''' </summary>
        Public Function ポイント位置(ByVal 位置 As Integer) As Integer
            Dim i As Integer
            For i = 0 To p_max
                If ポイント情報(i).進入位置(位置 And &HBF) Then
                    pos = 位置 And &HBF
                    Return i
                End If
            Next
            Return -1
        End Function
        Public Function ポイント出口位置(ByVal 位置 As Integer) As Integer
            Dim i As Integer
            For i = 0 To p_max
                If ポイント情報(i).出口位置(位置 And &HBF) Then
                    pos = 位置 And &HBF
                    Return i
                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Reads pos, so the result is only meaningful right after a search that returned n.
        ''' </summary>
        Public Function ポイント次位置(ByVal n As Integer) As Integer
            Return ポイント情報(n).Next位置(pos)
        End Function
        Public Function ポイントOut位置(ByVal n As Integer) As Integer
            Return ポイント情報(n).Out位置(pos)
        End Function
        Public Function ポイント番号(ByVal n As Integer) As Integer
            Return ポイント情報(n).P番号
        End Function

    End Class

    ''' <summary>
    ''' A parameterless delegate that DataReceived uses to queue receive_data through BeginInvoke.
    ''' </summary>
    Public Delegate Sub myDelegate()
End Class
