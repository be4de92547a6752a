''' <summary>
''' Draws a track layout as filled polygons, colouring each section by the train that occupies it.
''' On load, レイアウト読込 reads kukan.csv into vertex outlines (区間), label positions (中心), labels (区間表示)
''' and a drawing order (描画順位). 区間表示更新 stores the train index limit, copies positions from Form1.列車
''' through 位置設定, then starts BackgroundWorker1, whose DoWork runs 表示 on a worker thread. 表示 matches
''' sections to trains by comparing each label with the text 位置表示 makes from a position.
''' </summary>
Public Class Form3

    Dim 区間(100, 20) As Point
    Dim 中心(100) As Point
    Dim 区間表示(100) As String
    Dim 描画順位(100) As Integer
    Dim 位置(10) As Integer
    Dim 前位置(10) As Integer
    ''' <summary>
    ''' Used as the highest train index, not a count: loops run 0 To 列車数, so 5 covers six trains.
    ''' </summary>
    Dim 列車数 As Integer = 5
    Public 識別色() As Brush = {Brushes.Cyan, Brushes.Green, Brushes.Red, _
                                Brushes.Yellow, Brushes.Blue, Brushes.Violet, Brushes.LightBlue}


    Public Sub 区間表示更新(ByVal i As Integer)
        列車数 = i
        位置設定()
        ' Calling again while a drawing is still running makes RunWorkerAsync throw, since the
        ' worker is busy.
        BackgroundWorker1.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Takes the trains' current and previous positions for the next drawing.
    ''' </summary>
    Public Sub 位置設定()
        Dim index As Integer
        For index = 0 To 列車数
            位置(index) = Form1.列車(index).現位置
            前位置(index) = Form1.列車(index).前位置
        Next
    End Sub
    Public Sub 表示()
        Dim 閉区間 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim index As Integer
        Dim 卓上 As System.Drawing.Graphics
        卓上 = CreateGraphics()
        Dim 小区間(20) As Point

        For i = 0 To 100
            ' Sections are visited in the order read from the file's last line, so later polygons
            ' paint over earlier ones.
            j = 描画順位(i)
            ReDim 小区間(20)
            ' An outline of all 21 vertices has no empty point to end it.
            閉区間 = 20
            For n = 0 To 20
                If 区間(j, n).IsEmpty Then
                    閉区間 = n - 1
                    Exit For
                Else
                    小区間(n) = 区間(j, n)
                End If
            Next
            If 閉区間 < 1 Then   '　区間表示が①-0である場合
                ' This Exit For leaves the outer loop, so no section after this one in drawing
                ' order is drawn.
                Exit For
            End If
            ' Trims the array so the polygon gets no trailing (0,0) vertices.
            ReDim Preserve 小区間(閉区間)
            ' With no match, index ends at 列車数 + 1; with 列車数 = 5 that picks 識別色(6), LightBlue.
            For index = 0 To 列車数
                If 区間表示(j) = 位置表示(位置(index)) Or 区間表示(j) = 位置表示(前位置(index)) Then
                    Exit For
                End If
            Next
            卓上.FillPolygon(識別色(index), 小区間)
            卓上.DrawPolygon(Pens.Blue, 小区間)
            Dim r As Rectangle
            r.Location = 中心(j)
            r.Width = 20
            r.Height = 10
            卓上.DrawRectangle(Pens.Blue, r)
            卓上.DrawString(区間表示(j), SystemFonts.DefaultFont, Brushes.Black, 中心(j))
        Next
        卓上.Dispose()
    End Sub
    Public Function 位置表示(ByVal p As Integer) As String
        Dim n As Integer
        Dim m As Double
        ' Low three bits give n, bits 3–5 give m; p = 29 gives n = 5, m = 3, so "3-5".
        n = p And 7
        m = (p And 56) / 8
        位置表示 = Trim(Str(m)) & "-" & Trim(Str(n))
    End Function
    Public Sub レイアウト読込()
        Dim ファイル As System.IO.StreamReader
        Dim a As String
        Dim p() As String
        Dim n As Integer
        ファイル = New System.IO.StreamReader("kukan.csv")
        ' Closed also when a line fails to read, so that the file can be mended.
        Try
            a = ファイル.ReadLine
            While IsNothing(a) = False
                p = a.Split(",")
                ' A line with no comma ends the outlines; the next three lines hold centres,
                ' labels and drawing order.
                If p.Length = 1 Then
                    Exit While
                End If
                ' Each line holds x,y pairs; 8 fields give a bound of 3, so vertices 0–3.
                For k = 0 To (p.Length - 2) / 2
                    区間(n, k).X = p(2 * k)
                    区間(n, k).Y = p(2 * k + 1)
                Next
                a = ファイル.ReadLine
                n = n + 1
            End While
            a = ファイル.ReadLine
            p = a.Split(",")
            For k = 0 To (p.Length - 2) / 2
                中心(k).X = Val(p(2 * k)) - 10
                中心(k).Y = Val(p(2 * k + 1)) - 5
            Next
            a = ファイル.ReadLine
            p = a.Split(",")
            For k = 0 To p.Length - 1
                区間表示(k) = p(k)
            Next
            a = ファイル.ReadLine
            p = a.Split(",")
            For k = 0 To p.Length - 1
                描画順位(k) = Val(p(k))
            Next
        Finally
            ファイル.Close()
        End Try
    End Sub

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "区間表示"
        Call レイアウト読込()
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Call 表示()
    End Sub
End Class
