<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a new data folder with the standard table, records in a table, and
''' answers to the dialogs and messages that the program shows, given from a timer as a user would.
''' </summary>
Module Ui
    ''' <summary>
    ''' Empties the data folder and makes BoltDOC35.mdb with BoltTBL, as the start does.
    ''' </summary>
    Sub NewDatabase()
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            F.Close()
        Next
        If Directory.Exists(DataFolder()) Then Directory.Delete(DataFolder(), True)
        Directory.CreateDirectory(DataFolder())
        MyTBL = "BoltTBL"
        RS_Stop = False
        Assert.Equal(-1, TableList.MakeNewTBL("BoltTBL"))
    End Sub

    ''' <summary>
    ''' Adds records 1..N to table Tn through the data adapter, as AddRecord does: FileNo "001"...,
    ''' settings with D-DELAY n and RANGE 100, and a 320 x 240 screen image, which record NoScreen lacks.
    ''' </summary>
    Sub AddRecords(ByVal Tn As String, ByVal N As Integer, Optional ByVal NoScreen As Integer = 0)
        Dim Cn As New OleDbConnection
        Cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & DataFolder() & "BoltDOC35.mdb"
        Dim Da As New OleDbDataAdapter("SELECT * FROM [" & Tn & "]", Cn)
        Dim Ds As New DataSet
        Dim Cb As New OleDbCommandBuilder
        Da.Fill(Ds, "t")
        Dim Tb As DataTable = Ds.Tables("t")
        For i As Integer = 1 To N
            Dim Dr As DataRow = Tb.NewRow()
            Dr("DatNo") = Tb.Rows.Count + 1
            Dr("FileNo") = Format(i, "000")
            Dr("Settings") = Settings(i, 100)
            If i <> NoScreen Then Dr("EL") = Screen(i)
            Tb.Rows.Add(Dr)
        Next
        Cb.DataAdapter = Da
        Da.Update(Ds, "t")
    End Sub

    ''' <summary>
    ''' Settings text as the device gives it: lines of 20 characters and CR.
    ''' </summary>
    Function Settings(ByVal Delay As Integer, ByVal Range As Integer) As String
        Return "GAIN       40.0 dB  " & vbCr & "D-DELAY    " & Format(Delay, "0.0").PadRight(9) & vbCr & _
            "RANGE     " & Format(Range, "0.0").PadRight(10) & vbCr
    End Function

    ''' <summary>
    ''' A 320 x 240 BMP whose top-left pixel holds N in its red part.
    ''' </summary>
    Function Screen(ByVal N As Integer) As Byte()
        Using B As New Bitmap(320, 240), Ms As New MemoryStream
            B.SetPixel(0, 0, Color.FromArgb(N, 0, 0))
            B.Save(Ms, Imaging.ImageFormat.Bmp)
            Return Ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Runs Act on the newest open form of type TypeName as soon as it is shown (a dialog or a message box,
    ''' by its type's name), from a timer, while the test waits in ShowDialog or MsgBox.
    ''' </summary>
    Sub WhenShown(ByVal TypeName As String, ByVal Act As Action(Of Form))
        Dim T As New Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms.Cast(Of Form).Reverse()
                                   If F.GetType().Name = TypeName And F.Visible Then
                                       T.Stop()
                                       Act(F)
                                       Exit For
                                   End If
                               Next
                           End Sub
        T.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box with Result and keeps its caption in Seen.
    ''' </summary>
    Sub AnswerMessage(ByVal Result As DialogResult, ByVal Seen As List(Of String))
        WhenShown("MessageBoxForm", Sub(F)
                                        Seen.Add(F.Text)
                                        F.DialogResult = Result
                                    End Sub)
    End Sub

    ''' <summary>
    ''' Opens the screen DB as the start does.
    ''' </summary>
    Function OpenDB() As DB
        Dim F As New DB
        F.Show()
        Application.DoEvents()
        Return F
    End Function
End Module

''' <summary>
''' A socat pty pair in a folder of its own, the program's end set as SetPort, and on the other end,
''' when Answering, the device stand-in on the records folder Records.
''' </summary>
Class Device
    Implements IDisposable
    Public ReadOnly Records As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Procs As New List(Of Process)

    Sub New(Optional ByVal Answering As Boolean = True)
        Directory.CreateDirectory(Records)
        Procs.Add(Process.Start("socat", "pty,raw,echo=0,link=" & Records & "/usm35 pty,raw,echo=0,link=" & Records & "/usm35-dev"))
        Do Until File.Exists(Records & "/usm35-dev")
            Threading.Thread.Sleep(50)
        Loop
        SetPort = Records & "/usm35"
        Records = Records & "/rec"
        Directory.CreateDirectory(Records)
        If Answering Then
            Procs.Add(Process.Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Usm35.exe") & " " & SetPort & "-dev " & Records))
            Threading.Thread.Sleep(1000)
        End If
    End Sub

    ''' <summary>
    ''' Puts record N on the device: its screen and, for a waveform record, its settings.
    ''' </summary>
    Sub Add(ByVal N As Integer, Optional ByVal Waveform As Boolean = True)
        File.WriteAllBytes(Path.Combine(Records, N & ".bmp"), Screen(N))
        If Waveform Then File.WriteAllText(Path.Combine(Records, N & ".txt"), Settings(N, 100).Replace(vbCr, vbLf))
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        For Each P As Process In Procs
            P.Kill()
        Next
    End Sub
End Class
