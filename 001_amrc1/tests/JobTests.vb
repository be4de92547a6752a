''' <summary>
''' One test a job of program 001, through Form1 as the program joins it. In the shipped
''' 設定.csv train 0 stands at 0-5, train 1 at 0-2, train 2 at 1-5, and trains 3 to 5 are out of
''' service; data.ini holds point 1 from 0-7 to 1-0.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Lists the boxes on the forms' thread, which owns Form1's controls; the tests take box i as
    ''' train i's box.
    ''' </summary>
    Friend Shared Function Boxes(f As Form1) As List(Of contbox.UserControl1)
        Return Rig.OnUi(Function() f.Controls.OfType(Of contbox.UserControl1).ToList())
    End Function

    <Fact>
    Public Sub Start_builds_six_boxes_reads_the_settings_and_shows_the_map()
        Using rig As New Rig()
            Dim f = rig.Start()
            Dim box = Boxes(f)
            Assert.Equal(6, box.Count)
            ' Train 1's colour comes from 設定.csv and is shown on its box's label.
            Assert.Equal(Color.FromArgb(255, 0, 128, 0), Rig.OnUi(Function() box(1).Train_Color))
            ' Train 1 joins train 0 on route 0 and takes the other phase; train 3 is out of service.
            Assert.Equal(&H42, f.列車(1).現位置set)
            ' &H78 is bit 6 with route 7 and section 0, the position an out-of-service train is
            ' given.
            Assert.Equal(&H78, f.列車(3).現位置set)
            Assert.True(Rig.OnUi(Function() Rig.Map.Visible))
            Assert.True(Rig.OnUi(Function() f.Timer1.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub Send_writes_a_frame_every_tick_with_each_train_and_the_sum()
        Using rig As New Rig()
            rig.Start()
            Dim frame = rig.NextFrame()
            ' 102 bytes are the two start bytes 85 and 170, a 99-byte body, and one sum byte.
            Assert.Equal(102, frame.Length)
            Assert.Equal({85, 170}, frame.Take(2).Select(Function(b) CInt(b)))
            ' The sum byte is bytes 2 to 100 added up, modulo 256.
            Assert.Equal(frame.Skip(2).Take(99).Sum(Function(b) CInt(b)) Mod 256, CInt(frame(101)))
            ' Until train 0 is handed back, every train goes out as a full transfer.
            Assert.Equal({63, 0, &H42, &H41, &H43, &H44, 0, 0, 0}, Rig.Block(frame, 1))
            ' A second frame shows the timer keeps sending.
            Assert.NotNull(rig.NextFrame())
        End Using
    End Sub

    <Fact>
    Public Sub Receive_takes_positions_until_train_0_comes_back_then_the_whole_report()
        Using rig As New Rig()
            Dim f = rig.Start()
            Dim r = rig.Echo()
            ' Each train has ten report bytes from 10 * i; byte 4 is train 0's current position,
            ' so 6 moves it to 0-6.
            r(4) = 6
            ' Byte 10 is train 1's first byte, the reported speed.
            r(10) = 50
            rig.Report(r)
            Assert.Equal(6, f.列車(0).現位置)
            ' During start-up only positions are taken, so train 1's speed stays 0 and train 0's
            ' header is still 63.
            Assert.Equal(0, f.列車(1).Realスピード)
            Assert.Equal(63, rig.NextFrame()(2))
            rig.Report(rig.Echo())
            ' The echo of train 0's set positions ends start-up, and its header drops to 40.
            Assert.Equal(40, rig.NextFrame()(2))
            r = rig.Echo()
            r(10) = 50
            ' Byte 14 is train 1's current position, set here to &H43, 0-3, which the box shows as
            ' section 3.
            r(10 + 4) = &H43
            rig.Report(r)
            Assert.Equal(50, f.列車(1).Realスピード)
            Assert.Equal(3, Rig.OnUi(Function() Boxes(f)(1).Kukan))
            ' Label2 shows train 0's four reported positions in hex; the echo gives 0-5, 0-4, 0-6
            ' and 0-7.
            Assert.Equal("05:04:06:07", Rig.OnUi(Function() f.Label2.Text))
            ' A stray byte ahead of a report spoils it, and the next report is taken whole.
            rig.Report(rig.Echo(), before:={0})
            Assert.Equal("RX_Error", Rig.OnUi(Function() f.Label2.Text))
            r = rig.Echo()
            r(10) = 60
            rig.Report(r)
            ' The report after the spoilt one is taken, speed and all.
            Assert.Equal(60, f.列車(1).Realスピード)
        End Using
    End Sub

    <Fact>
    Public Sub Speed_follows_the_slider_in_steps_and_stop_ramps_it_down()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = Boxes(f)(0)
            Rig.OnUi(Sub() box.Speed_Cont = 12)
            rig.Report(rig.Echo())
            ' Byte 3 of the frame is train 0's speed; it climbs five per frame and stops at the
            ' target, so 5, 10, then 12 instead of 15.
            Assert.Equal({5, 10, 12}, {rig.NextFrame()(3), rig.NextFrame()(3), rig.NextFrame()(3)})
            Rig.OnUi(Sub() box.Button1.PerformClick())
            ' Stop puts the slider back to 0 at once; the sent speed then ramps down.
            Assert.Equal(0, Rig.OnUi(Function() box.Speed_Cont))
            rig.Report(rig.Echo())
            ' The speed falls by the same steps and ends at 0 rather than below it.
            Assert.Equal({2, 0}, {rig.NextFrame()(3), rig.NextFrame()(3)})
        End Using
    End Sub

    <Fact>
    Public Sub Reverse_turns_the_train_with_one_full_transfer()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = Boxes(f)(0)
            Rig.OnUi(Sub() box.Button2.PerformClick())
            ' From 0-4 to 0-5, it turns to stand at 0-4 heading down.
            Assert.Equal({63, 0, &H84, &H85, &H83, &H82}, Rig.Block(rig.NextFrame(), 0).Take(6))
            ' The turn takes one full transfer; the next frame's header is back to 40.
            Assert.Equal(40, rig.NextFrame()(2))
            rig.Report(rig.Echo())
            ' The button turns pink only after the controller reports the turned positions.
            Assert.Equal(Color.Pink, Rig.OnUi(Function() box.Button2.BackColor))
        End Using
    End Sub

    <Fact>
    Public Sub Point_request_is_granted_at_the_entry_and_released_at_the_exit()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = Boxes(f)(0)
            Rig.OnUi(Sub() box.Button3.PerformClick())
            ' A pending point request shows as pink at once.
            Assert.Equal(Color.Pink, Rig.OnUi(Function() box.Button3.BackColor))
            Dim r = rig.Echo()
            ' Train 0 stands at 0-7, the point's entry, from 0-6 and heading for 0-0 and 0-1.
            r(4) = 7 : r(5) = 6 : r(6) = 0 : r(7) = 1
            rig.Report(r)
            ' Point 1 is set (192 + 1) and the train's next positions are led across to 1-0, 1-1.
            Dim granted = Rig.Block(rig.NextFrame(), 0)
            ' 60 is the grant header, 8 and 9 are 1-0 and 1-1, and 193 is the point byte.
            Assert.Equal({60, 8, 9, 193}, {granted(0), granted(4), granted(5), granted(7)})
            r = rig.Echo()
            ' The train now stands at 1-1, past point 1's out position 9, heading for 1-2 and 1-3.
            r(4) = 9 : r(5) = 8 : r(6) = 10 : r(7) = 11
            rig.Report(r)
            ' 129 is 128 plus point 1, the release.
            Assert.Equal(129, Rig.Block(rig.NextFrame(), 0)(7))
            Assert.NotEqual(Color.Pink, Rig.OnUi(Function() box.Button3.BackColor))
        End Using
    End Sub

    <Fact>
    Public Sub Change_position_applies_the_edited_route_and_section_when_turned_off()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = Boxes(f)(2)
            Rig.OnUi(Sub()
                         box.CheckBox1.Checked = True
                         box.Rosen = 2
                         box.Kukan = 3
                     End Sub)
            ' Turning 変更 on enables the route and section editors.
            Assert.True(Rig.OnUi(Function() box.NumericUpDown1.Enabled))
            ' Reports leave the box alone while it is being edited.
            rig.Report(rig.Echo())
            ' The report would otherwise have put back route 1.
            Assert.Equal(2, Rig.OnUi(Function() box.Rosen))
            Rig.OnUi(Sub() box.CheckBox1.Checked = False)
            ' 63 is a full transfer to 2-3: &H13 current, &H12 previous, &H14 and &H15 ahead; bit
            ' 6 stays clear with no other train on route 2.
            Assert.Equal({63, 0, &H13, &H12, &H14, &H15}, Rig.Block(rig.NextFrame(), 2).Take(6))
            Assert.False(Rig.OnUi(Function() box.NumericUpDown1.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub Colour_picked_on_a_double_click_goes_to_the_box_and_the_map()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = Boxes(f)(0)
            ' OnDoubleClick is protected, so it is reached by reflection to raise Label1's
            ' DoubleClick as a user would.
            Dim doubleClick = GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim dialog = Rig.AnswerDialog(Sub() doubleClick.Invoke(box.Label1, {EventArgs.Empty}),
                                          Sub(d)
                                              ' The colour is set before OK is pressed so that the
                                              ' dialog returns it.
                                              f.ColorDialog1.Color = Color.Orange
                                              d.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                          End Sub)
            Assert.NotNull(dialog)
            Assert.Equal(Color.Orange.ToArgb(), Rig.OnUi(Function() box.Train_Color.ToArgb()))
            ' Train 0's map brush takes the same colour.
            Assert.Equal(Color.Orange.ToArgb(), Rig.OnUi(Function() CType(Rig.Map.識別色(0), SolidBrush).Color.ToArgb()))
        End Using
    End Sub

    <Fact>
    Public Sub Save_settings_writes_the_trains_that_the_next_start_reads()
        Using rig As New Rig()
            Dim f = rig.Start()
            Rig.OnUi(Sub()
                         ' Route 2, section 3, with first argument 1.
                         f.列車(2).列車設定(1, 2, 3)
                         f.列車(2).表示色 = Color.Orange
                         ' Button6 writes the trains to 設定.csv in the working folder, which the
                         ' next Start reads.
                         f.Button6.PerformClick()
                         f.Close()
                     End Sub)
            ' After Close, Start shows a new default Form1, whose load reads the file again.
            f = rig.Start()
            ' &H93 is bit 7 with route 2 and section 3; bit 6 stays clear as train 2 is alone on
            ' route 2.
            Assert.Equal(&H93, f.列車(2).現位置set)
            ' Train 5 stays out of service through the save.
            Assert.Equal(&H78, f.列車(5).現位置set)
            Assert.Equal(Color.Orange.ToArgb(), Rig.OnUi(Function() Boxes(f)(2).Train_Color.ToArgb()))
        End Using
    End Sub

    <Fact>
    Public Sub Point_table_shows_adds_saves_and_reads_the_points()
        Using rig As New Rig()
            Dim f = rig.Start()
            ' Form1's Button3 opens the point table, Form2.
            Rig.OnUi(Sub() f.Button3.PerformClick())
            Dim table = Rig.Table
            Dim grid = table.DataGridView1
            ' Five columns: number, route and section of one end, route and section of the other;
            ' one row from data.ini.
            Assert.Equal({5, 1}, Rig.OnUi(Function() {grid.Columns.Count, grid.Rows.Count}))
            ' 追加, then typed into the grid: point 2 from 1-7 to 3-0.
            Rig.OnUi(Sub()
                         table.Button1.PerformClick()
                         For c = 0 To 4
                             ' Each cell goes through the grid's editing control, as typing would,
                             ' so the table sees the edit.
                             grid.CurrentCell = grid.Rows(1).Cells(c)
                             grid.BeginEdit(True)
                             grid.EditingControl.Text = {"2", "1", "7", "3", "0"}(c)
                             grid.EndEdit()
                         Next
                         ' Button5 writes the rows back to data.ini.
                         table.Button5.PerformClick()
                     End Sub)
            Assert.Equal({"1,0,7,1,0", "2,1,7,3,0"}, File.ReadAllLines("data.ini"))
            ' Point 2's positions as computed from the typed cells.
            Dim typed = f.ポイント.ポイント情報(1)
            ' Button4 reads data.ini again into the points and the grid.
            Rig.OnUi(Sub() table.Button4.PerformClick())
            Dim read = f.ポイント.ポイント情報(1)
            Assert.Equal(Rig.Positions(read), Rig.Positions(typed))
            ' Reading replaces the rows; it does not append to them.
            Assert.Equal(2, Rig.OnUi(Function() grid.Rows.Count))
        End Using
    End Sub

    <Fact>
    Public Sub Map_draws_each_section_in_the_colour_of_its_train_else_the_free_colour()
        Using rig As New Rig()
            rig.Start()
            Dim map = Rig.Map
            ' Let the map's first painting pass before the report draws on it.
            Thread.Sleep(300)
            Rig.OnUi(Sub() Application.DoEvents())
            rig.Report(rig.Echo())
            ' Drawing happens on the map's BackgroundWorker, so the screen is sampled only after
            ' it finishes.
            Assert.True(Rig.WaitFor(Function() Not map.BackgroundWorker1.IsBusy))
            ' The coordinates follow Form3's layout: two points on a cyan section, one on a red
            ' one, and one on a free section drawn LightBlue.
            Assert.Equal(Color.Cyan.ToArgb(), Rig.ColorAt(map, 270, 115))
            Assert.Equal(Color.Cyan.ToArgb(), Rig.ColorAt(map, 380, 115))
            Assert.Equal(Color.Red.ToArgb(), Rig.ColorAt(map, 270, 295))
            Assert.Equal(Color.LightBlue.ToArgb(), Rig.ColorAt(map, 160, 115))
        End Using
    End Sub

    <Fact>
    Public Sub Close_closes_the_port()
        Using rig As New Rig()
            Dim f = rig.Start()
            Rig.OnUi(Sub() f.Close())
            ' Writing to the port after Close throws ObjectDisposedException, which shows the port
            ' was disposed.
            Assert.Throws(Of ObjectDisposedException)(Sub() f.SerialPort1.Write({0}, 0, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Controller_stand_in_takes_the_trains_and_moves_a_raised_one()
        Using rig As New Rig(controller:=True)
            Dim f = rig.Start()
            Assert.True(Rig.WaitFor(Function() f.Label2.Text = "05:04:06:07"))
            Rig.OnUi(Sub() Boxes(f)(0).Speed_Cont = 127)
            ' At full speed train 0 moves from section 5 to 6 within 15 seconds.
            Assert.True(Rig.WaitFor(Function() Boxes(f)(0).Kukan = 6, 15))
        End Using
    End Sub

End Class
