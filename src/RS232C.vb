''' <summary>
''' 探傷器との RS232C 通信。コマンドは ESC、文字列、CR を 1 バイトずつ送り、エコーを受けてから次を送る。
''' 機器は応答の文字列と ETX CR LF を返す。どの待ちも RS_Stop (通信中断) で抜ける。
''' </summary>
Module RS232C
    ''' <summary>
    ''' 機器に "ID" を送り、機種と ROM Ver. (例 "USM35X DAC,V 03.04.01") を ID に入れる。
    ''' 応答があれば -1、なければ 0。ここで RS_Stop を戻して通信を始める。
    ''' </summary>
    Public Function GetID(ByRef ID As String, ByVal Sp As String, ByVal Bp As Integer) As Integer
        RS_Stop = False
        Dim Rcv() As Byte = Talk("ID", Sp, Bp, False)
        If Rcv Is Nothing OrElse Rcv.Length = 0 Then Return 0
        ID = Trim(System.Text.Encoding.ASCII.GetString(Rcv))
        Return -1
    End Function

    ''' <summary>
    ''' INMD に ID の機種名 (コンマの前) を入れる。
    ''' </summary>
    Public Sub CheckType(ByVal ID As String)
        INMD = Trim(Split(ID, ",")(0))
    End Sub

    ''' <summary>
    ''' コマンドを 1 つ送り、エコーと ETX CR LF を除いた応答を返す。通信できないとき、中断したときは ""。
    ''' </summary>
    Public Function RsOut11(ByVal Cmd As String) As String
        Dim Rcv() As Byte = Talk(Cmd, SetPort, Bps, False)
        If Rcv Is Nothing Then Return ""
        Return Trim(System.Text.Encoding.ASCII.GetString(Rcv))
    End Function

    ''' <summary>
    ''' "BM" で機器の画面 (Windows BMP) を受け LcdBmp に入れる。できたとき -1、できなかったとき 0 (LcdBmp は Nothing)。
    ''' </summary>
    Public Function GetBitMap(ByVal Sp As String, ByVal Bp As Integer) As Integer
        LcdBmp = Talk("BM", Sp, Bp, True)
        If LcdBmp Is Nothing Then Return 0
        Return -1
    End Function

    ''' <summary>
    ''' "PA" で選択中レコードの設定値 (20 文字と CR の行) を SetSt に入れる。できたとき -1、できなかったとき 0 (SetSt は "")。
    ''' </summary>
    Public Function GetParameter2(ByRef SetSt As String) As Integer
        Dim Ans As String = RsOut11("PA")
        SetSt = ""
        If Ans = "" Or Ans = "?" Or Ans = "ERR" Then Return 0
        SetSt = Ans
        Return -1
    End Function

    ''' <summary>
    ''' Sp を開いてコマンドを送り、応答を受ける。Bitmap が True のときは BMP ヘッダのファイルサイズ分を
    ''' バイトのまま受ける (画像中の ETX CR LF で止まらないように)。通信できないとき、中断したとき、
    ''' BMP でない応答のときは Nothing。
    ''' </summary>
    Private Function Talk(ByVal Cmd As String, ByVal Sp As String, ByVal Bp As Integer, ByVal Bitmap As Boolean) As Byte()
        Dim CmdL As String = Chr(27) & Cmd & vbCr
        Dim Rcv As New List(Of Byte)
        Try
            Using P As IO.Ports.SerialPort = My.Computer.Ports.OpenSerialPort _
                    (Sp, Bp, IO.Ports.Parity.None, 8, IO.Ports.StopBits.Two)
                With P
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .DtrEnable = True
                    .RtsEnable = True
                    .Handshake = IO.Ports.Handshake.None
                    .WriteTimeout = 500
                End With
                For jh As Integer = 1 To Len(CmdL)
                    P.Write(Mid(CmdL, jh, 1))
                    If ReadBytes(P, Rcv, 1) Then Return Nothing
                    Rcv.Clear()
                Next
                If Bitmap Then
                    If ReadBytes(P, Rcv, 2) Then Return Nothing
                    If Rcv(0) <> Asc("B") Or Rcv(1) <> Asc("M") Then Return Nothing
                    If ReadBytes(P, Rcv, 6) OrElse ReadBytes(P, Rcv, BitConverter.ToInt32(Rcv.ToArray(), 2) + 3) Then Return Nothing
                Else
                    Do
                        If ReadBytes(P, Rcv, Rcv.Count + 1) Then Return Nothing
                    Loop Until Rcv.Count >= 3 AndAlso Rcv(Rcv.Count - 3) = 3 AndAlso Rcv(Rcv.Count - 2) = 13 AndAlso Rcv(Rcv.Count - 1) = 10
                End If
                Rcv.RemoveRange(Rcv.Count - 3, 3)
                Return Rcv.ToArray()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message & Chr(13) & "機器とのRS232C通信が不能です。設定を確認して下さい！")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rcv が N バイトになるまで受ける。RS_Stop が立ったときは True を返す。
    ''' </summary>
    Private Function ReadBytes(ByVal P As IO.Ports.SerialPort, ByVal Rcv As List(Of Byte), ByVal N As Integer) As Boolean
        Do While Rcv.Count < N
            If RS_Stop Then Return True
            Application.DoEvents()
            If P.BytesToRead > 0 Then
                Dim Buf(Math.Min(P.BytesToRead, N - Rcv.Count) - 1) As Byte
                ReDim Preserve Buf(P.Read(Buf, 0, Buf.Length) - 1)
                Rcv.AddRange(Buf)
            End If
        Loop
        Return False
    End Function
End Module
