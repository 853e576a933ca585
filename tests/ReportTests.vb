''' <summary>
''' The two Excel reports, read from the sheet that the Excel stand-in prints when it is shown.
''' </summary>
Public Class ReportTests
    ''' <summary>
    ''' Clicks B on a screen over N records, of which record NoScreen has no screen image, and returns the printed sheet, a line a cell, picture or break.
    ''' </summary>
    Private Function Report(ByVal N As Integer, ByVal B As Func(Of DB, Button), Optional ByVal NoScreen As Integer = 0) As List(Of String)
        NewDatabase()
        AddRecords("BoltTBL", N, NoScreen)
        Dim F As DB = OpenDB()
        Dim Out As New StringWriter
        Dim Std As TextWriter = Console.Out
        Console.SetOut(Out)
        Try
            B(F).PerformClick()
        Finally
            ' Restoring the console in Finally keeps a failed click from swallowing later test
            ' output.
            Console.SetOut(Std)
            F.Close()
        End Try
        ' Each kept line is one tab-separated record: a cell, a picture or a break.
        Return Out.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
    End Function

    <Fact>
    Sub Report4x5PutsTwentyHalfSizeScreensOnEachPage()
        Dim Sheet As List(Of String) = Report(23, Function(F) F.Button11)
        ' 23 records at 20 a page make two pages, and each page header sits 58 rows below the
        ' last.
        Assert.Contains("cell" & vbTab & "D1" & vbTab & "Page 1/2", Sheet)
        Assert.Contains("cell" & vbTab & "D59" & vbTab & "Page 2/2", Sheet)
        Assert.Contains("cell" & vbTab & "B59" & vbTab & "超音波測定波形記録一覧", Sheet)
        Assert.Contains("cell" & vbTab & "A5" & vbTab & "#001", Sheet)
        ' Record 23 is the third on page 2, so it lands in column C at row 5 + 58 = 63.
        Assert.Contains("cell" & vbTab & "C63" & vbTab & "#023", Sheet)
        Dim Pics As List(Of String) = Sheet.FindAll(Function(L) L.StartsWith("picture"))
        Assert.Equal(23, Pics.Count)
        Assert.Equal("picture" & vbTab & "A6" & vbTab & "120" & vbTab & "90", Pics(0))
        ' The 20th picture ends page 1 at D50, because picture rows step by 11: 6, 17, 28, 39, 50.
        Assert.Equal("picture" & vbTab & "D50", Pics(19).Substring(0, 11))
        Assert.Equal("picture" & vbTab & "A64", Pics(20).Substring(0, 11))
        Assert.Equal({"break" & vbTab & "59:59"}, Sheet.FindAll(Function(L) L.StartsWith("break")))
    End Sub

    <Fact>
    Sub Report4x5LeavesThePlaceOfARecordWithNoScreenEmpty()
        Dim Sheet As List(Of String) = Report(3, Function(F) F.Button11, 2)
        Assert.Contains("cell" & vbTab & "B5" & vbTab & "#002", Sheet)
        ' The missing screen leaves B6 without a picture while its label stays.
        Assert.Equal({"A6", "C6"}, Sheet.FindAll(Function(L) L.StartsWith("picture")).Select(Function(L) L.Split(vbTab)(1)))
    End Sub

    <Fact>
    Sub Report3x5PutsFifteenPartialWaveformCellsOnEachPage()
        Dim Sheet As List(Of String) = Report(17, Function(F) F.Button2)
        ' Pages here are 60 rows apart, so page 2's header is at D61.
        Assert.Contains("cell" & vbTab & "D61" & vbTab & "Page 2/2", Sheet)
        Assert.Contains("cell" & vbTab & "C1" & vbTab & "超音波測定波形記録一覧", Sheet)
        Dim Pics As List(Of String) = Sheet.FindAll(Function(L) L.StartsWith("picture"))
        Assert.Equal(17, Pics.Count)
        Assert.Equal("picture" & vbTab & "B4" & vbTab & "146.62" & vbTab & "135", Pics(0))
        ' The 15th picture fills the last place, column D at row 4 + 4 × 11 = 48.
        Assert.Equal("picture" & vbTab & "D48", Pics(14).Substring(0, 11))
        ' Record 17 is second on page 2: column C, row 4 + 60 = 64.
        Assert.Equal("picture" & vbTab & "C64", Pics(16).Substring(0, 11))
        Assert.Equal({"break" & vbTab & "60:60"}, Sheet.FindAll(Function(L) L.StartsWith("break")))
    End Sub

    <Fact>
    Sub AnEmptyTableMakesNoReport()
        ' With no records, neither button may print anything.
        Assert.Empty(Report(0, Function(F) F.Button11))
        Assert.Empty(Report(0, Function(F) F.Button2))
    End Sub
End Class
