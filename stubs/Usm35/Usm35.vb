' Stand-in for the ultrasonic flaw detector (USM35X DAC/Rebar) on the RS-232C line.
' It opens the device end of a socat pty pair and answers the commands that the program
' sends (ESC, text, CR; each byte echoed; the answer and ETX CR LF) from a folder of records:
' n.bmp (screen) and n.txt (settings) for record n; "UR n" stores what follows as n.dat.
' Usage: mono Usm35.exe PORT FOLDER [ID]   (ID default "USM35X DAC,V 03.04.01")
Module Usm35
    Private Folder As String
    Private No As Integer = 0

    Sub Main(ByVal args() As String)
        Dim P As New SerialPort(args(0), 9600, Parity.None, 8, StopBits.Two)
        Dim IDs As String = If(args.Length > 2, args(2), "USM35X DAC,V 03.04.01")
        Dim Cmd As String
        Dim B As Integer
        Folder = args(1)
        P.Open()
        Do
            If P.ReadByte() <> 27 Then Continue Do
            P.Write(New Byte() {27}, 0, 1)
            Cmd = ""
            Do
                B = P.ReadByte()
                P.Write(New Byte() {CByte(B)}, 0, 1)
                If B = 13 Then Exit Do
                Cmd &= Chr(B)
            Loop
            Dim Ans() As Byte = Answer(Cmd, IDs)
            P.Write(Ans, 0, Ans.Length)
            P.Write(New Byte() {3, 13, 10}, 0, 3)
            If Cmd.StartsWith("UR ") And Ans.Length = 0 Then Receive(P, Val(Mid(Cmd, 4)))
        Loop
    End Sub

    Private Function Answer(ByVal Cmd As String, ByVal IDs As String) As Byte()
        Dim Ans As String = "?"
        Dim Fn As String = Path.Combine(Folder, No & ".")
        Select Case True
            Case Cmd = "ID"
                Ans = IDs
            Case Cmd = "s# 0xC"
                Ans = Highest().ToString()
            Case Cmd = "s# 0x2"
                Ans = If(File.Exists(Fn & "txt"), "1", "0")
            Case Cmd.StartsWith("ND ") And Val(Mid(Cmd, 4)) > 0
                No = Val(Mid(Cmd, 4))
                Ans = ""
            Case Cmd = "RD 1", Cmd = "SL"
                Ans = If(File.Exists(Fn & "bmp"), "", "?")
            Case Cmd = "BM" And File.Exists(Fn & "bmp")
                Return File.ReadAllBytes(Fn & "bmp")
            Case Cmd = "PA" And File.Exists(Fn & "txt")
                Ans = ""
                For Each Ln As String In File.ReadAllLines(Fn & "txt")
                    Ans &= Left(Ln.PadRight(20), 20) & vbCr
                Next
            Case Cmd = "DE"
                Ans = Now.ToString("dd.MM.yyyy")
            Case Cmd = "TI"
                Ans = Now.ToString("HH:mm:ss")
            Case Cmd.StartsWith("UR ") And Val(Mid(Cmd, 4)) > 0
                Ans = ""
        End Select
        Return Text.Encoding.ASCII.GetBytes(Ans)
    End Function

    ' The highest record number in the folder.
    Private Function Highest() As Integer
        Dim N As Integer = 0
        For Each F As String In Directory.GetFiles(Folder)
            If Path.GetExtension(F) <> ".dat" Then N = Math.Max(N, Val(Path.GetFileNameWithoutExtension(F)))
        Next
        Return N
    End Function

    ' Takes the bytes that follow "UR n" until the line is quiet for 0.2 s, as n.dat.
    Private Sub Receive(ByVal P As SerialPort, ByVal N As Integer)
        Dim Dat As New List(Of Byte)
        P.ReadTimeout = 200
        Try
            Do
                Dat.Add(P.ReadByte())
            Loop
        Catch ex As TimeoutException
        End Try
        P.ReadTimeout = SerialPort.InfiniteTimeout
        File.WriteAllBytes(Path.Combine(Folder, N & ".dat"), Dat.ToArray())
    End Sub
End Module
