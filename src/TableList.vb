''' <summary>
''' テーブル操作画面。ModeSelect 0 で作業テーブルの変更、1 で新規テーブルの作成、2 でテーブルの削除を行う。
''' </summary>
Public Class TableList
    Inherits System.Windows.Forms.Form
    Friend WithEvents ListBox1 As New ListBox
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents Button1 As New Button
    Friend WithEvents Button2 As New Button

    Public Sub New()
        ListBox1.SetBounds(12, 12, 220, 160)
        TextBox1.SetBounds(12, 180, 220, 19)
        Button1.SetBounds(12, 210, 105, 26)
        Button2.SetBounds(127, 210, 105, 26)
        Button2.Text = "キャンセル"
        Button2.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {ListBox1, TextBox1, Button1, Button2})
        Me.ClientSize = New Size(244, 248)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    ''' <summary>
    ''' The mode comes from the shared ModeSelect, so the caller must set it before showing the
    ''' form. A value other than 0, 1 or 2 leaves the title and button text empty.
    ''' </summary>
    Private Sub TableList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Cn As OleDbConnection = NewConnection()
        Dim Tn As String
        Select Case ModeSelect
            Case 0
                Me.Text = "作業テーブル変更"
                Button1.Text = "変更"
            Case 1
                Me.Text = "新規テーブル作成"
                Button1.Text = "作成"
            Case 2
                Me.Text = "テーブルの削除"
                Button1.Text = "削除"
        End Select
        TextBox1.Visible = (ModeSelect = 1)
        Try
            ' ユーザーテーブルの一覧。削除では作業テーブルと標準テーブルを除く
            Cn.Open()
            ' The restriction array filters on the fourth restriction, the table type, so only
            ' "TABLE" entries are listed. Column 2 of each row is the table name.
            For Each odr As DataRow In Cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"}).Rows
                Tn = odr(2)
                ' In delete mode the current work table and BoltTBL are never offered, so neither
                ' can be dropped. In the other modes every table is listed, and mode 1 uses that
                ' list for its duplicate check.
                If ModeSelect <> 2 Or (Tn <> MyTBL And Tn <> "BoltTBL") Then ListBox1.Items.Add(Tn)
            Next
            Cn.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Tn As String
        If ModeSelect = 1 Then
            Tn = Trim(TextBox1.Text)
            ' The duplicate check is an exact match against the listed names. An empty name or a
            ' listed name shows a message and keeps the dialog open.
            If Tn = "" Or ListBox1.Items.Contains(Tn) Then
                MsgBox("テーブル名が空か、同一名のテーブルが存在します", vbCritical, "テーブル名チェック結果")
                Exit Sub
            End If
            ' When creation fails, RunSQL has already shown the error and the dialog stays open.
            If MakeNewTBL(Tn) <> -1 Then Exit Sub
        Else
            ' Modes 0 and 2 do nothing until a table is selected.
            If ListBox1.SelectedIndex < 0 Then Exit Sub
            Tn = ListBox1.SelectedItem
        End If
        ' Modes 0 and 1 both end here: the new or chosen table becomes the work table and is saved
        ' to Condition.txt at once.
        If ModeSelect = 2 Then
            If MsgBox(Tn & " テーブルを削除します。よろしいですか？", vbYesNo + vbQuestion, "テーブルの削除") <> vbYes Then Exit Sub
            ' The result of the DROP is not checked, so the dialog closes even when a failure
            ' message was shown.
            RunSQL("DROP TABLE [" & Tn & "]")
        Else
            MyTBL = Tn
            FDMain.WriteCondition()
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' レコード用のテーブルを作る。列の順 DatNo, FileNo, Settings, EL は Send_AScan45 が番号で読む。
    ''' 作成できたとき -1、できなかったとき 0 を返す。
    ''' </summary>
    Public Shared Function MakeNewTBL(ByVal Tn As String) As Integer
        ' The brackets let a name contain spaces. COUNTER numbers DatNo automatically for each row
        ' that is added.
        Return RunSQL("CREATE TABLE [" & Tn & "] (DatNo COUNTER PRIMARY KEY, FileNo TEXT(3), Settings LONGTEXT, EL IMAGE)")
    End Function

    ''' <summary>
    ''' Returns -1 on success. On any failure it shows the message box and returns 0. Finally closes
    ''' the connection even when Open itself failed.
    ''' </summary>
    Private Shared Function RunSQL(ByVal Sql As String) As Integer
        Dim Cn As OleDbConnection = NewConnection()
        Try
            Cn.Open()
            Call New OleDbCommand(Sql, Cn).ExecuteNonQuery()
            Return -1
        Catch ex As Exception
            MsgBox(ex.Message)
            Return 0
        Finally
            Cn.Close()
        End Try
    End Function

    Private Shared Function NewConnection() As OleDbConnection
        Dim Cn As New OleDbConnection
        ' Every call builds a new connection to BoltDOC35.mdb in the data folder, so no connection
        ' is shared between calls.
        Cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & FDMain.DataFolder() & "BoltDOC35.mdb"
        Return Cn
    End Function
End Class
