''' <summary>
''' Holds the state that the forms and modules share and starts the program. Main first reads the
''' saved work table and port settings from Condition.txt, then makes the data folder, creates the
''' database with the standard table BoltTBL when the database file is absent, points HelpFile at
''' the help file beside the program, and runs the DB form. WriteCondition saves those same three
''' settings back whenever the work table changes.
''' </summary>
Module FDMain
    ' 画面やモジュールの間で共有する値
    Public MyTBL As String = "BoltTBL"
    Public HelpFile As String = ""
    Public RS_Stop As Boolean = False
    Public ModeSelect As Integer = 0
    Public ID As String = ""
    Public SetPort As String = "COM1"
    Public Bps As Integer = 9600
    Public INMD As String = ""
    Public InputBXtext As String = ""
    Public InputBXTblN As String = ""
    Public Hyoujityuu As Boolean = False
    Public SetStr As String = ""
    Public TbNList() As String
    Public LcdBmp() As Byte
    Public Lcd As Boolean = False
    Public bmp As Object

    ''' <summary>
    ''' データフォルダ (MyDocuments\Gallazo\USM35\)。BoltDOC35.mdb と Condition.txt を置く。
    ''' </summary>
    Public Function DataFolder() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Gallazo\USM35\"
    End Function

    ''' <summary>
    ''' Condition.txt の MyTBL=, SetPort=, Bps= を読む。ファイルや行が無いときは既定値のまま。
    ''' </summary>
    Public Sub ReadCondition()
        Dim Fn As String = DataFolder() & "Condition.txt"
        If Not File.Exists(Fn) Then Exit Sub
        For Each Ln As String In File.ReadAllLines(Fn)
            Dim Eq As Integer = InStr(Ln, "=")
            ' InStr gives 0 when the line has no "=" and 1 when "=" comes first, so both cases are
            ' skipped because they have no key; "Bps=19200" gives Eq = 4 and the key "Bps".
            If Eq < 2 Then Continue For
            Select Case Trim(Left(Ln, Eq - 1))
                Case "MyTBL"
                    MyTBL = Trim(Mid(Ln, Eq + 1))
                Case "SetPort"
                    SetPort = Trim(Mid(Ln, Eq + 1))
                Case "Bps"
                    ' Val reads only the leading number, so "19200 baud" gives 19200, and a value
                    ' with no number gives 0.
                    Bps = Val(Mid(Ln, Eq + 1))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' 作業テーブル名と通信設定を Condition.txt に保存する。
    ''' </summary>
    Public Sub WriteCondition()
        ' The whole file is rewritten with just these three lines. Str puts a leading space before
        ' a positive number, and Trim removes it.
        File.WriteAllLines(DataFolder() & "Condition.txt", New String() _
            {"MyTBL=" & MyTBL, "SetPort=" & SetPort, "Bps=" & Trim(Str(Bps))})
    End Sub

    <STAThread()> _
    Public Sub Main()
        Call ReadCondition()
        ' The folder must exist before the database inside it is checked for or its first table is
        ' made.
        Directory.CreateDirectory(DataFolder())
        If Not File.Exists(DataFolder() & "BoltDOC35.mdb") Then
            TableList.MakeNewTBL("BoltTBL")
        End If
        HelpFile = Application.StartupPath & "\FlawDOCHelp.chm"
        Application.EnableVisualStyles()
        Application.Run(New DB)
    End Sub
End Module
