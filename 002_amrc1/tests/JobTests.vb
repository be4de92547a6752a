''' <summary>
''' Program 002's jobs and the rules in which it differs from 001, through its Form1 as the
''' program joins it. The shipped 設定.csv and data.ini are 001's.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Column i's copy of one of the hidden template controls: same kind and height on the form.
    ''' </summary>
    Private Shared Function Column(Of T As Control)(f As Form1, template As T, i As Integer) As T
        ' Picks the copies of a template control by dropping the template itself and keeping those
        ' at its Top, then orders them by Left, so index 0 is the leftmost column; ElementAt
        ' throws if there are fewer than i+1 copies.
        Return Rig.OnUi(Function() f.Controls.OfType(Of T).Where(Function(c) c IsNot template AndAlso c.Top = template.Top).OrderBy(Function(c) c.Left).ElementAt(i))
    End Function

    <Fact>
    Public Sub Start_builds_six_columns_reads_the_settings_and_ticks_運転_for_set_trains()
        Using rig As New Rig()
            Dim f = rig.Start()
            ' TrackBar1 is the template and is left out of the count, so six means one speed bar
            ' per column.
            Assert.Equal(6, Rig.OnUi(Function() f.Controls.OfType(Of TrackBar).Count(Function(c) c IsNot f.TrackBar1)))
            Assert.Equal(&H42, f.列車(1).現位置set)
            ' Only the first four columns are checked: the first three trains' 運転 boxes come up
            ' ticked and the fourth's does not.
            Assert.Equal({True, True, True, False}, Enumerable.Range(0, 4).Select(Function(i) Rig.OnUi(Function() Column(f, f.CheckBox1, i).Checked)))
            ' The signal label shows the phase that 列車設定 gave.
            Assert.Equal("1", Rig.OnUi(Function() Column(f, f.Label3, 1).Text))
            Assert.True(Rig.OnUi(Function() Rig.Map.Visible))
            ' Byte 2 is train 0's header, and 63 sets the low six bits (1+2+4+8+16+32), so the
            ' first frame asks the controller to take every field for train 0.
            Assert.Equal(63, rig.NextFrame()(2))
        End Using
    End Sub

    <Fact>
    Public Sub Receive_takes_nothing_until_train_0_comes_back_then_fills_boxes_and_speed_bar()
        Using rig As New Rig()
            Dim f = rig.Start()
            Dim r = rig.Echo()
            ' Byte 4 is train 0's current section in the controller's report layout (10*0+3+1);
            ' this report is not taken, so 現位置 keeps &H78.
            r(4) = 6
            rig.Report(r)
            Assert.Equal(&H78, f.列車(0).現位置)
            ' Once an unchanged echo comes back, reports are taken and train 0's header falls to
            ' 40 (8+32).
            rig.Report(rig.Echo())
            Assert.Equal(40, rig.NextFrame()(2))
            r = rig.Echo()
            r(0) = 127
            ' Byte 0 is train 0's speed and byte 14 is train 1's current section (10*1+3+1); &H43
            ' shows as "3" in column 1's second box, and speed 127 turns the bar's pixel at (35,
            ' 330) to (255, 128, 128).
            r(14) = &H43
            rig.Report(r)
            Assert.Equal("3", Rig.OnUi(Function() Column(f, f.ComboBox2, 1).Text))
            Assert.True(Rig.WaitFor(Function() Rig.ColorAt(f, 35, 330) = Color.FromArgb(255, 128, 128).ToArgb()))
            ' A stray byte ahead of a report spoils it, and the next report is taken whole.
            rig.Report(rig.Echo(), before:={0})
            Assert.Equal("RX_Error", Rig.OnUi(Function() f.Label2.Text))
            r = rig.Echo()
            r(14) = &H44
            rig.Report(r)
            Assert.Equal("4", Rig.OnUi(Function() Column(f, f.ComboBox2, 1).Text))
        End Using
    End Sub

    <Fact>
    Public Sub Slider_sets_the_speed_sent_in_steps_and_shows_its_value_while_it_moves()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim slider = Column(f, f.TrackBar1, 0)
            ' Setting Value alone does not raise Scroll, so the protected OnScroll is invoked
            ' through reflection, as a drag would do.
            Dim scroll = GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Rig.OnUi(Sub()
                         slider.Value = 12
                         scroll.Invoke(slider, {EventArgs.Empty})
                     End Sub)
            Assert.Equal("12", Rig.OnUi(Function() f.Label1.Text))
            rig.Report(rig.Echo())
            ' Byte 3 is train 0's speed, and it climbs toward the slider in steps of five: 5, then
            ' 10, then 12 once the step would pass 12.
            Assert.Equal({5, 10, 12}, {rig.NextFrame()(3), rig.NextFrame()(3), rig.NextFrame()(3)})
        End Using
    End Sub

    <Fact>
    Public Sub Reverse_button_turns_the_train_with_a_full_transfer()
        Using rig As New Rig()
            Dim f = rig.Running()
            Rig.OnUi(Sub() Column(f, f.Button1, 0).PerformClick())
            ' Rig.Block gives one train's nine bytes; a full transfer sends header 63 with speed 0
            ' and new section bytes.
            Assert.Equal({63, 0, &H84, &H85, &H83, &H82}, Rig.Block(rig.NextFrame(), 0).Take(6))
        End Using
    End Sub

    <Fact>
    Public Sub Point_button_crosses_the_point_and_train_0_is_armed_again_at_the_exit()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim button = Column(f, f.Button2, 0)
            Rig.OnUi(Sub() button.PerformClick())
            Assert.Equal(Color.Pink, Rig.OnUi(Function() button.BackColor))
            Dim r = rig.Echo()
            ' In the report layout bytes 4 to 7 are train 0's current, previous, next and
            ' next-next sections.
            r(4) = 7 : r(5) = 6 : r(6) = 0 : r(7) = 1
            rig.Report(r)
            Dim granted = Rig.Block(rig.NextFrame(), 0)
            ' In the granted block, bytes 4 and 5 are next and next-next, and byte 7 is the point
            ' byte, set to 193 while crossing.
            Assert.Equal({60, 8, 9, 193}, {granted(0), granted(4), granted(5), granted(7)})
            r = rig.Echo()
            r(4) = 9 : r(5) = 8 : r(6) = 10 : r(7) = 11
            rig.Report(r)
            ' With current at 9, the exit, the point byte drops to 129 and ポイント becomes 1.
            Assert.Equal(129, Rig.Block(rig.NextFrame(), 0)(7))
            Assert.Equal(1, f.列車(0).ポイント)
            Assert.NotEqual(Color.Pink, Rig.OnUi(Function() button.BackColor))
        End Using
    End Sub

    <Fact>
    Public Sub Run_box_unticked_frees_the_boxes_and_ticked_applies_them()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim run = Column(f, f.CheckBox1, 2)
            Rig.OnUi(Sub() run.Checked = False)
            Assert.True(Rig.OnUi(Function() Column(f, f.ComboBox1, 2).Enabled))
            Rig.OnUi(Sub()
                         Column(f, f.ComboBox1, 2).Text = "2"
                         Column(f, f.ComboBox2, 2).Text = "3"
                         run.Checked = True
                     End Sub)
            ' Ticking 運転 again sends column 2's boxes as a full transfer (header 63, speed 0) and
            ' locks the boxes.
            Assert.Equal({63, 0, &H13, &H12, &H14, &H15}, Rig.Block(rig.NextFrame(), 2).Take(6))
            Assert.False(Rig.OnUi(Function() Column(f, f.ComboBox1, 2).Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub Save_writes_three_fields_a_train_that_the_next_start_reads()
        Using rig As New Rig()
            Dim f = rig.Start()
            Rig.OnUi(Sub()
                         f.列車(2).列車設定(1, 2, 3)
                         f.Button6.PerformClick()
                         f.Close()
                     End Sub)
            Assert.Equal({" 1", " 2", " 3"}, File.ReadAllLines("設定.csv")(2).Split(","c))
            f = rig.Start()
            Assert.Equal(&H93, f.列車(2).現位置set)
            ' Out of service, train 3's line is skipped and its 運転 box stays unticked.
            Assert.Equal(&H78, f.列車(3).現位置set)
            Assert.False(Rig.OnUi(Function() Column(f, f.CheckBox1, 3).Checked))
        End Using
    End Sub

    <Fact>
    Public Sub Button3_opens_the_point_table()
        Using rig As New Rig()
            Dim f = rig.Start()
            Rig.OnUi(Sub() f.Button3.PerformClick())
            Assert.Equal(5, Rig.OnUi(Function() Rig.Table.DataGridView1.Columns.Count))
        End Using
    End Sub

    <Fact>
    Public Sub Button4_redraws_the_map()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim map = Rig.Map
            Dim r = rig.Echo()
            ' Byte 8 is train 0's block-change byte, here 128; the map's drawing worker must
            ' finish before the clicks are tried.
            r(4) = 6 : r(5) = 5 : r(6) = 7 : r(7) = 7 : r(8) = 128
            rig.Report(r)
            Assert.True(Rig.WaitFor(Function() Not map.BackgroundWorker1.IsBusy))
            Rig.OnUi(Sub() map.Refresh())
            ' A second click while the first drawing runs is skipped.
            Rig.OnUi(Sub()
                         f.Button4.PerformClick()
                         f.Button4.PerformClick()
                     End Sub)
            Assert.True(Rig.WaitFor(Function() Rig.ColorAt(map, 160, 115) = Color.Cyan.ToArgb()))
            Assert.Equal(Color.LightBlue.ToArgb(), Rig.ColorAt(map, 50, 25))
        End Using
    End Sub

    <Fact>
    Public Sub Button5_sends_point_command_C0_for_train_0()
        Using rig As New Rig()
            Dim f = rig.Running()
            Rig.OnUi(Sub() f.Button5.PerformClick())
            Assert.Equal(&HC0, Rig.Block(rig.NextFrame(), 0)(7))
        End Using
    End Sub

    <Fact>
    Public Sub Close_closes_the_port()
        Using rig As New Rig()
            Dim f = rig.Start()
            Rig.OnUi(Sub() f.Close())
            ' The stub's Write goes to the closed FileStream, which throws
            ' ObjectDisposedException.
            Assert.Throws(Of ObjectDisposedException)(Sub() f.SerialPort1.Write({0}, 0, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Controller_stand_in_takes_the_trains_and_moves_a_raised_one()
        Using rig As New Rig(controller:=True)
            Dim f = rig.Start()
            Assert.True(Rig.WaitFor(Function() f.Label2.Text = "05:04:06:07"))
            Rig.OnUi(Sub() Column(f, f.TrackBar1, 0).Value = 127)
            ' At speed 127 a section of 1270 takes ten frames (1270 / 127), so the 15 is room for
            ' those frames to pass.
            Assert.True(Rig.WaitFor(Function() Column(f, f.ComboBox2, 0).Text = "6", 15))
        End Using
    End Sub

    <Fact>
    Public Sub Point_typed_in_any_order_gets_the_positions_that_reading_it_gives()
        Dim expected As New Form1.pnt(1, 1, 7, 3, 0)
        Dim inOrder As New Form1.pnt(0, 0, 0, 0, 0)
        inOrder.番号 = "1"
        inOrder.路線1 = "1"
        inOrder.区間1 = "7"
        inOrder.路線2 = "3"
        inOrder.区間2 = "0"
        Dim reversed As New Form1.pnt(0, 0, 0, 0, 0)
        ' Here 番号 is never set, so positions must not rely on it, and the fields are set last to
        ' first.
        reversed.区間2 = "0"
        reversed.路線2 = "3"
        reversed.区間1 = "7"
        reversed.路線1 = "1"
        For Each typed In {inOrder, reversed}
            Assert.Equal(Rig.Positions(expected), Rig.Positions(typed))
        Next
    End Sub

End Class
