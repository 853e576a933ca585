' Shows one table of a Jet database file as a grid and works on its records: deleting the selected
' one, editing its comment, previewing its image, receiving new records from a device on a serial
' port, and exporting all records to a new Excel workbook. DB_Load and DispTable fill the DataSet
' ds through the adapter da and make DatNo the key. The handlers find the selected row by that key
' and write changes back through da with a command builder. The table name comes from the shared
' MyTBL, which a receive run can switch to a new table. Button4 sets RS_Stop to end the serial
' wait loops.
Option Compare Binary
Option Explicit On
Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Bitmap
Imports System.Environment
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Public Class DB
    ''' <summary>
    ''' Three-digit record number, such as "007" for record 7. Button10_Click sets it for each
    ''' received record and AddRecord stores it into FileNo. Methods that declare their own local No
    ''' do not touch this field.
    ''' </summary>
    Dim No As String
    ''' <summary>
    ''' One connection object shared by every adapter built here. The adapters open and close it
    ''' around Fill and Update, so it is never opened explicitly.
    ''' </summary>
    Dim cn As New OleDbConnection
    ''' <summary>
    ''' Holds the work table under the name "ds_USM", which every method uses to reach it. DispTable
    ''' replaces the whole DataSet, so references to old rows do not survive a reload.
    ''' </summary>
    Dim ds As New DataSet("ds_USM")
    ''' <summary>
    ''' Rebuilt with each load from a SELECT * query. Update can write deletes, edits and new rows
    ''' only after a command builder is attached to it, which each writing method here does first.
    ''' </summary>
    Dim da As New OleDbDataAdapter
    Dim mySQL As String
    Dim DbName As String

    Private Sub DB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ps As DataColumn()
        ' An empty or blank work table name falls back to the default table BoltTBL, here and in
        ' DispTable and AddRecord.
        MyTBL = Trim(MyTBL)
        If MyTBL = "" Then MyTBL = "BoltTBL"
        DbName = GetFolderPath(SpecialFolder.MyDocuments) & "\Gallazo\USM35\" & "BoltDOC35.mdb"
        ' The table name goes between brackets as it stands, and rows come ordered by DatNo, so
        ' the last grid row holds the highest DatNo.
        mySQL = "SELECT * FROM [" & MyTBL & "] ORDER BY [" & MyTBL & "].[DatNo];"
        cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & DbName
        Try
            da = New OleDbDataAdapter(mySQL, cn)
            ' Fill opens and closes cn by itself. A missing table or database file throws here and
            ' lands in the Catch below.
            da.Fill(ds, "ds_USM")
            'PrimaryKeyの設定 
            ReDim ps(0)
            ' DatNo as primary key is what lets Button1, Button3, Button8 and Button13 find the
            ' selected record with Rows.Find. It also lets a later Fill into the same table
            ' refresh rows by key instead of adding copies.
            ps(0) = ds.Tables("ds_USM").Columns("DatNo")
            ds.Tables("ds_USM").PrimaryKey = ps
            'AutoIncrementプロパティをTrueにする 
            ps(0).AutoIncrement = True
            ' With adding rows off, RowCount counts only data rows, so RowCount - 1 below is the
            ' last record and not the blank new-row line.
            DataGridView1.AllowUserToAddRows = False
            'dataGridView1にdataSet1のテーブル名dsTBL1を表示 
            DataGridView1.DataSource = ds.Tables("ds_USM")
            'マルチセレクトを禁止 
            DataGridView1.MultiSelect = False
            '行スタイルの設定 
            DataGridView1.AlternatingRowsDefaultCellStyle.BackColor = Color.LightGray
            'カラムの幅を決める 
            DataGridView1.Columns("DatNo").Width = 40
            DataGridView1.Columns("FileNo").Width = 40
            DataGridView1.Columns("Settings").Width = 160
            ' EL holds the image bytes, which the grid cannot show as text. Button1, Button13 and
            ' the export methods read them from the row instead.
            DataGridView1.Columns("EL").Visible = False
            '最終行にカレントセルを設定
            If DataGridView1.RowCount > 0 Then
                ' Column 0 of the last row becomes current, so the newest record is selected on
                ' opening. With an empty table nothing is selected, and the record handlers return
                ' early on their Rows.Count check.
                DataGridView1.CurrentCell = DataGridView1(0, DataGridView1.RowCount - 1)
            End If
            Me.Text = "   BoltDoc35データファイル: " & MyTBL
            ' The stop button becomes usable only while ButtonDisp(0) marks a transfer as running.
            Button4.Enabled = False
            ' With KeyPreview on, the form sees key presses before the focused control does.
            Me.KeyPreview = True
            ProgressBar1.Visible = False
            ProgressBar2.Visible = False
            TextBox1.Visible = False

            'ツールチップの作成
            ToolTip1.SetToolTip(Button3, "選択したレコードを接続された機器に転送します。同一機種同一ROM Ver.の場合のみ有効な機能です")
            ToolTip1.SetToolTip(Button4, "機器の設定やケーブルの接続に問題があり、通信状態から抜け出せなくなった時に押します")
            ToolTip1.SetToolTip(DataGridView1, "処理をするレコード（行）をマウス等で選択します。左端に▲が表示されるレコードが現在選択されている行です")
        Catch ex As Exception
            ' Chr(13) puts the exception text on its own line above the notice.
            Dim Msg As String = ex.Message & Chr(13)
            Msg = Msg & MyTBL & " テーブルを開けませんでした。作業テーブルを標準に戻します。"
            ' The work table falls back to BoltTBL and FDMain.WriteCondition is called before the
            ' form closes, so DB_Load starts from the default table when the form is next opened.
            MyTBL = "BoltTBL"
            FDMain.WriteCondition()
            MsgBox(Msg)
            Me.Close()
        End Try

        Label1.BackColor = Color.Transparent
        Label1.Cursor = Cursors.Hand

        ' F1 on this form opens HelpFile at its keyword index, with the same keyword that
        ' Label1_Click uses.
        HelpProvider1.HelpNamespace = HelpFile
        HelpProvider1.SetHelpNavigator(Me, HelpNavigator.KeywordIndex)
        HelpProvider1.SetHelpKeyword(Me, "データベース処理画面")
        HelpProvider1.SetShowHelp(Me, True)
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Sends a record-upload request to the device and then streams DsB to it over the serial port.
    ''' Returns -1 when the run was not stopped with Button4, and 0 when it was stopped, the port
    ''' failed or the device answered with "?" or "ERR". Both the echo wait and the reply wait poll
    ''' with DoEvents, so the RS_Stop flag set by Button4 is the only way out of them.
    ''' </summary>
    Public Function WriteDataset(ByVal DsNo As Short, ByVal DsB() As Byte, ByVal Sp As String, ByVal Bp As Integer) As Short
        Dim Rcv As String = ""
        Dim CmdL As String = ""
        Dim Er As String = ""
        Dim ByC As Integer
        ' Clearing the flag first means a stop pressed during an earlier transfer does not end
        ' this one at once.
        RS_Stop = False
        Try
            ' Eight data bits, no parity and two stop bits. The Using block closes the port on
            ' every way out, including Exit Function and exceptions.
            Using P As IO.Ports.SerialPort = My.Computer.Ports.OpenSerialPort _
                    (Sp, Bp, IO.Ports.Parity.None, 8, IO.Ports.StopBits.Two)
                ByC = 0
                With P
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .DtrEnable = True
                    .RtsEnable = True
                    .Handshake = IO.Ports.Handshake.None
                    '送信タイムアウトを500msに設定する
                    .WriteTimeout = 500
                End With
                ' The command is ESC, "UR ", the record number and CR. Str gives a positive number
                ' a leading space, which Trim removes, so DsNo 7 gives the six characters ESC U R
                ' space 7 CR.
                CmdL = Chr(27) & "UR " & Trim(Str(DsNo)) & vbCr
                ' Characters go out one at a time, and the inner loop waits for one byte back
                ' before the next is sent. The bytes read are appended to Rcv, so the reply check
                ' below also sees this echo.
                For jh = 1 To Len(CmdL)
                    If RS_Stop = True Then Exit For
                    Application.DoEvents()
                    P.Write(Mid(CmdL, jh, 1))
                    ' This wait has no timeout and no turn limit: only a received byte or RS_Stop
                    ' ends it.
                    Do
                        If RS_Stop = True Then
                            WriteDataset = 0
                            Exit Do
                        End If
                        Application.DoEvents()
                        ByC = P.BytesToRead
                        If ByC > 0 Then
                            Rcv = Rcv & Chr(P.ReadChar())
                            Exit Do
                        End If
                    Loop
                Next
                ' Reading goes on until Rcv holds ETX (Chr(3)) followed by CR LF.
                Do
                    If RS_Stop = True Then
                        WriteDataset = 0
                        Exit Do
                    End If
                    Application.DoEvents()
                    ByC = P.BytesToRead
                    ' The end mark is tested before the next read, so nothing after the first ETX
                    ' CR LF is taken from the port.
                    If InStr(1, Rcv, Chr(3) & vbCr & vbLf) <> 0 Then Exit Do
                    If ByC > 0 Then
                        Rcv = Rcv & Chr(P.ReadChar())
                    End If
                Loop

                If InStr(1, Rcv, "?") <> 0 Then
                    WriteDataset = 0
                    Exit Function
                ElseIf InStr(1, Rcv, "ERR") <> 0 Then
                    WriteDataset = 0
                    Exit Function
                ElseIf RS_Stop = True Then
                    Exit Function
                End If

                ' Only sent after the device accepted the command; any "?" or "ERR" in the
                ' collected reply, or an abort, returns 0 before any data byte goes out.
                For jh = 0 To DsB.Length - 1
                    ' Each byte of DsB is written on its own under the 500 ms write timeout set
                    ' above. A timeout throws and is reported by the Catch with a 0 result.
                    P.Write(DsB, jh, 1)
                Next
                ' The port stays open for 300 ms after the last byte before the Using block closes
                ' it.
                System.Threading.Thread.Sleep(300)
            End Using
        Catch ex As Exception
            ' Any failure to open, configure or use the port, such as an unknown port name, ends
            ' here with a message box and 0.
            Er = ex.Message & Chr(13)
            Er = Er & "機器とのRS232C通信が不能です。設定を確認して下さい！"
            MsgBox(Er)
            WriteDataset = 0
            Exit Function
        End Try
        Select Case RS_Stop
            Case False
                WriteDataset = -1
            Case True
                WriteDataset = 0
        End Select
    End Function

    ''' <summary>
    ''' Deletes the record selected in the grid from the work table and writes the deletion to the
    ''' database at once.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim rc As Integer
        Dim bf As Integer
        Dim oCmBldr As OleDbCommandBuilder
        Dim dr As DataRow

        rc = ds.Tables("ds_USM").Rows.Count
        If rc <= 0 Then Exit Sub
        ' The key is read from the grid row rather than indexing the table by row number, so the
        ' right record is found even if the grid shows rows in another order.
        rc = DataGridView1.CurrentCell.RowIndex
        bf = DataGridView1("DatNo", rc).Value
        dr = ds.Tables("ds_USM").Rows.Find(bf)
        ' Delete only marks the row. The command builder derives the DELETE statement from the
        ' adapter's SELECT, and Update sends it.
        dr.Delete()
        oCmBldr = New OleDbCommandBuilder()
        oCmBldr.DataAdapter = da
        da.Update(ds, "ds_USM")
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' The waiting loops in WriteDataset call Application.DoEvents, which lets this click run
        ' while they poll. They see the flag on their next turn.
        RS_Stop = True
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' ModeSelect is set to 0 here, 1 in Button6_Click and 2 in Button7_Click before the same
        ' TableList dialog opens. ShowDialog blocks until the dialog closes, and DispTable then
        ' reloads the grid from MyTBL as it stands.
        ModeSelect = 0
        Dim Frm As TableList
        Frm = New TableList
        Frm.ShowDialog()
        Call DispTable()

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ModeSelect = 1
        Dim Frm As TableList
        Frm = New TableList
        Frm.ShowDialog()
        Call DispTable()

    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        ModeSelect = 2
        Dim Frm As TableList
        Frm = New TableList
        Frm.ShowDialog()
        Call DispTable()
    End Sub

    ''' <summary>
    ''' Lets the user edit the Comment of the selected record in an InputBox and saves it only when
    ''' the text changed.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim PLCB As Integer = 1
        Dim ls As Integer = 1
        Dim OS As String = ""
        Dim TS As String = ""
        Dim Ps As String = ""
        Dim rc As Integer
        Dim bf As Integer
        Dim CMT As Object
        Dim dr As DataRow
        Cursor.Current = Cursors.Default
        rc = ds.Tables("ds_USM").Rows.Count
        If rc <= 0 Then Exit Sub
        rc = DataGridView1.CurrentCell.RowIndex
        bf = DataGridView1("DatNo", rc).Value
        dr = ds.Tables("ds_USM").Rows.Find(bf)
        CMT = dr("Comment")
        ' A string comment is offered for editing. DBNull or any other value starts from an empty
        ' text.
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.String
                OS = CMT
            Case TypeCode.DBNull
                OS = ""
            Case TypeCode.Empty
                OS = ""
            Case Else
                OS = ""
        End Select

        TS = "レコードデータについてのコメントを入力もしくは編集します" & vbCrLf
        TS = TS & "1024文字入力可能ですがなるべく短く入力して下さい"

        Ps = InputBox(TS, "コメントの挿入・編集", OS)
        If OS <> Ps Then
            ' Both the grid cell and the DataRow are set. The row is what Update writes back as an
            ' UPDATE through the command builder.
            DataGridView1("Comment", rc).Value = Ps
            dr("Comment") = Ps
            dr.EndEdit()
            Dim oCmBldr As OleDbCommandBuilder
            oCmBldr = New OleDbCommandBuilder()
            oCmBldr.DataAdapter = da
            da.Update(ds, "ds_USM")
        End If
    End Sub

    ''' <summary>
    ''' Mode 0 locks the form for a transfer and leaves only Button4 (stop) enabled; mode 1 reverses
    ''' every one of these settings. Any other value changes nothing.
    ''' </summary>
    Private Sub ButtonDisp(ByVal BtMode As Integer)
        Select Case BtMode
            Case 0
                Button4.Enabled = True
                Button2.Enabled = False
                Button3.Enabled = False
                Button5.Enabled = False
                Button6.Enabled = False
                Button7.Enabled = False
                Button10.Enabled = False
                Button11.Enabled = False

            Case 1
                Button4.Enabled = False
                Button2.Enabled = True
                Button3.Enabled = True
                Button5.Enabled = True
                Button6.Enabled = True
                Button7.Enabled = True
                Button10.Enabled = True
                Button11.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Receives the records the user lists from the connected device and appends each one to a
    ''' table, either the current one or a newly created one.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        Dim EHr As Integer = 0
        Dim Str1 As String = ""
        Dim Str2 As String = ""
        Dim Str3 As String = ""
        Dim rgNo(0) As Integer
        Dim Inbx As InputBx
        Dim MaxD As Integer
        ' Everything except the stop button is disabled before talking to the device, and every
        ' exit path below calls ButtonDisp(1) to undo this.
        ButtonDisp(0)
        ' GetID returns -1 on success, and any other value ends the run here.
        EHr = RS232C.GetID(ID, SetPort, Bps)
        If EHr <> -1 Then
            ButtonDisp(1)
            Exit Sub
        End If
        CheckType(ID)
        Inbx = New InputBx
        Inbx.ShowDialog()
        ' InputBXtext holds the record list typed in the InputBx dialog, such as "1,3,5-8". An
        ' empty text is taken as cancel.
        Str1 = InputBXtext
        Select Case Str1
            Case Is = ""
                ButtonDisp(1)
                ProgressBar1.Visible = False
                ProgressBar2.Visible = False
                TextBox1.Text = ""
                TextBox1.Visible = False
                Cursor.Current = Cursors.Default
                Exit Sub
        End Select
        ' For models other than the one prefix tested in INMD, the highest record number is the
        ' value of the device's reply to "s# 0xC", and an empty reply or a value of 0 ends the
        ' run. The tested model uses the fixed limit 283.
        If Microsoft.VisualBasic.Left(INMD, 5) <> "USD15" Then
            Str2 = RsOut11("s# 0xC")
            If Str2 = "" Then
                ButtonDisp(1)
                Exit Sub
            End If
            MaxD = Val(Str2)
            If MaxD = 0 Then
                ButtonDisp(1)
                Exit Sub
            End If
        Else
            MaxD = 283
        End If

        ' EHr is reused here as the count of accepted numbers. With none, nothing is received.
        Call RcvCheck(Str1, EHr, rgNo, MaxD)
        If EHr = 0 Then
            ButtonDisp(1)
            ProgressBar1.Visible = False
            ProgressBar2.Visible = False
            TextBox1.Text = ""
            TextBox1.Visible = False
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        ' InputBXTblN is the target table from the same dialog. Empty cancels, the current table
        ' name appends to it, and any other name must be created first.
        Select Case InputBXTblN
            Case ""
                ButtonDisp(1)
                ProgressBar1.Visible = False
                ProgressBar2.Visible = False
                TextBox1.Text = ""
                TextBox1.Visible = False
                Cursor.Current = Cursors.Default
                Exit Sub
            Case MyTBL

            Case Else
                Call NewTableCheck(InputBXTblN)
                ' MyTBL keeps its old name when the table already exists or cannot be checked.
                If MyTBL <> Trim(InputBXTblN) Then
                    ButtonDisp(1)
                    Exit Sub
                End If
        End Select
        Button10.Enabled = False
        ' ProgressBar1 follows the steps of one record and ProgressBar2 the whole run, both in
        ' percent.
        ProgressBar1.Maximum = 100
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        ProgressBar2.Maximum = 100
        ProgressBar2.Value = 0
        ProgressBar2.Visible = True
        Cursor.Current = Cursors.WaitCursor
        Hyoujityuu = False
        ' Records are received in the order RcvCheck produced, duplicates included.
        For Ua = 0 To rgNo.Length - 1
            ProgressBar1.Value = 0
            If rgNo.Length > 0 Then
                ' ProgressBar2 first moves to the middle of this record's share. With four
                ' records, record 0 gives 12.5, which is stored as 12, and the update after
                ' NextRec then gives 25.
                ProgressBar2.Value = ((Ua + 0.5) * 100) / (rgNo.Length)
            End If
            TextBox1.Visible = True
            Application.DoEvents()
            Dim SkipRec As Boolean = False
            TextBox1.Text = "   #" & Trim(Str(rgNo(Ua))) & " を受信処理中です"
            ' The "ND" command with the record number goes first. For models other than the tested
            ' prefix, the reply to "s# 0x2" then gives the record type; the tested model is
            ' handled as type 1.
            Str1 = RsOut11("ND " & Trim(Str(rgNo(Ua))))
            If Microsoft.VisualBasic.Left(INMD, 5) <> "USD15" Then
                Str3 = RsOut11("s# 0x2")
            Else
                Str3 = 1
            End If
            ' Only type 1 is fetched and saved. Type 0 and any other value are passed over without
            ' storing anything.
            Select Case Val(Str3)
                Case 0 'BitMap

                Case 1  'Waveform
                    Str2 = RsOut11("RD 1")
                    ' A "?" in the reply to "RD 1" marks the record for skipping, but the pause
                    ' below still runs before the jump.
                    If InStr(1, Str2, "?") > 0 Then
                        SkipRec = True
                    End If
                    Select Case Microsoft.VisualBasic.Left(INMD, 5)
                        Case Is = "USM35"
                            System.Threading.Thread.Sleep(500)
                        Case Else
                            System.Threading.Thread.Sleep(400)
                    End Select
                    If SkipRec Then GoTo NextRec
                    Str1 = RsOut11("SL")
                    System.Threading.Thread.Sleep(300)
                    ProgressBar1.Value = 5
                    No = Trim(Str(rgNo(Ua)))
                    ' Int and Format pad the number to three digits, so record 7 is stored as
                    ' FileNo "007" and record 123 as "123".
                    No = Format(Int(Val(No)), "000")
                    Select Case Microsoft.VisualBasic.Left(INMD, 5)
                        Case Is = "USD15"
                            ' Both branches make the same call.
                            EHr = GetBitMap(SetPort, Bps)
                        Case Else
                            EHr = GetBitMap(SetPort, Bps)
                    End Select
                    ProgressBar1.Value = 50
                    ' AddRecord below stores No, SetStr and LcdBmp as they stand after these
                    ' calls. The return codes in EHr are not checked.
                    EHr = GetParameter2(SetStr)
                    ProgressBar1.Value = 85
                    ' The grid is unbound while AddRecord refills and updates ds. DispTable then
                    ' builds a new DataSet and binds it again, which also selects the new last
                    ' row.
                    DataGridView1.DataSource = Nothing
                    EHr = AddRecord()
                    Call DispTable()
                    ProgressBar1.Value = 100
                    Application.DoEvents()
                    DataGridView1.Visible = True
            End Select
