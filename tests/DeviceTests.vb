''' <summary>
''' What talks to the flaw detector, against the device stand-in on a pty pair.
''' </summary>
Public Class DeviceTests
    ''' <summary>
    ''' Answers InputBx with a record list and a table name (Nothing: Cancel).
    ''' </summary>
    Private Sub AnswerInput(ByVal List As String, Optional ByVal Tn As String = "")
        ' AnswerInput only arms a timer, so each call must come before the click that opens
        ' InputBx; otherwise the click blocks in ShowDialog and nothing answers it.
        WhenShown("InputBx", Sub(I)
                                 Dim B As InputBx = I
                                 If List Is Nothing Then
                                     ' A Nothing list means Cancel, pressed through Button2.
                                     B.Button2.PerformClick()
                                     Exit Sub
                                 End If
                                 B.TextBox1.Text = List
                                 ' An empty Tn leaves TextBox2 as the dialog filled it.
                                 If Tn <> "" Then B.TextBox2.Text = Tn
                                 B.Button1.PerformClick()
                             End Sub)
    End Sub

    <Fact>
    Sub DownloadsTheListedRecordsIntoTheWorkTable()
        NewDatabase()
        Using D As New Device
            For n As Integer = 1 To 4
                D.Add(n)
            Next
            Dim F As DB = OpenDB()
            ' The list "1,3-4" should give records 1, 3 and 4 of the four on the device, in that
            ' order.
            AnswerInput("1,3-4")
            F.Button10.PerformClick()
            Assert.Equal(3, F.DataGridView1.RowCount)
            Assert.Equal({"001", "003", "004"}, Enumerable.Range(0, 3).Select(Function(r) F.DataGridView1("FileNo", r).Value))
            ' Row 2 is record 4, so its settings carry D-DELAY 4 and RANGE 100, as Device.Add
            ' wrote them.
            Assert.Equal(Settings(4, 100), F.DataGridView1("Settings", 2).Value)
            Assert.Equal(Screen(4), F.DataGridView1("EL", 2).Value)
            Assert.Equal(2, F.DataGridView1.CurrentCell.RowIndex)
            Assert.True(F.Button10.Enabled)
            Assert.False(F.Button4.Enabled)
            F.Button1.PerformClick()
            ' Button1 should show the current row's screen; record 4's image holds 4 in the red
            ' part of its top-left pixel.
            Assert.Equal(4, CType(F.PictureBox1.Image, Bitmap).GetPixel(0, 0).R)
            F.Close()
        End Using
    End Sub

    <Fact>
    Sub DownloadsIntoANewTableSkippingBitmapRecordsAndNumbersAboveTheHighest()
        NewDatabase()
        Using D As New Device
            ' Record 2 gets a screen but no settings file, which makes it a bitmap record that the
            ' download should skip.
            D.Add(2, False)
            D.Add(3)
            D.Add(4)
            Dim F As DB = OpenDB()
            ' With the highest record at 4, the range 2-9 leaves 3 and 4 once record 2 is skipped.
            AnswerInput("2-9", "Site3")
            F.Button10.PerformClick()
            Assert.Equal("Site3", MyTBL)
            Assert.Contains("Site3", F.Text)
            Assert.Contains("MyTBL=Site3", File.ReadAllText(DataFolder() & "Condition.txt"))
            Assert.Equal({"003", "004"}, Enumerable.Range(0, F.DataGridView1.RowCount).Select(Function(r) F.DataGridView1("FileNo", r).Value))
            Dim Seen As New List(Of String)
            ' BoltTBL already exists because NewDatabase made it, so the name check should show
            ' one message and leave the Site3 grid at two rows.
            AnswerInput("3", "BoltTBL")
            AnswerMessage(DialogResult.OK, Seen)
            F.Button10.PerformClick()
            Assert.Equal({"テーブル名チェック結果"}, Seen)
            Assert.Equal(2, F.DataGridView1.RowCount)
            Assert.True(F.Button10.Enabled)
            F.Close()
        End Using
    End Sub

    <Fact>
    Sub CancelOrAnEmptyListChangesNothing()
        NewDatabase()
        Using D As New Device
            D.Add(1)
            Dim F As DB = OpenDB()
            ' The first click cancels and the second sends an empty list; neither may add rows.
            AnswerInput(Nothing)
            F.Button10.PerformClick()
            AnswerInput("")
            F.Button10.PerformClick()
            Assert.Equal(0, F.DataGridView1.RowCount)
            Assert.True(F.Button10.Enabled)
            F.Close()
        End Using
    End Sub

    <Fact>
    Sub ADeviceWithNoRecordsGivesTheButtonsBack()
        NewDatabase()
        Using D As New Device
            Dim F As DB = OpenDB()
            AnswerInput("1")
            F.Button10.PerformClick()
            Assert.True(F.Button10.Enabled)
            Assert.True(F.Button3.Enabled)
            Assert.False(F.Button4.Enabled)
            F.Close()
        End Using
    End Sub

    <Fact>
    Sub AbortEndsAWaitOnASilentDevice()
        NewDatabase()
        Using D As New Device(Answering:=False)
            Dim F As DB = OpenDB()
            ' The DB form is already visible, so the first tick presses Button4 while the click
            ' below is still waiting.
            WhenShown("DB", Sub(G) CType(G, DB).Button4.PerformClick())
            F.Button10.PerformClick()
            Assert.True(RS_Stop)
            Assert.True(F.Button10.Enabled)
            Assert.False(F.Button4.Enabled)
            ' Opening the device end directly lets the test count what WriteDataset sends.
            Using Dev As New IO.Ports.SerialPort(SetPort & "-dev")
                Dev.Open()
                ' Drops bytes left over from the aborted download, so only the write below is
                ' counted.
                Dev.DiscardInBuffer()
                WhenShown("DB", Sub(G) RS_Stop = True)
                ' WriteDataset returns 0 when RS_Stop ends its wait.
                Assert.Equal(0, F.WriteDataset(7, {1, 2, 3}, SetPort, Bps))
                Threading.Thread.Sleep(300)
                Assert.Equal(1, Dev.BytesToRead)
            End Using
            F.Close()
        End Using
    End Sub

    <Fact>
    Sub APortThatCannotBeOpenedShowsTheMessage()
        NewDatabase()
        ' No port exists at this path, so opening it fails and one message should appear.
        SetPort = "/nonexistent/usm35"
        Dim F As DB = OpenDB()
        Dim Seen As New List(Of String)
        AnswerMessage(DialogResult.OK, Seen)
        F.Button10.PerformClick()
        Assert.Single(Seen)
        Assert.True(F.Button10.Enabled)
        F.Close()
    End Sub

    <Fact>
    Sub WriteDatasetSendsARecordToTheDevice()
        Using D As New Device
            Dim F As New DB
            Assert.Equal(-1, F.WriteDataset(7, Screen(7), SetPort, Bps))
            Threading.Thread.Sleep(1000)
            Assert.Equal(Screen(7), File.ReadAllBytes(Path.Combine(D.Records, "7.dat")))
            ' Record number 0 returns 0 and no file is written.
            Assert.Equal(0, F.WriteDataset(0, Screen(7), SetPort, Bps))
            Assert.False(File.Exists(Path.Combine(D.Records, "0.dat")))
        End Using
    End Sub

    <Fact>
    Sub GetDateTimeReadsTheDevicesClock()
        Using D As New Device
            Dim F As New DB
            Dim MyDate As String = ""
            Dim MyTime As String = ""
            ' For the USM35X DAC model, the date must parse as dd.MM.yyyy in the current year.
            F.GetDateTime("USM35X DAC", "V 03.04.01", MyDate, MyTime)
            Assert.Equal(Now.Year, Date.ParseExact(MyDate, "dd.MM.yyyy", Nothing).Year)
            Assert.Matches("^\d\d:\d\d:\d\d$", MyTime)
            F.GetDateTime("USM25 J", "V 03.04.01", MyDate, MyTime)
            Assert.Matches("^\d\d:\d\d:\d\d$", MyTime)
        End Using
    End Sub
End Class
