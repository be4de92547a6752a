''' <summary>
''' Shows the point list held by Form1.ポイント in a grid and lets the user add, delete, insert, load
''' and save entries with five buttons. Each button calls one method on that shared object, then
''' assigns ポイント情報 to the grid's DataSource again so the grid shows the list after the change. Each
''' new binding raises DataBindingComplete, which makes the new columns editable again.
''' </summary>
Public Class Form2

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "ポイント設定"
        DataGridView1.DataSource = Form1.ポイント.ポイント情報
        DataGridView1.RowHeadersWidth = 40
        ' Assumes the bound source yields at least five columns; columns 0 to 4 each get 60
        ' pixels.
        For i = 0 To 4
            DataGridView1.Columns(i).Width = 60
        Next
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call Form1.ポイント.Add(0, 0, 0, 0, 0)
        DataGridView1.DataSource = Form1.ポイント.ポイント情報
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' CurrentCellAddress.Y is the current cell's row, so the removed entry follows the grid's
        ' selection.
        Call Form1.ポイント.Del(DataGridView1.CurrentCellAddress.Y)
        DataGridView1.DataSource = Form1.ポイント.ポイント情報
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call Form1.ポイント.挿入(DataGridView1.CurrentCellAddress.Y)
        DataGridView1.DataSource = Form1.ポイント.ポイント情報
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Call Form1.ポイント.読込()
        DataGridView1.DataSource = Form1.ポイント.ポイント情報
        DataGridView1.Refresh()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Call Form1.ポイント.保存()
        DataGridView1.DataSource = Form1.ポイント.ポイント情報
    End Sub

    Private Sub DataGridView1_DataBindingComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles DataGridView1.DataBindingComplete
        ' Each binding makes the columns anew; they stay editable, as pnt's setters allow.
        For Each column As DataGridViewColumn In DataGridView1.Columns
            column.ReadOnly = False
        Next
    End Sub
End Class