' Skipped records join here, so the overall progress still advances for them.
NextRec:
            If rgNo.Length > 0 Then
                ProgressBar2.Value = ((Ua + 1) * 100) / (rgNo.Length)
            End If
            Application.DoEvents()
        Next Ua
        ButtonDisp(1)
        ProgressBar1.Visible = False
        ProgressBar2.Visible = False
        TextBox1.Text = ""
        TextBox1.Visible = False
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Creates table NewTbl and makes it the work table, unless a user table of that name already
    ''' exists. The schema query with "TABLE" lists user tables only, and column 2 of each schema
    ''' row is the table name. The comparison is case-sensitive under Option Compare Binary.
    ''' </summary>
    Private Sub NewTableCheck(ByVal NewTbl As String)
        Dim OleDbConnection1 As New OleDbConnection
        Dim odr As DataRow
        Dim tbl As DataTable
        Dim Tn As Short = 0
        Try
            Dim DatName As String = GetFolderPath(SpecialFolder.MyDocuments) & "\Gallazo\USM35\" & "BoltDOC35.mdb"

            OleDbConnection1.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & DatName

            ' DBに接続する
            OleDbConnection1.Open()
            tbl = OleDbConnection1.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            ' DBを閉じる
            OleDbConnection1.Close()

            ' テーブル名を一覧に格納する
            For Each odr In tbl.Rows
                ' ReDim Preserve sets the array to exactly Tn + 1 entries on each turn, so after
                ' the loop it holds just this database's table names.
                ReDim Preserve TbNList(Tn)
                TbNList(Tn) = odr(2)
                Tn = Tn + 1
            Next

            For Each TbName As String In TbNList
                If NewTbl = TbName Then
                    MsgBox("同一名のテーブルが存在するため作業を中止します", vbCritical, "テーブル名チェック結果")
                    Exit Sub
                End If
            Next
            ' Setting MyTBL to the new name is the signal Button10_Click checks after this call.
            MyTBL = Trim(NewTbl)
            Call TableList.MakeNewTBL(Trim(NewTbl))
            FDMain.WriteCondition()
        Catch ex As Exception
            ' Errors are shown and swallowed, so the caller learns of them only through MyTBL.
            MessageBox.Show(ex.Message)
        End Try

        OleDbConnection1 = Nothing
        tbl = Nothing
        odr = Nothing

    End Sub
    ''' <summary>
    ''' Turns a list like "1,3,5-8" into RCV = {1,3,5,6,7,8} and returns the count in GetNo. Numbers
    ''' outside 1..MaxD are dropped, in ranges too. A range whose end is below its start is dropped.
    ''' A range stops after the first value at or above MaxD, so "280-290" with MaxD 283 gives
    ''' 280..283. When nothing is accepted, RCV keeps the caller's array and GetNo is 0.
    ''' </summary>
    Public Sub RcvCheck(ByVal RecList As String, ByRef GetNo As Integer, ByRef RCV() As Integer, ByVal MaxD As Integer)
        Dim OS As String
        Dim RB As String
        Dim SB As String
        Dim CM As Integer
        Dim bd As Integer
        Dim RC As Integer = 0
        Do
            If Len(RecList) < 1 Then
                Exit Do
            End If
            ' Only a comma after at least one character splits the list. A comma in first place
            ' leaves the rest of the list as one token, and Val of a text starting with a comma is
            ' 0, so "1,,2" yields only 1.
            CM = InStr(1, RecList, ",")
            If CM > 1 Then
                OS = Mid(RecList, 1, CM - 1)
                RecList = Mid(RecList, CM + 1, Len(RecList) - CM)
            Else
                OS = Mid(RecList, 1, Len(RecList))
                RecList = ""
            End If
            If Len(OS) > 0 Then
                bd = InStr(1, OS, "-")
                Select Case bd
                    Case 0
                        ' Val reads the leading number, so "12a" gives 12. A fraction is rounded
                        ' when stored, so "3.6" becomes 4.
                        If Val(OS) > 0 And Val(OS) <= MaxD Then
                            ' Each accepted value grows the array by one. Repeated numbers, as in
                            ' "3,3", are kept twice.
                            ReDim Preserve RCV(RC)
                            RCV(RC) = Val(OS)
                            RC = RC + 1
                        End If
                    Case Is > 0
                        ' A missing start counts as 1, so "-5" yields 1 to 5. A missing end gives
                        ' 0 and drops the range, as in "5-".
                        RB = Mid(OS, 1, bd - 1)
                        SB = Mid(OS, bd + 1, Len(OS) - bd)
                        If Val(SB) >= Val(RB) Then
                            For xb As Integer = Math.Max(Val(RB), 1) To Math.Min(Val(SB), MaxD)
                                ReDim Preserve RCV(RC)
                                RCV(RC) = xb
                                RC = RC + 1
                                If xb >= MaxD Then
                                    Exit For
                                End If
                            Next xb
                        Else
                        End If
                End Select
            End If
        Loop
        GetNo = RC
    End Sub
    ''' <summary>
    ''' Reads the device's date and time with the "DE" and "TI" commands, in a form that depends on
    ''' Fd_Type. For types not listed, and for the first one, nothing is sent and MyDate and MyTime
    ''' keep the caller's values.
    ''' </summary>
    Public Sub GetDateTime(ByVal Fd_Type As String, ByVal rom As String, ByRef MyDate As String, ByRef MyTime As String)
        Dim Ret As String
        Dim bbm, bda, byr As String
        Select Case Fd_Type
            Case "FlawMIKEDAC"
            Case "USM25 J"
                Select Case rom
                    ' Option Compare Binary makes this an ordinal text comparison, so a version
                    ' below the listed one in character order returns without setting either
                    ' value.
                    Case Is < "V 03.01.22"
                        Exit Sub
                End Select
                Ret = RsOut11("DE")
                ' An 8-character reply is reordered from its last two, middle two and first two
                ' characters, so "12/34/56" becomes "56-34-12". A reply of any other length leaves
                ' MyDate unset.
                If Len(Ret) = 8 Then
                    bda = Microsoft.VisualBasic.Right(Ret, 2)
                    bbm = Mid(Ret, 4, 2)
                    byr = Microsoft.VisualBasic.Left(Ret, 2)
                    MyDate = bda & "-" & bbm & "-" & byr
                End If
                Ret = RsOut11("TI")
                ' A time that IsDate accepts is rewritten as 24-hour HH:mm:ss; otherwise MyTime is
                ' left unchanged.
                If IsDate(Ret) Then MyTime = Format(CDate(Ret), "HH:mm:ss")
            Case "USM25 S", "USM35X DAC", "USM35 S", "USM35X Rebar"
                ' These types take both replies as they come.
                Ret = RsOut11("DE")
                MyDate = Ret
                Ret = RsOut11("TI")
                MyTime = Ret
        End Select

    End Sub

    ''' <summary>
    ''' Returns the trimmed text from five characters after the start of BB up to the next CR, or an
    ''' empty string when BB or the CR is missing. The five is fixed whatever BB's length: with CC =
    ''' "GAIN  40.0dB" &amp; CR and BB "GAIN", the slice is " 40.0dB", returned as "40.0dB".
    ''' </summary>
    Private Function CutIndex0(ByVal CC As String, ByVal BB As String)
        Dim LN As Integer
        Dim IsM As String
        Dim Si As Integer = InStr(1, CC, BB)
        If Si < 1 Then
            Return ""
        End If
        LN = InStr(Si + 5, CC, vbCr)
        If LN < 1 Then
            Return ""
        End If
        IsM = Trim(Mid(CC, Si + 5, (LN - Si - 5)))

        Return IsM

    End Function

    ''' <summary>
    ''' Returns the whole line that holds BB, from BB itself up to the next CR and trimmed, so the
    ''' key stays in the result: the same example gives "GAIN  40.0dB". InStr takes the first place
    ''' BB occurs, even inside a longer word.
    ''' </summary>
    Private Function CutIndex(ByVal CC As String, ByVal BB As String)
        Dim LN As Integer
        Dim IsM As String
        Dim Si As Integer = InStr(1, CC, BB)
        If Si < 1 Then
            Return ""
        End If
        LN = InStr(Si + 1, CC, vbCr)
        If LN < 1 Then
            Return ""
        End If
        IsM = Mid(CC, Si, (LN - Si))

        IsM = Trim(IsM)
        Return IsM
    End Function

    ''' <summary>
    ''' ComOn and ComOff swap the enabled state between Button3 and the stop button Button4.
    ''' </summary>
    Private Sub ComOn()
        Button3.Enabled = False
        Button4.Enabled = True
    End Sub
    Private Sub ComOff()
        Button3.Enabled = True
        Button4.Enabled = False
    End Sub

    ''' <summary>
    ''' Reloads the grid from MyTBL into a new DataSet and a new adapter, with the same key, grid
    ''' layout and last-row selection as DB_Load. There is no error handling here, so a missing
    ''' table makes Fill throw to the caller.
    ''' </summary>
    Private Sub DispTable()
        MyTBL = Trim(MyTBL)
        If MyTBL = "" Then MyTBL = "BoltTBL"
        DbName = GetFolderPath(SpecialFolder.MyDocuments) & "\Gallazo\USM35\" & "BoltDOC35.mdb"

        mySQL = "SELECT * FROM [" & MyTBL & "] ORDER BY [" & MyTBL & "].[DatNo];"
        cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & DbName
        ' Starting from a new DataSet keeps the rows and columns of the previously shown table out
        ' of the new view.
        ds = New DataSet("ds_USM")
        da = New OleDbDataAdapter(mySQL, cn)
        da.Fill(ds, "ds_USM")
        'PrimaryKeyの設定 
        Dim ps(0) As DataColumn
        ps(0) = ds.Tables("ds_USM").Columns("DatNo")
        ds.Tables("ds_USM").PrimaryKey = ps
        'AutoIncrementプロパティをTrueにする 
        ps(0).AutoIncrement = True
        'dataGridView1にdataSet1のテーブル名dsTBL1を表示 
        DataGridView1.AllowUserToAddRows = False
        DataGridView1.DataSource = ds.Tables("ds_USM")
        'マルチセレクトを禁止 
        DataGridView1.MultiSelect = False
        '行スタイルの設定 
        DataGridView1.AlternatingRowsDefaultCellStyle.BackColor = Color.LightGray
        'カラムの幅を決める 
        DataGridView1.Columns("DatNo").Width = 40
        DataGridView1.Columns("FileNo").Width = 40
        DataGridView1.Columns("Settings").Width = 160
        DataGridView1.Columns("EL").Visible = False
        '最終行にカレントセルを設定
        If DataGridView1.RowCount > 0 Then
            DataGridView1.CurrentCell = DataGridView1(0, DataGridView1.RowCount - 1)
        End If
        Me.Text = "   BoltDOC35データファイル: " & MyTBL
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Appends one record built from No, SetStr and LcdBmp to the work table and writes it to the
    ''' database.
    ''' </summary>
    Private Function AddRecord() As Short
        Dim oCmBldr As New OleDbCommandBuilder
        MyTBL = Trim(MyTBL)
        If MyTBL = "" Then MyTBL = "BoltTBL"
        DbName = GetFolderPath(SpecialFolder.MyDocuments) & "\Gallazo\USM35\" & "BoltDOC35.mdb"
        Dim dr As DataRow
        mySQL = "SELECT * FROM [" & MyTBL & "] ORDER BY [" & MyTBL & "].[DatNo];"
        cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & DbName
        da = New OleDbDataAdapter(mySQL, cn)
        ' Fill runs into the existing ds. Because ds_USM has DatNo as primary key, rows already
        ' there are refreshed by key rather than added twice.
        da.Fill(ds, "ds_USM")

        dr = ds.Tables("ds_USM").NewRow()
        ' FileNo and Settings are set only when their texts are not empty, and are otherwise left
        ' unset. EL is always set from LcdBmp.
        If No <> "" Then
            dr.Item("FileNo") = No
        End If
        If SetStr <> "" Then
            dr.Item("Settings") = SetStr
        End If
        dr.Item("EL") = LcdBmp
        ds.Tables("ds_USM").Rows.Add(dr)
        oCmBldr.DataAdapter = da
        ' The command builder turns the added row into an INSERT when Update runs.
        da.Update(ds, "ds_USM")

    End Function

    ''' <summary>
    ''' Button11 exports with the layout of Send_AScan45, and Button2 with that of Send_AScan35.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Call Send_AScan45()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Call Send_AScan35()
    End Sub

    ''' <summary>
    ''' Builds a new Excel workbook showing every grid record as a half-size picture of its image,
    ''' with "#" and its file number above. There are twenty pictures to a page, in four columns and
    ''' five rows, and Excel is left visible for the user.
    ''' </summary>
    Public Sub Send_AScan45()
        Dim No As String = ""
        Dim rs As Integer
        Dim i As Integer
        Dim CellS As String
        Dim CMT As Object
        rs = 0
        No = ""
        ' Rows are taken from the grid in the order it shows them, and their cells are read by
        ' column position below.
        rs = DataGridView1.RowCount
        If rs <= 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        Dim exObj As Object
        ' Excel is driven by late binding through CreateObject, so every call on these objects is
        ' resolved at run time.
        exObj = CreateObject("Excel.Application")

        Dim shp As Object
        Dim wbk As Object = exObj.Workbooks.Add()
        Dim wsh As Object = wbk.Worksheets(1)
        Dim shps As Object = wsh.Shapes

        Dim col As String = ""
        Dim row As String = ""
        Dim WA As String = ""

        wsh.Cells.RowHeight = 13.5
        wsh.PageSetup.TopMargin = exObj.CentimetersToPoints(2)
        wsh.PageSetup.LeftMargin = exObj.CentimetersToPoints(2.5)
        wsh.PageSetup.RightMargin = exObj.CentimetersToPoints(1)

        wsh.Range("A:A").ColumnWidth = 21
        wsh.Range("B:B").ColumnWidth = 21
        wsh.Range("C:C").ColumnWidth = 21
        wsh.Range("D:D").ColumnWidth = 21
        wsh.Range("A:D").Font.Size = 10
        wsh.Range("A:D").Font.Name = "ＭＳ ゴシック"

        Dim Pg As Integer
        ' The page count rounds up: 45 records give 45 \ 20 = 2 full pages plus one for the
        ' remaining 5, making 3.
        Pg = rs \ 20
        If rs Mod 20 <> 0 Then Pg = Pg + 1
        ProgressBar1.Maximum = rs
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        Dim P As Integer = 1
        Dim Il As Integer = 0

        For i = 0 To rs - 1
            Application.DoEvents()
            ' Each page is a block of 58 worksheet rows. Its title goes into column B and its
            ' "Page P/Pg" into column D of the block's first row, and both are rewritten for every
            ' record on the page.
            CellS = "B" & Trim(Str(1 + (P - 1) * 58))
            WA = "D" & Trim(Str(1 + (P - 1) * 58))
            wsh.Range(WA).Value = "Page " & Trim(Str(P)) & "/" & Trim(Str(Pg))
            wsh.Range(CellS).Value = "超音波測定波形記録一覧"
            wsh.Range(CellS).Font.Size = 10
            wsh.Range(CellS).Font.Bold = True

            ' Column 2 goes to SetStr, column 1 to No and column 3 to the image bytes. A byte
            ' array has type code Object, so only a stored image sets Lcd.
            CMT = DataGridView1.Item(2, i).Value
            Select Case Type.GetTypeCode(CMT.GetType)
                Case TypeCode.String
                    SetStr = CMT
                Case TypeCode.DBNull
                    SetStr = ""
            End Select
            CMT = DataGridView1.Item(1, i).Value
            Select Case Type.GetTypeCode(CMT.GetType)
                Case TypeCode.String
                    No = CMT
                Case TypeCode.DBNull
                    No = ""
            End Select
            CMT = DataGridView1.Item(3, i).Value
            Select Case Type.GetTypeCode(CMT.GetType)
                Case TypeCode.Object
                    LcdBmp = CMT
                    Lcd = True
                Case Else
                    LcdBmp = Nothing
                    Lcd = False
            End Select

            If Lcd Then
                Dim ms As New System.IO.MemoryStream(LcdBmp)
                bmp = System.Drawing.Bitmap.FromStream(ms)
            End If
            ' Position i Mod 20 picks the tile: columns A to D across, and image rows 6, 17, 28,
            ' 39 and 50 of the page block. Record 25, for example, is on page 2 at place 5, so it
            ' goes to column B, row 17 + 58 = 75, with its label in B74.
            Select Case i Mod 20
                Case 0
                    col = "A"
                    row = Trim(Str(6 + (P - 1) * 58))
                Case 1
                    col = "B"
                    row = Trim(Str(6 + (P - 1) * 58))
                Case 2
                    col = "C"
                    row = Trim(Str(6 + (P - 1) * 58))
                Case 3
                    col = "D"
                    row = Trim(Str(6 + (P - 1) * 58))
                Case 4
                    col = "A"
                    row = Trim(Str(17 + (P - 1) * 58))
                Case 5
                    col = "B"
                    row = Trim(Str(17 + (P - 1) * 58))
                Case 6
                    col = "C"
                    row = Trim(Str(17 + (P - 1) * 58))
                Case 7
                    col = "D"
                    row = Trim(Str(17 + (P - 1) * 58))
                Case 8
                    col = "A"
                    row = Trim(Str(28 + (P - 1) * 58))
                Case 9
                    col = "B"
                    row = Trim(Str(28 + (P - 1) * 58))
                Case 10
                    col = "C"
                    row = Trim(Str(28 + (P - 1) * 58))
                Case 11
                    col = "D"
                    row = Trim(Str(28 + (P - 1) * 58))
                Case 12
                    col = "A"
                    row = Trim(Str(39 + (P - 1) * 58))
                Case 13
                    col = "B"
                    row = Trim(Str(39 + (P - 1) * 58))
                Case 14
                    col = "C"
                    row = Trim(Str(39 + (P - 1) * 58))
                Case 15
                    col = "D"
                    row = Trim(Str(39 + (P - 1) * 58))
                Case 16
                    col = "A"
                    row = Trim(Str(50 + (P - 1) * 58))
                Case 17
                    col = "B"
                    row = Trim(Str(50 + (P - 1) * 58))
                Case 18
                    col = "C"
                    row = Trim(Str(50 + (P - 1) * 58))
                Case 19
                    col = "D"
                    row = Trim(Str(50 + (P - 1) * 58))
            End Select
            ' The label sits in the row just above the picture cell.
            wsh.Cells(Trim(Str(Val(row) - 1)), col).Value = "#" & No

            ' A record with no stored image leaves its place empty.
            If Lcd Then
                ' The picture goes through the clipboard, replacing whatever the user had there,
                ' and is pasted as a bitmap at the selected cell.
                Clipboard.SetDataObject(bmp)
                If Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap) Then
                    wsh.Range(col & row).Select()
                    wsh.PasteSpecial(Format:="ビットマップ", Link:=False, DisplayAsIcon:=False)
                End If
                ' Il counts pasted pictures, and the worksheet's Shapes collection is 1-based, so
                ' Item(Il) is the picture just pasted. It is then scaled to half size.
                Il = Il + 1

                shp = shps.Item(Il)
                shp.ScaleWidth(0.5, -1, 0)
                shp.ScaleHeight(0.5, -1, 0)
            End If

            ' After the twentieth record of a page, a break goes in before the first row of the
            ' next block (row 59 after page 1), and P moves on.
            If i Mod 20 = 19 Then
                WA = Trim(Str(1 + 58 * P)) & ":" & Trim(Str(1 + 58 * P))
                wsh.Range(WA).Select()
                wsh.HPageBreaks.Add(Before:=wsh.Range(WA))
                P = P + 1
            End If
            ProgressBar1.Value = i
        Next i
        ProgressBar1.Visible = False

        wsh.Range("A1").Select()
        exObj.Visible = True
        ' Dropping the references and forcing a collection lets the COM objects be released while
        ' Excel stays open for the user.
        shp = Nothing
        shps = Nothing
        wsh = Nothing
        wbk = Nothing
        exObj = Nothing
        System.GC.Collect()
        Application.DoEvents()
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Exports every record of ds_USM to a new Excel workbook as a composed tile. Each tile has the
    ''' image cropped to 220 by 201 pixels, "# " and the file number above it, and the start and end
    ''' texts from GetRstRend below. Fifteen tiles go on a page, in columns B to D and five rows.
    ''' </summary>
    Public Sub Send_AScan35()
        Dim rc As Integer
        Dim i As Integer
        Dim CellS As String
        Dim CMT As Object
        Dim dr As DataRow
        ' Unlike Send_AScan45, this takes rows from the DataSet in DatNo order, not from the grid.
        rc = ds.Tables("ds_USM").Rows.Count
        If rc <= 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        Dim exObj As Object
        exObj = CreateObject("Excel.Application")

        Dim shp As Object
        Dim wbk As Object = exObj.Workbooks.Add()
        Dim wsh As Object = wbk.Worksheets(1)
        Dim shps As Object = wsh.Shapes
        Dim bmp As Object
        Dim g As System.Drawing.Graphics
        Dim col As String = ""
        Dim row As String = ""
        Dim WA As String = ""

        wsh.Cells.RowHeight = 13
        wsh.Range("A:A").ColumnWidth = 4.6
        wsh.Range("B:B").ColumnWidth = 26
        wsh.Range("C:C").ColumnWidth = 26
        wsh.Range("D:D").ColumnWidth = 26
        wsh.Range("E:E").ColumnWidth = 2

        wsh.Range("A:D").Font.Size = 6
        wsh.Range("A:D").Font.Name = "ＭＳ ゴシック"

        Dim Pg As Integer
        ' Rounded-up page count: 31 records give 2 full pages plus 1, making 3.
        Pg = rc \ 15
        If rc Mod 15 <> 0 Then Pg = Pg + 1
        ProgressBar1.Maximum = rc
        ProgressBar1.Value = 0
        ProgressBar1.Visible = True
        Dim p As Integer = 1
        Dim Il As Integer = 0
        For i = 0 To rc - 1
            Application.DoEvents()
            ' Each page block is 60 rows. Its first row is set to height 12 and carries the title
            ' in C and the page number in D.
            WA = "D" & Trim(Str(1 + (p - 1) * 60))
            CellS = "C" & Trim(Str(1 + (p - 1) * 60))
            wsh.Range(WA).Value = "Page " & Trim(Str(p)) & "/" & Trim(Str(Pg))

            wsh.Range(Trim(Str(1 + (p - 1) * 60)) & ":" & Trim(Str(1 + (p - 1) * 60))).RowHeight = 12
            wsh.Range(CellS).Value = "超音波測定波形記録一覧"
            wsh.Range(CellS).Font.Size = 10

            wsh.Range(CellS).Font.Bold = True
            ' A fresh 230 by 240 canvas is made for every record. A record without an image leaves
            ' it as created, and that canvas is still pasted and scaled, so every record takes a
            ' place.
            bmp = New Bitmap(230, 240)
            g = Graphics.FromImage(bmp)
            Dim No As String = ""
            Dim TimC As String = ""
            Dim TimN As String = ""

            Dim DfSlB As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            Dim f As Font = New Font("Times New Roman", 14, FontStyle.Regular)
            Dim b As SolidBrush = New SolidBrush(Color.Black)
            Dim Sz0 As SizeF = New SizeF()

            dr = ds.Tables("ds_USM").Rows(i)
            CMT = dr("Settings")
            Select Case Type.GetTypeCode(CMT.GetType)
                Case TypeCode.String
                    SetStr = CMT
                    ' TimC gets the start text and TimN the end text, as GetRstRend derives them
                    ' from Settings.
                    Call GetRstRend(SetStr, TimC, TimN)
                Case TypeCode.DBNull
                    SetStr = ""
            End Select
            CMT = dr("FileNo")
            Select Case Type.GetTypeCode(CMT.GetType)
                Case TypeCode.String
                    No = CMT
                Case TypeCode.DBNull
                    No = ""
            End Select
            CMT = dr("EL")
            Select Case Type.GetTypeCode(CMT.GetType)
                Case TypeCode.Object
                    LcdBmp = CMT
                    Lcd = True
                Case Else
                    LcdBmp = Nothing
                    Lcd = False
            End Select

            If Lcd Then
                g.Clear(Color.White)
                Dim ms As New System.IO.MemoryStream(LcdBmp)
                Dim img As System.Drawing.Image
                img = System.Drawing.Bitmap.FromStream(ms)
                ' Only the source's top-left 220 by 201 pixels are drawn, placed 5 pixels in and
                ' 20 down so the number line fits above.
                g.DrawImage(img, New Rectangle(5, 20, 220, 201), New Rectangle(0, 0, 220, 201), GraphicsUnit.Pixel)

                g.DrawString("# " & Trim(No), f, b, 5, 0)
                g.DrawString(TimC, f, b, 2, 220)
                Sz0 = g.MeasureString(TimN, f)
                ' TimN is right-aligned: its measured width is subtracted from 230, the canvas
                ' width.
                g.DrawString(TimN, f, DfSlB, 230 - Sz0.Width, 220)
            End If
            ' Image rows are 4, 15, 26, 37 and 48 of the page block. Record 17, for example, is
            ' place 2 of page 2, so it goes to column D, row 4 + 60 = 64.
            Select Case i Mod 15
                Case 0
                    col = "B"
                    row = Trim(Str(4 + (p - 1) * 60))
                Case 1
                    col = "C"
                    row = Trim(Str(4 + (p - 1) * 60))
                Case 2
                    col = "D"
                    row = Trim(Str(4 + (p - 1) * 60))
                Case 3
                    col = "B"
                    row = Trim(Str(15 + (p - 1) * 60))
                Case 4
                    col = "C"
                    row = Trim(Str(15 + (p - 1) * 60))
                Case 5
                    col = "D"
                    row = Trim(Str(15 + (p - 1) * 60))
                Case 6
                    col = "B"
                    row = Trim(Str(26 + (p - 1) * 60))
                Case 7
                    col = "C"
                    row = Trim(Str(26 + (p - 1) * 60))
                Case 8
                    col = "D"
                    row = Trim(Str(26 + (p - 1) * 60))
                Case 9
                    col = "B"
                    row = Trim(Str(37 + (p - 1) * 60))
                Case 10
                    col = "C"
                    row = Trim(Str(37 + (p - 1) * 60))
                Case 11
                    col = "D"
                    row = Trim(Str(37 + (p - 1) * 60))
                Case 12
                    col = "B"
                    row = Trim(Str(48 + (p - 1) * 60))
                Case 13
                    col = "C"
                    row = Trim(Str(48 + (p - 1) * 60))
                Case 14
                    col = "D"
                    row = Trim(Str(48 + (p - 1) * 60))
            End Select

            Clipboard.SetDataObject(bmp)
            If Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap) Then
                wsh.Range(col & row).Select()
                wsh.PasteSpecial(Format:="ビットマップ", Link:=False, DisplayAsIcon:=False)
            End If
            Il = Il + 1

            ' Il counts pasted tiles, so Shapes.Item(Il) is the latest one. It is shrunk to 85%
            ' width and 75% height.
            shp = shps.Item(Il)
            shp.ScaleWidth(0.85, -1, 0)
            shp.ScaleHeight(0.75, -1, 0)
            ' The break after a page's fifteenth tile goes before row 60 × p, which is row 60
            ' after page 1.
            If i Mod 15 = 14 Then
                WA = Trim(Str(60 * p)) & ":" & Trim(Str(60 * p))
                wsh.Range(WA).Select()
                wsh.HPageBreaks.Add(Before:=wsh.Range(WA))
                p = p + 1
            End If
            ProgressBar1.Value = i
        Next i

        ProgressBar1.Visible = False
        wsh.Range("B3").Select()
        exObj.Visible = True

        shp = Nothing
        shps = Nothing
        wsh = Nothing
        wbk = Nothing
        exObj = Nothing
        System.GC.Collect()
        Application.DoEvents()
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Fills LNS(0) to LNS(16) with the Settings lines holding each listed key, using CutIndex, so
    ''' LNS needs an upper bound of at least 16. A missing key gives an empty entry.
    ''' </summary>
    Private Sub MakePrintStr(ByVal SetS As String, ByRef LNS() As String)
        LNS(0) = CutIndex(SetS, "DATNAME")
        LNS(1) = CutIndex(SetS, "SET-#")
        LNS(2) = CutIndex(SetS, "GAIN")
        LNS(3) = CutIndex(SetS, "RANGE")
        LNS(4) = CutIndex(SetS, "MTLVEL")
        LNS(5) = CutIndex(SetS, "aSTART")
        LNS(6) = CutIndex(SetS, "aWIDTH")
        LNS(7) = CutIndex(SetS, "aTHRSH")
        LNS(8) = CutIndex(SetS, "TOF")
        LNS(9) = CutIndex(SetS, "DATE")
        LNS(10) = CutIndex(SetS, "FREQU")
        LNS(11) = CutIndex(SetS, "RECTIFY")
        LNS(12) = CutIndex(SetS, "DAMPING")
        LNS(13) = CutIndex(SetS, "POWER")
        LNS(14) = CutIndex(SetS, "DUAL")
        LNS(15) = CutIndex(SetS, "P-DELAY")
        LNS(16) = CutIndex(SetS, "REJECT")
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click
        Help.ShowHelp(Me, HelpFile, HelpNavigator.KeywordIndex, "データベース処理画面")
    End Sub

    ''' <summary>
    ''' Shows the selected record's image at full 320 by 240 size in PictureBox1, or clears the box
    ''' when the record has none.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim No As String = ""
        Dim Tl As String = ""
        Dim sw As String = ""
        Dim dr As DataRow
        Dim CMT As Object
        Dim rc As Integer
        Dim bf As Integer
        rc = ds.Tables("ds_USM").Rows.Count
        If rc <= 0 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        rc = DataGridView1.CurrentCell.RowIndex
        bf = DataGridView1("DatNo", rc).Value
        dr = ds.Tables("ds_USM").Rows.Find(bf)
        CMT = dr("Settings")
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.String
                SetStr = CMT
                ' This also loads the Settings text into the shared SetStr. Tl and sw are not used
                ' further here.
                Call GetRstRend(SetStr, Tl, sw)
            Case TypeCode.DBNull
                SetStr = ""
        End Select
        CMT = dr("FileNo")
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.String
                No = CMT
            Case TypeCode.DBNull
                No = ""
        End Select
        CMT = dr("EL")
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.Object
                LcdBmp = CMT
                Lcd = True
            Case Else
                LcdBmp = Nothing
                Lcd = False
        End Select

        If Lcd Then
            Dim bmp As Object = New Bitmap(320, 240)
            Dim g As System.Drawing.Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            Dim ms As New System.IO.MemoryStream(LcdBmp)
            Dim img As System.Drawing.Image = System.Drawing.Bitmap.FromStream(ms)
            ' The source is copied pixel for pixel into a white 320 by 240 canvas, so a smaller
            ' image leaves white margins and a larger one is cut at the edges.
            g.DrawImage(img, New Rectangle(0, 0, 320, 240), New Rectangle(0, 0, 320, 240), GraphicsUnit.Pixel)
            PictureBox1.Image = bmp
        Else
            PictureBox1.Image = Nothing
        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Previews in PictureBox1 the same tile that Send_AScan35 pastes for the selected record, with
    ''' a 12-point font instead of 14.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        Dim No As String = ""
        Dim Tl As String = ""
        Dim sw As String = ""
        Dim dr As DataRow
        Dim CMT As Object
        Dim rc As Integer
        Dim bf As Integer
        Dim SlB As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim f As Font = New Font("Times New Roman", 12, FontStyle.Regular)
        Dim b As SolidBrush = New SolidBrush(Color.Black)
        Dim Sz0 As SizeF = New SizeF()
        rc = ds.Tables("ds_USM").Rows.Count
        If rc <= 0 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        rc = DataGridView1.CurrentCell.RowIndex
        bf = DataGridView1("DatNo", rc).Value
        dr = ds.Tables("ds_USM").Rows.Find(bf)
        CMT = dr("Settings")
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.String
                SetStr = CMT
                Call GetRstRend(SetStr, Tl, sw)
            Case TypeCode.DBNull
                SetStr = ""
        End Select
        CMT = dr("FileNo")
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.String
                No = CMT
            Case TypeCode.DBNull
                No = ""
        End Select
        CMT = dr("EL")
        Select Case Type.GetTypeCode(CMT.GetType)
            Case TypeCode.Object
                LcdBmp = CMT
                Lcd = True
            Case Else
                LcdBmp = Nothing
                Lcd = False
        End Select

        If Lcd Then
            Dim bmp As Object = New Bitmap(230, 240)
            Dim g As System.Drawing.Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)

            Dim ms As New System.IO.MemoryStream(LcdBmp)
            Dim img As System.Drawing.Image = System.Drawing.Bitmap.FromStream(ms)
            g.DrawImage(img, New Rectangle(5, 20, 220, 201), New Rectangle(0, 0, 220, 201), GraphicsUnit.Pixel)

            g.DrawString("# " & Trim(No), f, b, 5, 0)
            g.DrawString(Tl, f, b, 2, 220)
            Sz0 = g.MeasureString(sw, f)
            g.DrawString(sw, f, SlB, 230 - Sz0.Width, 220)
            PictureBox1.Image = bmp
        Else
            PictureBox1.Image = Nothing
        End If
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Reads two values from a Settings text. Rstart gets the text after the second space within
    ''' the 20 characters starting at "D-DELAY". Rend gets the sum of that value and the one read
    ''' the same way after "RANGE", with "mm" added.
    ''' </summary>
    Public Sub GetRstRend(ByVal SetSt As String, ByRef Rstart As String, ByRef Rend As String)
        Dim PT As Integer = 0
        Dim AS1 As String = ""
        Dim AS2 As String = ""
        Rstart = ""
        Rend = ""
        PT = InStr(SetSt, "D-DELAY")
        If PT > 0 Then
            ' The 21-character window is expected to end on the CR of a fixed-width line. For
            ' "D-DELAY 0 12.5" padded to 20 characters and then CR, the spaces are at 8 and 10, so
            ' Rstart is positions 11 to 20 trimmed, giving "12.5".
            AS1 = Mid(SetSt, PT, 21)
            If Microsoft.VisualBasic.Right(AS1, 1) <> Chr(13) Then
                Rstart = ""
            End If
            PT = InStr(AS1, " ")
            If PT > 0 And PT < 20 Then
                PT = InStr(PT + 1, AS1, " ")
                If PT > 0 And PT < 20 Then
                    Rstart = Trim(Mid(AS1, PT + 1, (20 - PT)))
                End If
            End If
        End If

        PT = InStr(SetSt, "RANGE")
        If PT > 0 Then
            AS1 = Mid(SetSt, PT, 21)
            If Microsoft.VisualBasic.Right(AS1, 1) <> Chr(13) Then
                Rstart = ""
            End If
            PT = InStr(AS1, " ")
            If PT > 0 And PT < 20 Then
                PT = InStr(PT + 1, AS1, " ")
                If PT > 0 And PT < 20 Then
                    AS2 = Mid(AS1, PT + 1, (20 - PT))
                End If
            End If
        End If
        ' With "RANGE 0 100.0" padded the same way, AS2 reads as 100 and Rend becomes "112.5mm";
        ' Str adds a leading space that Trim removes. Without two spaces in the RANGE window, or
        ' without a RANGE field, Rend stays empty.
        If AS2 <> "" Then
            Rend = Trim(Str(Val(Rstart) + Val(AS2))) & "mm"
        End If
    End Sub
    ''' <summary>
    ''' Draws EH as a line graph on a white 320 by 240 canvas and shows it in PictureBox1.
    ''' </summary>
    Public Sub WaveDisp35(ByVal EH() As Integer)
        Dim bmp As Object = New Bitmap(320, 240)
        Dim g As System.Drawing.Graphics = Graphics.FromImage(bmp)
        Dim ER As System.Drawing.Pen
        ER = New System.Drawing.Pen(System.Drawing.Color.Black, 1)

        Dim EHB As Integer = UBound(EH)
        Dim GLFT As Integer = 10
        Dim GRIT As Integer = GLFT + 220
        Dim GTOP As Integer = 15
        Dim GBOT As Integer = GTOP + 202
        Dim EHL As Integer = 0
        Dim EHR As Integer = 0
        Dim EHt As Integer = 0
        Dim EHbt As Integer = 0
        g.Clear(Color.White)
        g.SetClip(New Rectangle(GLFT, GTOP, GRIT, GBOT))
        ER.DashStyle = Drawing2D.DashStyle.Solid
        ' With fewer than two values (UBound below 1), no segment is drawn.
        For EB As Short = 1 To EHB
            ' GRIT - GLFT is 220, so each step is one pixel wide: segment EB runs from x = 9 + EB
            ' to x = 10 + EB.
            EHL = GLFT + (EB - 1) * (220 / (GRIT - GLFT))
            EHR = GLFT + EB * (220 / (GRIT - GLFT))
            ' The height scale is 202 / 100 = 2.02 pixels per unit of EH / 2, so a value of 0 sits
            ' at y = 217, 100 at y = 116 and 200 at the top line y = 15.
            EHt = GBOT - ((EH(EB - 1) / 2) * (((GBOT - GTOP) / 100)))
            EHbt = GBOT - ((EH(EB)) / 2 * (((GBOT - GTOP) / 100)))
            g.DrawLine(ER, EHL, EHt, EHR, EHbt)
        Next
        g.SetClip(New Rectangle(0, 0, 220, 240))
        g.DrawLine(Pens.Blue, 0, 0, 220, 240)

        PictureBox1.Image = bmp
    End Sub
End Class
