''' <summary>
''' Runs a serial link to a controller for six trains and shows each train on a row of user
''' controls. A timer sends one 102-byte command frame per tick, and each 100-byte report updates
''' every train's positions and speed, from which signal state and target speed are worked out. Each
''' position is a byte that packs direction, phase, route and section, and the safety checks compare
''' positions masked to route and section. Clicks on the controls set fields on a train object, and
''' the next tick turns them into that train's header byte. A per-train ポイント value goes from 0 to 1
''' on a click, from 1 or 4 to 2 when the point ahead is clear (to 4 when not), from 2 to 3 when a
''' tick sends it, and from 3 back to 0 when the train reports the point's exit.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' One control per train, filled in index order so cont1(i) and 列車(i) describe the same train;
    ''' each control's events pass that index back.
    ''' </summary>
    Dim cont1 As New List(Of contbox.UserControl1)
    Public 列車() As train
    Dim Inidata() As train
    Public ポイント As pnt_array
    ''' <summary>
    ''' Report length and also the receive threshold; the transmit side uses it for buffer size and
    ''' checksum range.
    ''' </summary>
    Const RX_BYTE As Integer = 100
    Const TX_BYTE As Integer = 102
    ''' <summary>
    ''' The highest train index, not a count: every loop runs 0 To 列車数 and every array is ReDim'd to
    ''' it, so six trains are handled.
    ''' </summary>
    Const 列車数 As Integer = 5
    ''' <summary>
    ''' Per-train stride in a report, set to 10 in Form1_Load.
    ''' </summary>
    Dim 受信BYTE As Integer
    ''' <summary>
    ''' True from load until a report echoes train 0's set positions. While it is true, each tick
    ''' sends header 31 for every train and reports only update current and previous positions.
    ''' </summary>
    Dim 初期 As Boolean
    Dim 設定Flag As Boolean
    ''' <summary>
    ''' One-shot flags: set by Henkou_Click and cleared by the next tick after it sends header 31
    ''' for that train.
    ''' </summary>
    Dim 全転送(10) As Boolean
    Dim 逆転(10) As Integer
    Dim 処理中 As Boolean
    Dim xxxx As Integer
    ''' <summary>
    ''' Ninth byte of each train's block in the transmit frame.
    ''' </summary>
    Dim TxAux(10) As Byte
    Dim Int番号 As Integer
    Dim Point_Max As Integer

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SerialPort1.Close()
    End Sub

    ''' <summary>
    ''' Order matters: trains must exist before 設定読込 fills them, and the timer starts last so the
    ''' first tick sees loaded trains and 初期 already set.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "AMRC"
        受信BYTE = 10
        Dim ret As String()
        ret = IO.Ports.SerialPort.GetPortNames()
        ' With no serial port the program shows a message and ends, since every later step needs
        ' the port.
        If ret.Count = 0 Then
            MsgBox("シリアルポートが見つかりません。")
            End
        End If
        ' Takes the first port reported, at 115200 baud, 8 data bits, no parity, one stop bit.
        SerialPort1.PortName = ret(0)
        SerialPort1.BaudRate = 115200
        SerialPort1.Parity = IO.Ports.Parity.None
        SerialPort1.DataBits = 8
        SerialPort1.StopBits = IO.Ports.StopBits.One
        SerialPort1.Open()
        ' DataReceived is raised once at least 100 bytes are waiting.
        SerialPort1.ReceivedBytesThreshold = RX_BYTE

        ' ReDim to 列車数 gives indices 0 to 5, matching the six controls.
        ReDim 列車(列車数)
        ReDim Inidata(列車数)
        For i As Integer = 0 To 列車数
            cont1.Add(New contbox.UserControl1(i))
            ' Places the controls side by side with a 2-pixel gap.
            cont1(i).Left = i * (cont1(0).Width + 2)
            Me.Controls.Add(cont1(i))
            AddHandler cont1(i).Stop_Click, AddressOf Stop_Click
            AddHandler cont1(i).Revers_Click, AddressOf Revers_Click
            AddHandler cont1(i).Point_Click, AddressOf Point_Click
            AddHandler cont1(i).Henkou_Click, AddressOf Henkou_Click
            AddHandler cont1(i).Color_DClick, AddressOf Color_DClick
            列車(i) = New train(i)
        Next
        設定読込()
        設定Flag = True
        ポイント = New pnt_array
        ポイント.読込()
        初期 = True

        Form3.Show()
        Form3.Location = New Point(Location.X + Size.Width + 12, Location.Y)

        ' Copies each train's loaded colour to its control and to the brush Form3 draws that train
        ' with.
        For i As Integer = 0 To 列車数
            cont1(i).Train_Color = 列車(i).表示色
            Form3.識別色(i) = New SolidBrush(列車(i).表示色)
        Next

        Timer1.Enabled = True
    End Sub
    Private Sub DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived

        ' DataReceived runs on a port thread, while receive_data writes to controls. BeginInvoke
        ' queues it on the UI thread without holding the port thread, so closing the port never
        ' waits on a UI thread that waits on it.
        BeginInvoke(New myDelegate(AddressOf receive_data))
    End Sub
    Delegate Sub myDelegate()

    ''' <summary>
    ''' Validates one report, then either continues the start-up handshake or updates every train
    ''' and recomputes point requests, signals and target speeds for the next tick to send.
    ''' </summary>
    Sub receive_data()
        Dim byteData(RX_BYTE - 1) As Byte
        Dim i As Integer
        Dim Int_num As Integer
        Dim cksum As Integer
        Dim 部分一致 As Boolean
        ' A report is the first 100 waiting bytes: 10 bytes per train at offset 10*i (speed at
        ' +0, positions at +4 to +9), with the checksum at 99. Fewer return without reading, and
        ' what follows stays for the next call.
        If SerialPort1.BytesToRead < RX_BYTE Then Exit Sub


        ' t_check1 marks when processing of this report began; the elapsed time is shown at the
        ' end.
        t_span = Now - t_check1
        t_check1 = Now
        SerialPort1.Read(byteData, 0, RX_BYTE)

        '受信データチェック
        For i = 0 To 98
            ' The checksum is the sum of bytes 0 to 98 modulo 256, compared with byte 99.
            cksum += byteData(i)
        Next
        cksum = cksum Mod 256
        If byteData(99) <> cksum Then
            Label2.Text = "RX_Error"
            ' The bytes were not a whole report, so what waits is dropped: the next report starts
            ' afresh.
            SerialPort1.DiscardInBuffer()
            Exit Sub
        End If


        ' Handshake: the controller is taken as ready once it reports train 0's four set positions
        ' back unchanged.
        If 初期 Then
            部分一致 = byteData(4) = 列車(0).現位置set
            部分一致 = 部分一致 And (byteData(5) = 列車(0).前位置set)
            部分一致 = 部分一致 And (byteData(6) = 列車(0).次位置set)
            部分一致 = 部分一致 And (byteData(7) = 列車(0).次々位置set)

            If 部分一致 Then
                初期 = False
            End If


            For i = 0 To 列車数
                列車(i).現位置 = byteData(受信BYTE * i + 4)
                列車(i).前位置 = byteData(受信BYTE * i + 5)
            Next
            区間表示()

        Else
            ' Unpacks each train's block at offset 10*i, so train 2's current position comes from
            ' byte 24.
            For i = 0 To 列車数

                列車(i).Realスピード = byteData(受信BYTE * i)

                列車(i).現位置 = byteData(受信BYTE * i + 4)
                列車(i).前位置 = byteData(受信BYTE * i + 5)
                列車(i).次位置 = byteData(受信BYTE * i + 6)
                列車(i).次々位置 = byteData(受信BYTE * i + 7)
                列車(i).区間変化 = byteData(受信BYTE * i + 8)
                列車(i).point_ret = byteData(受信BYTE * i + 9)

                ' Shows train 0's four positions as two-digit hex, separated by colons.
                Label2.Text = Strings.Right("0" + Hex(列車(0).現位置), 2) & ":" _
                        & Strings.Right("0" + Hex(列車(0).前位置), 2) & ":" _
                        & Strings.Right("0" + Hex(列車(0).次位置), 2) & ":" _
                        & Strings.Right("0" + Hex(列車(0).次々位置), 2)
                ' Rosen and Kukan follow the report only while Henkou is False. For example, 現位置
                ' &H5A gives Rosen 3 and Kukan 2.
                If cont1(i).Henkou = False Then
                    cont1(i).Rosen = (列車(i).現位置 And (8 + 16 + 32)) / 8
                    cont1(i).Kukan = 列車(i).現位置 And 7
                End If
                列車(i).Point = 0

                ' 区間変化 128 stays set until the next tick, which sends header 24 for that train and
                ' clears it.
                If 列車(i).区間変化 = 128 Then
                    Label2.Text = Hex(列車(i).区間変化)
                    列車(i).区間変更()
                    区間表示()
                End If

            Next

            ' Advances each train's point request; Point was cleared to 0 above, so a point
            ' command byte goes out for one tick only.
            For i = 0 To 列車数

                Select Case 列車(i).ポイント
                    Case 1, 4

                        ' ポイント位置 stores the matched position in ポイント.pos, which ポイント次位置 and
                        ' ポイントOut位置 read, so it has to be called right before them.
                        Int_num = ポイント.ポイント位置(列車(i).現位置)
                        If Int_num >= 0 Then
                            ' 0 means the point's next position is free. On 1 (occupied) or 2 (two
                            ' trains on that route) the train is held at 4 and retried on each
                            ' report.
                            Select Case ポイント安全(ポイント.ポイント次位置(Int_num), i)
                                Case 0  '安全
                                    列車(i).Point = 192 + ポイント.ポイント番号(Int_num)
                                    列車(i).次位置set = ポイント.ポイント次位置(Int_num) + _
                                                         (列車(i).現位置 And 64)
                                    列車(i).次々位置set = ポイント.ポイントOut位置(Int_num) + _
                                                         (列車(i).現位置 And 64)
                                    列車(i).ポイント = 2

                                Case 1
                                    列車(i).ポイント = 4

                                Case 2
                                    列車(i).ポイント = 4

                            End Select
                        End If

                    Case 3
                        ' Once the train reaches the point's exit position, Point gets 128 plus
                        ' the number and the request ends.
                        Int_num = ポイント.ポイント出口位置(列車(i).現位置)
                        If Int_num >= 0 Then
                            列車(i).Point = 128 + ポイント.ポイント番号(Int_num)
                            列車(i).ポイント = 0
                            cont1(i).PointBtn = False
                        End If

                End Select


            Next

            For i = 0 To 列車数
                ' State 4 forces a stop without checking the other trains.
                If 列車(i).ポイント = 4 Then
                    列車(i).安全 = "停止"
                Else
                    列車(i).安全 = 安全確認(i)
                End If

                ' 停止 sets speed 0; 減速 caps the user's speed at 35, so 50 becomes 35 and 20 stays
                ' 20; 安全 uses the user's speed; 運休 leaves スピード unchanged.
                Select Case 列車(i).安全
                    Case "停止"
                        列車(i).スピード = 0
                        cont1(i).SignalLabel = 2
                    Case "減速"
                        If cont1(i).Speed_Cont > 35 Then
                            列車(i).スピード = 35
                        Else
                            列車(i).スピード = cont1(i).Speed_Cont
                        End If
                        cont1(i).SignalLabel = 1
                    Case "安全"
                        列車(i).スピード = cont1(i).Speed_Cont
                        cont1(i).SignalLabel = 0
                    Case "運休"
                        cont1(i).SignalLabel = 9
                End Select
                cont1(i).Speed_Meter = 列車(i).Realスピード
                ' Bit 7 of the current position is the direction shown as Revers.
                If 列車(i).現位置 And 128 Then
                    cont1(i).Revers = True
                Else
                    cont1(i).Revers = False
                End If
            Next

            ' Label4 shows how many milliseconds this report took to process.
            t_span = Now - t_check1
            Label4.Text = t_span.Milliseconds
        End If

    End Sub

    Sub 区間表示()

        ' A refresh requested while Form3's worker is busy is dropped, not queued.
        If Not Form3.BackgroundWorker1.IsBusy Then

            Form3.区間表示更新(列車数)

        End If

    End Sub

    Dim t_check1 As DateTime
    Dim t_span As TimeSpan
    ''' <summary>
    ''' Ramps speeds, builds each train's header, packs the 102-byte frame and writes it.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim i, j As Integer
        Dim sum As Integer

        Dim txBuf(RX_BYTE + 3) As Byte
        Dim txHeader(列車数) As Byte
        Dim Step_up As Integer
        Dim Step_down As Integer

        ' Each tick moves Remスピード up by 5 or down by 10 toward スピード, clamped at the target and at
        ' 0. For example, 30 toward 33 becomes 33, and 5 toward 0 becomes 0.
        Step_up = 5
        Step_down = 10

        For i = 0 To 列車数
            If 列車(i).Remスピード < 列車(i).スピード Then
                列車(i).Remスピード += Step_up

                If 列車(i).Remスピード > 列車(i).スピード Then
                    列車(i).Remスピード = 列車(i).スピード
                End If

            ElseIf 列車(i).Remスピード > 列車(i).スピード Then
                列車(i).Remスピード -= Step_down

                If 列車(i).Remスピード < 0 Then
                    列車(i).Remスピード = 0
                End If

            End If

        Next


        For i = 0 To 列車数

            ' Header 8 by default. In priority order, 初期, 全転送, 相変更FLAG and 逆転 = 3 give 31, and
            ' 区間変化 = 128 gives 24; each of these one-shot sources is cleared as it is used.
            txHeader(i) = 8

            If 初期 Then
                txHeader(i) = 31

            ElseIf 全転送(i) Then    '全転送
                txHeader(i) = 31
                全転送(i) = False

            ElseIf 列車(i).相変更FLAG Then
                '相変更の場合
                txHeader(i) = 31
                列車(i).相変更FLAG = False

            ElseIf 列車(i).逆転 = 3 Then
                txHeader(i) = 31
                列車(i).逆転 = 0

            ElseIf 列車(i).区間変化 = 128 Then
                txHeader(i) = 24
                列車(i).区間変化 = 0

            End If

            ' A cleared point request replaces the header with 28 and moves ポイント to 3, so it is
            ' sent once.
            If 列車(i).ポイント = 2 Then
                txHeader(i) = 28
                列車(i).ポイント = 3
            End If
            ' Bit 32 is added to every header, so 8 goes out as 40 and 31 as 63.
            txHeader(i) = (txHeader(i) Or 32)  'センサー無視

        Next
        ' Bytes 0 and 1 are fixed. Each train then takes nine bytes from 2+9*i: header, ramped
        ' speed, four set positions, 区間変化, Point and TxAux.
        txBuf(0) = 85
        txBuf(1) = 170
        j = 2
        For i = 0 To 列車数
            txBuf(j) = txHeader(i)
            j += 1

            txBuf(j) = 列車(i).Remスピード
            j += 1

            txBuf(j) = 列車(i).現位置set
            j += 1

            txBuf(j) = 列車(i).前位置set
            j += 1

            txBuf(j) = 列車(i).次位置set
            j += 1

            txBuf(j) = 列車(i).次々位置set
            j += 1

            txBuf(j) = 列車(i).区間変化
            j += 1

            txBuf(j) = 列車(i).Point
            j += 1

            txBuf(j) = TxAux(i)
            j += 1

        Next
        ' The checksum is the sum of bytes 2 to 100 modulo 256, placed at byte 101, the last of
        ' the 102 bytes written.
        For i = 2 To RX_BYTE
            sum += txBuf(i)
        Next

        sum = sum Mod 256
        txBuf(RX_BYTE + 1) = sum
        SerialPort1.Write(txBuf, 0, TX_BYTE)


    End Sub

    ''' <summary>
    ''' Only prepares the reversed positions; the next tick sends them because 逆転 becomes 3.
    ''' </summary>
    Private Sub Revers_Click(index As Integer)
        列車(index).逆転処理()
    End Sub

    Private Sub Point_Click(index As Integer)

        ' Clicks toggle only between 0 and 1; during states 2 to 4 they are ignored.
        Select Case 列車(index).ポイント
            Case 0
                列車(index).ポイント = 1
                cont1(index).PointBtn = True
            Case 1
                列車(index).ポイント = 0
                cont1(index).PointBtn = False
        End Select

    End Sub

    Private Sub Stop_Click(index As Integer)
        ' The safety pass copies this into スピード, and the tick ramps down by 10 per tick.
        cont1(index).Speed_Cont = 0
    End Sub

    Private Sub Color_DClick(index As Integer)
        ColorDialog1.AllowFullOpen = True
        ColorDialog1.Color = cont1(index).Train_Color
        ' On OK the colour goes to the control, the train and Form3's brush, and then the map is
        ' redrawn.
        If ColorDialog1.ShowDialog = DialogResult.OK Then
            cont1(index).Train_Color = ColorDialog1.Color
            列車(index).表示色 = ColorDialog1.Color
            Form3.識別色(index) = New SolidBrush(列車(index).表示色)
            区間表示()

        End If
    End Sub

    Private Sub Henkou_Click(index As Integer)
        If 設定Flag = True Then
            ' Re-places the train at the control's Rosen/Kukan, facing direction 0. If 相確認 rejects
            ' the route, the set positions stay unchanged, but the full send is still flagged.
            If cont1(index).Henkou = False Then    '変更前だった場合

                列車(index).列車設定(0, cont1(index).Rosen, cont1(index).Kukan)
                全転送(index) = True  '全変更
                列車(index).現位置 = 列車(index).現位置set
                列車(index).前位置 = 列車(index).前位置set
                区間表示()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Compares this train's next and next-next positions with the others' current, previous and
    ''' next positions, masked with &amp;H3F so direction and phase are ignored.
    ''' </summary>
    Function 安全確認(n) As String
        Dim 危険Flag As Boolean = False
        Dim 減速Flag As Boolean = False
        ' &H78 is the value New and 列車設定 with route 7 give, so such a train counts as 運休.
        If 列車(n).現位置 = &H78 Then Return "運休"

        For i As Integer = 0 To 列車数

            If i <> n Then
                If (列車(n).次位置 And &H3F) = (列車(i).現位置 And &H3F) Then 危険Flag = True
                If (列車(n).次位置 And &H3F) = (列車(i).前位置 And &H3F) Then 危険Flag = True
                If (列車(n).次位置 And &H3F) = (列車(i).次位置 And &H3F) Then 危険Flag = True

                If (列車(n).次々位置 And &H3F) = (列車(i).現位置 And &H3F) Then 減速Flag = True
                If (列車(n).次々位置 And &H3F) = (列車(i).前位置 And &H3F) Then 減速Flag = True
                If (列車(n).次々位置 And &H3F) = (列車(i).次位置 And &H3F) Then 減速Flag = True
            End If

        Next i
        安全確認 = "安全"
        ' 停止 is assigned last, so it wins when both flags are set.
        If 減速Flag Then 安全確認 = "減速"
        If 危険Flag Then 安全確認 = "停止"
    End Function

    ''' <summary>
    ''' Returns 0 when 次 is free, 1 when another train holds it in any of its four positions, and 2
    ''' when two or more other trains are on 次's route.
    ''' </summary>
    Function ポイント安全(次, n)
        Dim 危険Flag As Boolean = False
        Dim num1 As Integer

        Dim count As Integer = 0
        For i As Integer = 0 To 列車数

            If i <> n Then
                If (次 And &H3F) = (列車(i).現位置 And &H3F) Then 危険Flag = True
                If (次 And &H3F) = (列車(i).前位置 And &H3F) Then 危険Flag = True

                If (次 And &H3F) = (列車(i).次位置 And &H3F) Then 危険Flag = True
                If (次 And &H3F) = (列車(i).次々位置 And &H3F) Then 危険Flag = True

                ' Counts other trains whose current route (mask &H38) equals 次's route, keeping
                ' the last one found.
                If (次 And &H38) = (列車(i).現位置 And &H38) Then
                    count += 1
                    num1 = i
                End If


            End If

        Next i

        ポイント安全 = 0
        If 危険Flag Then ポイント安全 = 1
        ' 2 overrides 1.
        If count >= 2 Then ポイント安全 = 2

        ' If exactly one other train is on that route and it has the same phase bit as train n,
        ' that train's phase is flipped, so the two differ.
        If ポイント安全 = 0 Then
            If count = 1 Then
                If (列車(num1).現位置 And &H40) = (列車(n).現位置 And &H40) Then
                    列車(num1).相変更()

                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Each line of 設定.csv holds direction, route, section, A, R, G, B. Missing lines leave the
    ''' remaining trains at their defaults.
    ''' </summary>
    Sub 設定読込()
        Dim buf() As String
        Dim buf1 As String
        Dim sr As New System.IO.StreamReader("設定.csv", System.Text.Encoding.GetEncoding("Shift-JIS"))
        ' Trains are placed in order, so 相確認 for train i sees only the trains placed earlier; the
        ' others are still at &H78.
        For i As Integer = 0 To 列車数
            buf1 = sr.ReadLine()
            If IsNothing(buf1) Then Exit For
            buf = buf1.Split(",")
            列車(i).列車設定(buf(0), buf(1), buf(2))
            列車(i).表示色 = Color.FromArgb(buf(3), buf(4), buf(5), buf(6))
        Next
        sr.Close()
    End Sub

    ''' <summary>
    ''' Writes direction, route and section from 現位置set plus the colour. The phase bit is not saved;
    ''' 相確認 works it out again on load.
    ''' </summary>
    Sub 設定保存()
        Dim a, r, g, b As String
        Dim sw As New System.IO.StreamWriter("設定.csv")

        For i As Integer = 0 To 列車数
            Dim 方向 As String = Str((列車(i).現位置set And &H80) / 128)
            Dim 路線位置 As String = Str((列車(i).現位置set And &H38) / 8)
            Dim 区間 As String = Str(列車(i).現位置set And &H7)
            a = Str(列車(i).表示色.A)
            r = Str(列車(i).表示色.R)
            g = Str(列車(i).表示色.G)
            b = Str(列車(i).表示色.B)

            sw.WriteLine(方向 & "," & 路線位置 & "," & 区間 & "," & a & "," & r & "," & g & "," & b)
        Next
        sw.Close()
    End Sub

    ''' <summary>
    ''' Returns 2 for route 7. Otherwise it returns the opposite phase of the one other train on
    ''' route ro, 0 when no other train is on it, or -1 after a message when two are.
    ''' </summary>
    Function 相確認(ro As Integer, i As Integer) As Integer
        相確認 = -1

        If ro = 7 Then
            相確認 = 2
            Return 相確認
        End If
        For j As Integer = 0 To 列車数
            If j <> i Then
                If 8 * ro = (列車(j).現位置set And &H38) Then
                    If 相確認 <> -1 Then
                        MsgBox("相が重複しました。")
                        相確認 = -1
                        Exit Function
                    Else
                        ' The other train's phase bit 0 gives this train phase 1, and 1 gives 0.
                        If (列車(j).現位置set And &H40) = 0 Then
                            相確認 = 1
                        Else
                            相確認 = 0
                        End If
                    End If

                End If
            End If
        Next
        If 相確認 = -1 Then 相確認 = 0

    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Form2.Show()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        設定保存()
    End Sub

    ''' <summary>
    ''' The 位置 fields are positions from the latest report; the 位置set fields are what the next frame
    ''' sends. Methods derive set values from the reported ones.
    ''' </summary>
    Class train

        Public Index As Integer
        Public 現位置, 前位置, 次位置, 次々位置 As Byte
        Public 現位置set, 前位置set, 次位置set, 次々位置set As Byte
        ''' <summary>
        ''' スピード is the target, Remスピード the ramped value sent, and Realスピード the reported speed.
        ''' </summary>
        Public スピード, Remスピード, Setスピード, Realスピード As Integer
        Public 区間変化, Point, point_ret As Byte
        Public 安全 As String
        Public ポイント, 逆転 As Integer
        Public 相変更FLAG As Boolean
        Public 表示色 As Color

        Public Sub 列車設定(d As Integer, ro As Integer, pos As Integer)
            Dim 相 As Integer
            相 = Form1.相確認(ro, Index)
            ' -1 from 相確認 leaves the train unchanged.
            If 相 = -1 Then Exit Sub

            ' Route 7 parks the train at &H78 for all eight fields.
            If 相 = 2 Then

                Me.現位置 = &H78
                Me.前位置 = &H78
                Me.次位置 = &H78
                Me.次々位置 = &H78

                Me.現位置set = &H78
                Me.前位置set = &H78
                Me.次位置set = &H78
                Me.次々位置set = &H78

            Else
                ' Position byte layout: bit 7 is direction (128*d), bit 6 is phase (64*相), bits
                ' 3-5 are route and bits 0-2 are section. Neighbouring sections wrap within the
                ' route. For example, d=0, 相=1, ro=2, pos=7 gives 現位置set &H57, 前位置set &H56,
                ' 次位置set &H50 and 次々位置set &H51.
                Me.現位置set = 128 * d + 64 * 相 + 8 * ro + pos
                Me.前位置set = 128 * d + 64 * 相 + 8 * ro + ((pos - 1) And 7)
                Me.次位置set = 128 * d + 64 * 相 + 8 * ro + ((pos + 1) And 7)
                Me.次々位置set = 128 * d + 64 * 相 + 8 * ro + ((pos + 2) And 7)

            End If
        End Sub

        ''' <summary>
        ''' Moves only 次々位置set one section further in the travel direction, keeping 現位置's direction,
        ''' phase and route. For example, 現位置 &amp;H12 and 次々位置 &amp;H14 give &amp;H15.
        ''' </summary>
        Public Sub 区間変更()
            Dim ro As Integer
            ro = 現位置 And &HF8
            If (現位置 And &H80) = 0 Then
                Me.次々位置set = (((Me.次々位置 + 1) And 7) + ro)

            Else
                Me.次々位置set = (((Me.次々位置 - 1) And 7) + ro)

            End If
        End Sub

        ''' <summary>
        ''' Swaps current and previous with bit 7 flipped, then rebuilds next and next-next for the
        ''' new direction. For example, 前位置 &amp;H11 and 現位置 &amp;H12 give 現位置set &amp;H91, 前位置set
        ''' &amp;H92, 次位置set &amp;H90 and 次々位置set &amp;H97.
        ''' </summary>
        Public Sub 逆転処理()

            Me.現位置set = Me.前位置 Xor &H80
            Me.前位置set = Me.現位置 Xor &H80
            Dim ro As Integer
            ro = 現位置set And &HF8
            If (Me.現位置set And &H80) = 0 Then
                Me.次位置set = ((Me.現位置set + 1) And 7) + ro
                Me.次々位置set = ((Me.現位置set + 2) And 7) + ro
            Else
                Me.次位置set = ((Me.現位置set - 1) And 7) + ro
                Me.次々位置set = ((Me.現位置set - 2) And 7) + ro
            End If

            Me.逆転 = 3

        End Sub

        ''' <summary>
        ''' Flips bit 6 on all four reported positions into the set fields. For example, 現位置
        ''' &amp;H52 gives 現位置set &amp;H12. The flag makes the next tick send header 31.
        ''' </summary>
        Public Sub 相変更()
            Dim aux As Integer
            aux = (Me.現位置 Xor &H40) And &H40
            Me.現位置set = (Me.現位置 And &HBF) + aux
            Me.前位置set = (Me.前位置 And &HBF) + aux
            Me.次位置set = (Me.次位置 And &HBF) + aux
            Me.次々位置set = (Me.次々位置 And &HBF) + aux
            Me.相変更FLAG = True

        End Sub


        Public Sub New(i As Integer)
            Me.Index = i

            ' Starts at &H78, which 安全確認 reports as 運休 until 設定読込 or Henkou_Click places the
            ' train.
            Me.現位置 = &H78
            Me.前位置 = &H78
            Me.次位置 = &H78
            Me.次々位置 = &H78

            Me.現位置set = &H78
            Me.前位置set = &H78
            Me.次位置set = &H78
            Me.次々位置set = &H78

        End Sub

        ''' <summary>
        ''' Reads and writes Point as text; CByte throws on values outside 0 to 255.
        ''' </summary>
        Public Property Name As String

            Set(ByVal value As String)
                Me.Point = CByte(value)

            End Set

            Get
                Return CStr(Me.Point)

            End Get

        End Property

    End Class

    Class pnt_array
        Public ポイント情報() As pnt = {}
        ''' <summary>
        ''' Index of the last entry, -1 when the array is empty; every loop runs 0 To p_max.
        ''' </summary>
        Public p_max As Integer = -1
        ''' <summary>
        ''' Set by the two lookup functions and read by ポイント次位置 and ポイントOut位置.
        ''' </summary>
        Public pos As Integer

        Sub Add(n As Integer, r1 As Integer, k1 As Integer, r2 As Integer, k2 As Integer)
            p_max += 1
            ReDim Preserve ポイント情報(p_max)
            ポイント情報(p_max) = New pnt(n, r1, k1, r2, k2)

        End Sub
        Sub Del(n As Integer)
            If n < 0 Then Exit Sub
            ' Shifts later entries left over n, then shrinks by one.
            For i As Integer = n To p_max - 1
                ポイント情報(i) = ポイント情報(i + 1)
            Next

            p_max -= 1
            ReDim Preserve ポイント情報(p_max)
        End Sub

        Sub 挿入(n As Integer)
            If n < 0 Then Exit Sub
            p_max += 1
            ReDim Preserve ポイント情報(p_max)
            ポイント情報(p_max) = New pnt(0, 0, 0, 0, 0)
            ' Grows by one, shifts entries n onward right, and puts a zeroed entry at n.
            For i As Integer = p_max To n + 1 Step -1
                ポイント情報(i) = ポイント情報(i - 1)
            Next
            ポイント情報(n) = New pnt(0, 0, 0, 0, 0)

        End Sub

        Sub 保存()

            ' One line per entry: number, route 1, section 1, route 2, section 2, the same order
            ' 読込 passes to pnt's constructor.
            Dim idxCsv = New System.IO.StreamWriter("data.ini")
            For i As Integer = 0 To p_max
                idxCsv.Write(CStr(ポイント情報(i).P番号) & ",")
                idxCsv.Write(ポイント情報(i).路線1 & ",")
                idxCsv.Write(ポイント情報(i).区間1 & ",")
                idxCsv.Write(ポイント情報(i).路線2 & ",")
                idxCsv.WriteLine(ポイント情報(i).区間2)
            Next
            idxCsv.Close()

        End Sub
        Sub 読込()
            Dim buf() As String
            Dim buf1 As String
            Dim sr As New System.IO.StreamReader("data.ini", System.Text.Encoding.GetEncoding("Shift-JIS"))
            ' Replaces the whole list; an empty file leaves p_max at -1.
            p_max = -1

            buf1 = sr.ReadLine()
            While Not IsNothing(buf1)

                p_max += 1
                ReDim Preserve ポイント情報(p_max)
                buf = buf1.Split(",")
                ポイント情報(p_max) = New pnt(buf(0), buf(1), buf(2), buf(3), buf(4))

                buf1 = sr.ReadLine()
            End While
            sr.Close()

        End Sub

        Function ポイント位置(位置 As Integer) As Integer
            For i As Integer = 0 To p_max
                ' Bit 6 (phase) is cleared before matching, so a point matches trains of either
                ' phase; the first match wins.
                If ポイント情報(i).進入位置(位置 And &HBF) Then
                    pos = 位置 And &HBF
                    Return i
                End If
            Next
            Return -1
        End Function

        Function ポイント出口位置(位置 As Integer) As Integer
            For i As Integer = 0 To p_max
                If ポイント情報(i).出口位置(位置 And &HBF) Then
                    pos = 位置 And &HBF
                    Return i
                End If

            Next
            Return -1
        End Function

        Function ポイント次位置(n As Integer) As Integer
            Return ポイント情報(n).Next位置(pos)
        End Function

        Function ポイントOut位置(n As Integer) As Integer
            Return ポイント情報(n).Out位置(pos)
        End Function

        Function ポイント番号(n As Integer) As Integer
            Return ポイント情報(n).P番号
        End Function

    End Class

    Class pnt
        Public P番号 As Integer
        Public 正In位置 As Integer, 逆In位置 As Integer
        Public 正Next位置 As Integer, 逆Next位置 As Integer
        Public 正Out位置 As Integer, 逆Out位置 As Integer

        ''' <summary>
        ''' Forward entry is route ri section pi and leads to ro/po. Reverse entry (bit 7) is at
        ''' ro/po and leads back. For example, (3,1,7,2,0) gives 正In &amp;H0F, 正Next &amp;H10, 逆In
        ''' &amp;H90, 逆Next &amp;H8F, 正Out &amp;H11 and 逆Out &amp;H8E.
        ''' </summary>
        Public Sub New(n As Integer, ri As Integer, pi As Integer, ro As Integer, po As Integer)
            P番号 = n
            正In位置 = 8 * ri + pi
            正Next位置 = 8 * ro + po
            逆In位置 = 128 + 8 * ro + po
            逆Next位置 = 128 + 8 * ri + pi
            正Out位置 = 8 * ro + ((po + 1) And 7)
            逆Out位置 = 128 + 8 * ri + ((pi - 1) And 7)
        End Sub

        Function 進入位置(p As Integer) As Boolean
            If p = 正In位置 Then
                Return True
            ElseIf p = 逆In位置 Then
                Return True
            Else
                Return False
            End If

        End Function

        Function 出口位置(p As Integer) As Boolean
            If p = 正Out位置 Then
                Return True
            ElseIf p = 逆Out位置 Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' 0 is returned when p matches neither entry; callers get here only after 進入位置 has
        ''' matched.
        ''' </summary>
        Function Next位置(p As Integer) As Integer

            If p = 正In位置 Then
                Return 正Next位置
            ElseIf p = 逆In位置 Then
                Return 逆Next位置
            Else
                Return 0
            End If
        End Function

        Function Out位置(p As Integer) As Integer

            If p = 正In位置 Then
                Return 正Out位置
            ElseIf p = 逆In位置 Then
                Return 逆Out位置
            Else
                Return 0
            End If
        End Function


        Public Property 番号 As String

            Set(ByVal value As String)
                P番号 = CInt(value)


            End Set

            Get
                Return CStr(P番号)

            End Get

        End Property

        ''' <summary>
        ''' Replaces route bits 3 to 5 of 正In位置 and derives 逆Next位置 and 逆Out位置 from it, as the
        ''' constructor does.
        ''' </summary>
        Public Property 路線1 As String

            Set(ByVal value As String)
                正In位置 = (正In位置 And &HC7) + CDbl(value) * 8
                逆Next位置 = 128 + 正In位置
                逆Out位置 = (逆Next位置 And &HF8) + ((正In位置 - 1) And 7)

            End Set

            Get
                Return CStr((正In位置 And &H38) / 8)
            End Get

        End Property

        ''' <summary>
        ''' Replaces the section bits of 正In位置; 逆Out位置 is the section before it, so 0 wraps to 7.
        ''' </summary>
        Public Property 区間1 As String

            Set(ByVal value As String)

                正In位置 = (正In位置 And &HF8) + CDbl(value)
                逆Next位置 = 128 + 正In位置
                逆Out位置 = (逆Next位置 And &HF8) + ((CDbl(value) - 1) And 7)

            End Set

            Get
                Return CStr(正In位置 And &H7)
            End Get

        End Property

        ''' <summary>
        ''' Replaces the route of 逆In位置. 正Next位置 is the same position without bit 7, and 正Out位置 is
        ''' the section after it.
        ''' </summary>
        Public Property 路線2 As String

            Set(ByVal value As String)
                逆In位置 = (逆In位置 And &HC7) + CDbl(value) * 8
                正Next位置 = 逆In位置 And &H7F
                正Out位置 = (正Next位置 And &HF8) + ((正Next位置 + 1) And 7)

            End Set

            Get
                Return CStr((逆In位置 And &H38) / 8)
            End Get

        End Property

        Public Property 区間2 As String

            Set(ByVal value As String)

                逆In位置 = (逆In位置 And &HF8) + CDbl(value)
                正Next位置 = 逆In位置 And &H7F
                正Out位置 = (正Next位置 And &HF8) + ((正Next位置 + 1) And 7)

            End Set

            Get
                Return CStr(逆In位置 And &H7)
            End Get

        End Property

    End Class

End Class
