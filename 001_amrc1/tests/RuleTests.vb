''' <summary>
''' The rules that program 001's jobs rest on.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' The default Form1, not started, with six trains out of service.
    ''' </summary>
    Private Shared Function Trains() As Form1
        ' The default Form1 lives on the forms' thread; it is not shown, so Form1_Load never reads
        ' 設定.csv.
        Return Rig.OnUi(Function()
                            Dim f = Global.amrc1.My.MyProject.Forms.Form1
                            ' Fresh trains replace any kept from an earlier test; each set
                            ' position of a new train is &H78, out of service.
                            ReDim f.列車(5)
                            For i = 0 To 5
                                f.列車(i) = New Form1.train(i)
                            Next
                            Return f
                        End Function)
    End Function

    ''' <summary>
    ''' Sets only the reported positions; the set positions stay as they were.
    ''' </summary>
    Private Shared Sub Place(t As Form1.train, current As Byte, previous As Byte, nextOne As Byte, nextNext As Byte)
        t.現位置 = current
        t.前位置 = previous
        t.次位置 = nextOne
        t.次々位置 = nextNext
    End Sub

    Private Shared Function Sets(t As Form1.train) As Integer()
        Return {t.現位置set, t.前位置set, t.次位置set, t.次々位置set}
    End Function

    <Fact>
    Public Sub Safety_check_stops_for_the_next_section_and_slows_for_the_one_after()
        Dim f = Trains()
        ' With no other train in service, nothing is ahead of train 0 at 0-5.
        Place(f.列車(0), 5, 4, 6, 7)
        Assert.Equal("安全", f.安全確認(0))
        ' Direction and phase bits are not compared.
        Place(f.列車(1), &H40, &H47, &H41, &H42)
        ' Train 1's previous &H47 is 0-7, train 0's next-next, so train 0 slows.
        Assert.Equal("減速", f.安全確認(0))
        Place(f.列車(2), &H86, &H87, &H85, &H84)
        ' Train 2's current &H86 is 0-6, train 0's next, so train 0 stops.
        Assert.Equal("停止", f.安全確認(0))
        Place(f.列車(2), &H15, &H6, &H16, &H17)
        ' A previous position of 0-6 stops train 0 too.
        Assert.Equal("停止", f.安全確認(0))
        Place(f.列車(2), &H15, &H14, &H6, &H17)
        ' So does a next position of 0-6.
        Assert.Equal("停止", f.安全確認(0))
        ' Train 3 is out of service and gets 運休.
        Assert.Equal("運休", f.安全確認(3))
    End Sub

    <Fact>
    Public Sub Signals_cap_the_speed_at_35_when_slowing_and_zero_it_when_stopping()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = JobTests.Boxes(f)
            Rig.OnUi(Sub()
                         box(0).Speed_Cont = 100
                         box(1).Speed_Cont = 100
                     End Sub)
            ' Train 1's next-next is train 0's previous section.
            rig.Report(rig.Echo())
            ' Train 1 is capped at 35 while train 0 keeps the 100 it asked for.
            Assert.Equal({100, 35}, {f.列車(0).スピード, f.列車(1).スピード})
            Assert.Equal({"安全", "減速", "運休"}, Rig.OnUi(Function() {box(0).Label2.Text, box(1).Label2.Text, box(3).Label2.Text}))
            Dim r = rig.Echo()
            ' Byte 14 puts train 1 at 0-6, train 0's next section.
            r(14) = 6
            rig.Report(r)
            Assert.Equal(0, f.列車(0).スピード)
            Assert.Equal("停止", Rig.OnUi(Function() box(0).Label2.Text))
        End Using
    End Sub

    <Fact>
    Public Sub Point_safety_refuses_a_taken_section_or_a_crowded_route_and_flips_a_lone_train_of_the_same_phase()
        Dim f = Trains()
        Place(f.列車(0), 7, 6, 0, 1)
        ' Point 8 is 1-0; with no other trains the way is free and the result is 0.
        Assert.Equal(0, f.ポイント安全(8, 0))
        Place(f.列車(2), &HD, &HC, &HE, &HF)
        ' Train 2 at 1-5 has phase 0, like train 0, and is alone on route 1, so it is moved to
        ' phase 1 and the result is still 0.
        Assert.Equal(0, f.ポイント安全(8, 0))
        Assert.Equal({&H4D, &H4C, &H4E, &H4F}, Sets(f.列車(2)))
        Assert.True(f.列車(2).相変更FLAG)
        f.列車(2).相変更FLAG = False
        Place(f.列車(2), &H4D, &H4C, &H4E, &H4F)
        ' Train 2 already on the other phase is left alone.
        Assert.Equal(0, f.ポイント安全(8, 0))
        Assert.False(f.列車(2).相変更FLAG)
        Place(f.列車(2), &HE, &HD, &HF, &H8)
        ' Train 2's next-next &H8 is 1-0, so the result is 1.
        Assert.Equal(1, f.ポイント安全(8, 0))
        Place(f.列車(3), &H4A, &H49, &H4B, &H4C)
        ' With train 3 also on route 1 the result is 2, even though train 2 still reaches 1-0.
        Assert.Equal(2, f.ポイント安全(8, 0))
    End Sub

    <Fact>
    Public Sub Blocked_point_request_holds_the_train_and_is_granted_once_the_way_is_free()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = JobTests.Boxes(f)(0)
            Rig.OnUi(Sub() box.Button3.PerformClick())
            Dim r = rig.Echo()
            r(4) = 7 : r(5) = 6 : r(6) = 0 : r(7) = 1
            ' Train 2 stands where the point leads.
            r(24) = 8
            rig.Report(r)
            Dim held = Rig.Block(rig.NextFrame(), 0)
            ' Header 40 and point byte 0: the train is held and no point is set.
            Assert.Equal({40, 0}, {held(0), held(7)})
            Assert.Equal("停止", Rig.OnUi(Function() box.Label2.Text))
            ' &HD moves train 2 to 1-5, clearing 1-0, and the request is granted with header 60.
            r(24) = &HD
            rig.Report(r)
            Assert.Equal(60, Rig.Block(rig.NextFrame(), 0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Point_button_pressed_again_withdraws_the_request()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim box = JobTests.Boxes(f)(0)
            Rig.OnUi(Sub()
                         box.Button3.PerformClick()
                         box.Button3.PerformClick()
                     End Sub)
            Assert.NotEqual(Color.Pink, Rig.OnUi(Function() box.Button3.BackColor))
            Dim r = rig.Echo()
            r(4) = 7 : r(5) = 6 : r(6) = 0 : r(7) = 1
            rig.Report(r)
            ' After the withdrawal, reaching the entry gives header 40 and point byte 0.
            Assert.Equal({40, 0}, Rig.Block(rig.NextFrame(), 0).Where(Function(b, i) i = 0 Or i = 7))
        End Using
    End Sub

    <Fact>
    Public Sub Bad_sum_shows_RX_Error_and_takes_nothing()
        Using rig As New Rig()
            Dim f = rig.Running()
            Dim r = rig.Echo()
            r(4) = 6
            ' A bad sum adds 1 to byte 99.
            rig.Report(r, badSum:=True)
            Assert.Equal("RX_Error", Rig.OnUi(Function() f.Label2.Text))
            ' Train 0's position stays at 5, not the 6 in the spoilt report.
            Assert.Equal(5, f.列車(0).現位置)
        End Using
    End Sub

    <Fact>
    Public Sub Block_change_moves_next_next_on_and_is_acknowledged_once()
        Using rig As New Rig()
            rig.Running()
            Dim r = rig.Echo()
            ' Byte 8 at 128 marks a block change with next and next-next both at 0-7.
            r(4) = 6 : r(5) = 5 : r(6) = 7 : r(7) = 7 : r(8) = 128
            rig.Report(r)
            Dim b = Rig.Block(rig.NextFrame(), 0)
            ' Header 56; next-next moves one on from 7 to 0-0, and the block change byte is
            ' cleared.
            Assert.Equal({56, 0, 0}, {b(0), b(5), b(6)})
            ' The following frame is back to 40, so the change is acknowledged once.
            Assert.Equal(40, rig.NextFrame()(2))
        End Using
    End Sub

    <Fact>
    Public Sub Phase_check_gives_route_7_out_of_service_and_the_opposite_of_one_other_train()
        Dim f = Trains()
        ' Route 7 gives 2.
        Assert.Equal(2, f.相確認(7, 0))
        Assert.Equal(0, f.相確認(1, 0))
        f.列車(1).現位置set = &HA
        ' Train 1 at 1-2 is on phase 0, so train 0 on route 1 gets phase 1.
        Assert.Equal(1, f.相確認(1, 0))
        ' Train 1 asking about its own route finds no other train and gets 0.
        Assert.Equal(0, f.相確認(1, 1))
        f.列車(1).現位置set = &H4A
        Assert.Equal(0, f.相確認(1, 0))
        f.列車(2).現位置set = &HB
        Dim result As Integer
        ' A second other train on route 1 opens a dialog and gives -1.
        Dim dialog = Rig.AnswerDialog(Sub() result = f.相確認(1, 0), Sub(d) d.Close())
        Assert.NotNull(dialog)
        Assert.Equal(-1, result)
    End Sub

    <Fact>
    Public Sub Train_setting_builds_the_four_positions_or_takes_the_train_out_of_service()
        Dim f = Trains()
        Rig.OnUi(Sub()
                     ' Route 2, section 7 gives &H17; the previous is 6, and next and next-next
                     ' wrap round to 0 and 1.
                     f.列車(0).列車設定(0, 2, 7)
                     ' With train 0 already on route 2, bit 6 is set; the first argument 1 sets
                     ' bit 7, giving &HD0, &HD7, &HD1 and &HD2.
                     f.列車(1).列車設定(1, 2, 0)
                 End Sub)
        Assert.Equal({&H17, &H16, &H10, &H11}, Sets(f.列車(0)))
        Assert.Equal({&HD0, &HD7, &HD1, &HD2}, Sets(f.列車(1)))
        ' A third train on route 2 is refused and stays where it was.
        Rig.AnswerDialog(Sub() f.列車(2).列車設定(0, 2, 4), Sub(d) d.Close())
        Assert.Equal({&H78, &H78, &H78, &H78}, Sets(f.列車(2)))
        ' Route 7 takes the train out of service, &H78 in all four positions.
        Rig.OnUi(Sub() f.列車(1).列車設定(0, 7, 0))
        Assert.Equal({&H78, &H78, &H78, &H78}, Sets(f.列車(1)))
    End Sub

    <Fact>
    Public Sub Section_change_moves_next_next_one_on_in_the_direction_of_travel()
        Dim t As New Form1.train(0)
        ' The next section 7 is above the current 6, so next-next goes one further, wrapping from
        ' 7 to 0, which gives &H50.
        Place(t, &H56, &H55, &H57, &H57)
        t.区間変更()
        Assert.Equal(&H50, t.次々位置set)
        ' The next section 0 is below the current 1, so next-next wraps down to 7, which gives
        ' &HD7.
        Place(t, &HD1, &HD2, &HD0, &HD0)
        t.区間変更()
        Assert.Equal(&HD7, t.次々位置set)
    End Sub

    <Fact>
    Public Sub Reversal_swaps_current_and_previous_and_heads_the_other_way()
        Dim t As New Form1.train(0)
        Place(t, &H12, &H11, &H13, &H14)
        ' Current and previous swap and bit 7 is set; next and next-next run on downwards, 2-0 and
        ' 2-7.
        t.逆転処理()
        Assert.Equal({&H91, &H92, &H90, &H97}, Sets(t))
        Assert.Equal(3, t.逆転)
        Place(t, &H91, &H92, &H90, &H97)
        ' Reversing again clears bit 7 and gives back the first positions.
        t.逆転処理()
        Assert.Equal({&H12, &H11, &H13, &H14}, Sets(t))
    End Sub

    <Fact>
    Public Sub Phase_change_flips_bit_6_of_the_reported_positions()
        Dim t As New Form1.train(0)
        Place(t, &HD, &HC, &HE, &HF)
        t.相変更()
        Assert.Equal({&H4D, &H4C, &H4E, &H4F}, Sets(t))
        Assert.True(t.相変更FLAG)
    End Sub

    <Fact>
    Public Sub Point_look_ups_match_either_phase_and_both_directions()
        Dim p As New Form1.pnt_array
        ' Point 1 leads from 0-7 to 1-0 and point 2 from 1-3 to 2-0.
        p.Add(1, 0, 7, 1, 0)
        p.Add(2, 1, 3, 2, 0)
        ' &H47 is 0-7 with bit 6, which is ignored; its next and out are 1-0 and 1-1.
        Assert.Equal(0, p.ポイント位置(&H47))
        Assert.Equal({8, 9}, {p.ポイント次位置(0), p.ポイントOut位置(0)})
        ' &H88 is 1-0 with bit 7, the reverse entry; next &H87 and out &H86 are 0-7 and 0-6,
        ' keeping bit 7.
        Assert.Equal(0, p.ポイント位置(&H88))
        Assert.Equal({&H87, &H86}, {p.ポイント次位置(0), p.ポイントOut位置(0)})
        Assert.Equal(1, p.ポイント位置(&HB))
        Assert.Equal(2, p.ポイント番号(1))
        Assert.Equal(-1, p.ポイント位置(5))
        ' &H49, 1-1, and &H86 are point 1's two out positions; 8 is a next position, not an exit,
        ' so it gives -1.
        Assert.Equal({0, 0, -1}, {p.ポイント出口位置(&H49), p.ポイント出口位置(&H86), p.ポイント出口位置(8)})
    End Sub

    <Fact>
    Public Sub Point_table_inserts_a_blank_point_and_deletes_the_chosen_one()
        Dim p As New Form1.pnt_array
        p.Add(1, 0, 7, 1, 0)
        p.Add(2, 1, 3, 2, 0)
        ' Inserts a blank point numbered 0 at index 1.
        p.挿入(1)
        Assert.Equal({1, 0, 2}, p.ポイント情報.Select(Function(x) x.P番号))
        p.Del(0)
        ' Index -1 is ignored by both Del and 挿入.
        p.Del(-1)
        p.挿入(-1)
        Assert.Equal({0, 2}, p.ポイント情報.Select(Function(x) x.P番号))
        ' p_max is 1 with two points left.
        Assert.Equal(1, p.p_max)
    End Sub

    <Fact>
    Public Sub Point_typed_in_reverse_order_gets_the_positions_that_reading_it_gives()
        ' The fields are set one by one in reverse order, and the positions still match the
        ' constructor's.
        Dim typed As New Form1.pnt(0, 0, 0, 0, 0)
        typed.区間2 = "0"
        typed.路線2 = "3"
        typed.区間1 = "7"
        typed.路線1 = "1"
        typed.番号 = "1"
        Assert.Equal(Rig.Positions(New Form1.pnt(1, 1, 7, 3, 0)), Rig.Positions(typed))
    End Sub

    <Fact>
    Public Sub Map_label_is_route_dash_section_whatever_the_direction_and_phase()
        ' 19 is &H13, route 2 section 3; &HD3 adds bits 6 and 7, which the label leaves out.
        Assert.Equal({"2-3", "2-3"}, Rig.OnUi(Function() {Rig.Map.位置表示(19), Rig.Map.位置表示(&HD3)}))
    End Sub

End Class
