''' <summary>
''' The start and what the database screen does without a device: opening, records, tables,
''' the stored screen, the partial-waveform cell, the waveform drawing and help.
''' </summary>
Public Class DBTests
    <Fact>
    Sub StartMakesTheDatabaseAndOpensTheSavedWorkTable()
        NewDatabase()
        Directory.Delete(DataFolder(), True)
        Dim Title As String = ""
        WhenShown("DB", Sub(F)
                            Title = F.Text
                            F.Close()
                        End Sub)
        FDMain.Main()
        Assert.Contains("BoltTBL", Title)
        Assert.True(File.Exists(DataFolder() & "BoltDOC35.mdb"))
        Assert.EndsWith("\FlawDOCHelp.chm", HelpFile)

        TableList.MakeNewTBL("Site1")
        AddRecords("Site1", 2)
        MyTBL = "Site1"
        WriteCondition()
        ' MyTBL is blanked so that the title can only show Site1 if Main reads it back from
        ' Condition.txt.
        MyTBL = ""
        WhenShown("DB", Sub(F)
                            Title = F.Text & " " & CType(F, DB).DataGridView1.RowCount
                            F.Close()
                        End Sub)
        FDMain.Main()
        ' The title ends with the table name followed by the row count, so "Site1 2" shows both
        ' the table that was read back and its two records.
        Assert.EndsWith("Site1 2", Title)
    End Sub

    <Fact>
    Sub OpensOnTheNewestRecord()
        NewDatabase()
        AddRecords("BoltTBL", 3)
        Dim F As DB = OpenDB()
        Assert.Equal(3, F.DataGridView1.RowCount)
        ' Row index 2 is the third and last row, so the form opens on the newest record.
        Assert.Equal(2, F.DataGridView1.CurrentCell.RowIndex)
        Assert.False(F.DataGridView1.Columns("EL").Visible)
        F.Close()
    End Sub

    <Fact>
    Sub ATableThatCannotBeOpenedGoesBackToBoltTBL()
        NewDatabase()
        ' Opening a table that does not exist must show exactly one message, leave the form
        ' hidden, and both reset and save the work table as BoltTBL.
        MyTBL = "NoSuch"
        Dim Seen As New List(Of String)
        AnswerMessage(DialogResult.OK, Seen)
        Dim F As DB = OpenDB()
        Assert.Single(Seen)
        Assert.False(F.Visible)
        Assert.Equal("BoltTBL", MyTBL)
        Assert.Contains("MyTBL=BoltTBL", File.ReadAllText(DataFolder() & "Condition.txt"))
    End Sub

    <Fact>
    Sub DeletesTheCurrentRecord()
        NewDatabase()
        AddRecords("BoltTBL", 3)
        Dim F As DB = OpenDB()
        F.Button3.PerformClick()
        F.Close()
        F = OpenDB()
        Assert.Equal(2, F.DataGridView1.RowCount)
        ' After the first form deletes its current row and a fresh form is opened, two rows remain
        ' and the second still has "002", so the removed record was the third, newest one.
        Assert.Equal("002", F.DataGridView1("FileNo", 1).Value)
        F.Close()
    End Sub

    <Fact>
    Sub ChangesTheWorkTable()
        NewDatabase()
        TableList.MakeNewTBL("Site1")
        AddRecords("Site1", 1)
        Dim F As DB = OpenDB()
        WhenShown("TableList", Sub(T)
                                   Dim L As TableList = T
                                   L.ListBox1.SelectedItem = "Site1"
                                   L.Button1.PerformClick()
                               End Sub)
        F.Button5.PerformClick()
        Assert.Contains("Site1", F.Text)
        Assert.Equal(1, F.DataGridView1.RowCount)
        Assert.Contains("MyTBL=Site1", File.ReadAllText(DataFolder() & "Condition.txt"))
        F.Close()
    End Sub

    <Fact>
    Sub CreatesATableAndRefusesAnExistingName()
        NewDatabase()
        Dim F As DB = OpenDB()
        Dim Seen As New List(Of String)
        WhenShown("TableList", Sub(T)
                                   Dim L As TableList = T
                                   ' The first click uses an existing name and is refused, so the
                                   ' name check message is the only one seen. The second click
                                   ' creates Site2, which becomes the empty, saved work table.
                                   L.TextBox1.Text = "BoltTBL"
                                   AnswerMessage(DialogResult.OK, Seen)
                                   L.Button1.PerformClick()
                                   L.TextBox1.Text = "Site2"
                                   L.Button1.PerformClick()
                               End Sub)
        F.Button6.PerformClick()
        Assert.Equal({"テーブル名チェック結果"}, Seen)
        Assert.Contains("Site2", F.Text)
        Assert.Equal(0, F.DataGridView1.RowCount)
        Assert.Contains("MyTBL=Site2", File.ReadAllText(DataFolder() & "Condition.txt"))
        F.Close()
    End Sub

    <Fact>
    Sub DeletesATableButNotTheWorkOrStandardTable()
        NewDatabase()
        TableList.MakeNewTBL("Site1")
        TableList.MakeNewTBL("Site2")
        MyTBL = "Site2"
        Dim F As DB = OpenDB()
        Dim Offered As New List(Of String)
        Dim Seen As New List(Of String)
        WhenShown("TableList", Sub(T)
                                   Dim L As TableList = T
                                   Offered.AddRange(L.ListBox1.Items.Cast(Of String))
                                   L.ListBox1.SelectedItem = "Site1"
                                   AnswerMessage(DialogResult.Yes, Seen)
                                   L.Button1.PerformClick()
                               End Sub)
        F.Button7.PerformClick()
        ' With Site2 as the work table, only Site1 is offered, because Site2 and BoltTBL are both
        ' excluded.
        Assert.Equal({"Site1"}, Offered)
        Assert.Equal({"テーブルの削除"}, Seen)
        F.Close()
        ' Site1 has just been dropped, so opening it must fall back to BoltTBL, which proves the
        ' table is gone.
        MyTBL = "Site1"
        AnswerMessage(DialogResult.OK, Seen)
        OpenDB()
        Assert.Equal("BoltTBL", MyTBL)
    End Sub

    <Fact>
    Sub ShowsTheStoredScreenAndThePartialWaveformCell()
        NewDatabase()
        AddRecords("BoltTBL", 3, NoScreen:=2)
        Dim F As DB = OpenDB()
        F.Button1.PerformClick()
        Dim B As Bitmap = F.PictureBox1.Image
        ' The stored screen of the first current record is 320 × 240, and Button13 cuts it to the
        ' 230 × 240 waveform cell.
        Assert.Equal(New Size(320, 240), B.Size)
        Assert.Equal(3, B.GetPixel(0, 0).R)
        F.Button13.PerformClick()
        B = F.PictureBox1.Image
        Assert.Equal(New Size(230, 240), B.Size)
        Assert.Equal(3, B.GetPixel(5, 20).R)
        ' The second record was added without a screen, so both buttons must leave no image, even
        ' when an old image is still shown.
        F.DataGridView1.CurrentCell = F.DataGridView1(0, 1)
        F.Button1.PerformClick()
        Assert.Null(F.PictureBox1.Image)
        F.PictureBox1.Image = B
        F.Button13.PerformClick()
        Assert.Null(F.PictureBox1.Image)
        F.Close()
    End Sub

    <Fact>
    Sub DrawsASampleArrayAsAWaveform()
        Dim F As DB = OpenDB()
        ' The array has 101 samples, index 0 to 100, all set to 100. The test checks one pixel
        ' drawn black and one pixel left white at x = 50.
        Dim EH(100) As Integer
        For i As Integer = 0 To 100
            EH(i) = 100
        Next
        F.WaveDisp35(EH)
        Dim B As Bitmap = F.PictureBox1.Image
        Assert.Equal(Color.Black.ToArgb(), B.GetPixel(50, 116).ToArgb())
        Assert.Equal(Color.White.ToArgb(), B.GetPixel(50, 60).ToArgb())
        F.Close()
    End Sub

    <Fact>
    Sub HelpOpensTheHelpFileAtTheScreensKeyword()
        NewDatabase()
        ' The path is kept as given, mixed separators included, as the help namespace.
        HelpFile = "/opt/BoltDoc35\FlawDOCHelp.chm"
        Dim F As DB = OpenDB()
        Assert.Equal(HelpFile, F.HelpProvider1.HelpNamespace)
        Assert.Equal("データベース処理画面", F.HelpProvider1.GetHelpKeyword(F))
        Assert.Equal(HelpNavigator.KeywordIndex, F.HelpProvider1.GetHelpNavigator(F))
        Assert.True(F.HelpProvider1.GetShowHelp(F))
        F.Close()
    End Sub

    <Fact>
    Sub RcvCheckTakesNumbersAndRangesWithinTheDevicesRecords()
        Dim F As New DB
        Dim N As Integer
        Dim R(0) As Integer
        ' Numbers and ranges are expanded in order, so "1,3,5-8" gives six entries. 0 and 300 lie
        ' outside 1 to 283 and are dropped, and 280-290 is cut at 283.
        F.RcvCheck("1,3,5-8", N, R, 283)
        Assert.Equal({1, 3, 5, 6, 7, 8}, R)
        Assert.Equal(6, N)
        F.RcvCheck("0,300,5", N, R, 283)
        Assert.Equal({5}, R.Take(N))
        F.RcvCheck("280-290", N, R, 283)
        Assert.Equal({280, 281, 282, 283}, R.Take(N))
        ' A range whose start is above its end gives no numbers at all.
        F.RcvCheck("8-5", N, R, 283)
        Assert.Equal(0, N)
    End Sub

    <Fact>
    Sub GetRstRendAddsTheDelayToTheRangeEnd()
        Dim F As New DB
        Dim Rstart As String = ""
        Dim Rend As String = ""
        ' The range start is 10.0 and the range end is 100 + 10 = 110mm. With P-DELAY in place of
        ' D-DELAY, the start is empty and the end stays at 100mm.
        F.GetRstRend(Settings(10, 100), Rstart, Rend)
        Assert.Equal("10.0", Rstart)
        Assert.Equal("110mm", Rend)
        F.GetRstRend(Settings(10, 100).Replace("D-DELAY", "P-DELAY"), Rstart, Rend)
        Assert.Equal("", Rstart)
        Assert.Equal("100mm", Rend)
    End Sub
End Class
