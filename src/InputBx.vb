''' <summary>
''' ダウンロードするレコード番号 (例: 1,3,5-8) と保存先テーブル名を入力する画面。
''' OK で InputBXtext と InputBXTblN に入り、キャンセルではどちらも "" になる。
''' </summary>
Public Class InputBx
    Inherits System.Windows.Forms.Form
    Friend WithEvents Label1 As New Label
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents Label2 As New Label
    Friend WithEvents TextBox2 As New TextBox
    Friend WithEvents Button1 As New Button
    Friend WithEvents Button2 As New Button

    Public Sub New()
        Label1.SetBounds(12, 8, 300, 20)
        Label1.Text = "受信するレコード番号 (例: 1,3,5-8)"
        TextBox1.SetBounds(12, 30, 300, 19)
        Label2.SetBounds(12, 56, 300, 20)
        Label2.Text = "保存先テーブル名"
        TextBox2.SetBounds(12, 78, 300, 19)
        Button1.SetBounds(12, 110, 105, 26)
        Button1.Text = "OK"
        Button2.SetBounds(207, 110, 105, 26)
        Button2.Text = "キャンセル"
        Button2.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {Label1, TextBox1, Label2, TextBox2, Button1, Button2})
        Me.ClientSize = New Size(324, 148)
        Me.Text = "指定番号のダウンロード"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' Both results are cleared on every opening, so closing with Cancel or the close box leaves
    ''' them "" and only Button1 fills them.
    ''' </summary>
    Private Sub InputBx_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InputBXtext = ""
        InputBXTblN = ""
        ' The destination box starts with the current work table.
        TextBox2.Text = MyTBL
    End Sub

    ''' <summary>
    ''' Button1 has no DialogResult, so this handler closes the form itself. The text is only
    ''' trimmed here and the number list is not checked.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        InputBXtext = Trim(TextBox1.Text)
        InputBXTblN = Trim(TextBox2.Text)
        Me.Close()
    End Sub
End Class
