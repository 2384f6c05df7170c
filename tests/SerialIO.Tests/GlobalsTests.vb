''' <summary>
''' mdlGlobals, a test for each group of helpers with the error path that each one checks. The
''' module joins paths with backslashes, so these run with MONO_IOMAP=all, as the program does.
''' </summary>
Public Class GlobalsTests

    Private Shared Function NewFolder() As String
        ' A unique folder under the temp path, so that tests never share files.
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "serialio-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    <Fact>
    Public Sub TimestampsConvertToSecondsAndBack()
        Assert.True(IsTimestamp("test", "20180315@134502123"))
        Assert.False(IsTimestamp("test", "20180315-134502123"))
        Assert.False(IsTimestamp("test", "2018031@134502123"))

        Dim dblSeconds As Double
        Dim strTimestamp As String = ""
        Assert.True(ConvertTimestampToSeconds("test", "20180315@134502123", dblSeconds))
        ' The seconds count from local midnight on 1/1/2018: Jan and Feb give 59 days, plus 14
        ' days of March, makes 73 days, or 6307200 s. Then 13:45:02 adds 49502 s, giving 6356702,
        ' and the milliseconds 123 become .123.
        Assert.Equal(6356702.123, dblSeconds, 3)
        Assert.True(ConvertSecondsToTimestamp("test", dblSeconds, strTimestamp))
        Assert.Equal("20180315@134502123", strTimestamp)
        Assert.False(ConvertTimestampToSeconds("test", "2018-03-15 13:45", dblSeconds))

        ' East of UTC the count still starts at local midnight on 1/1/2018, and in summer it is
        ' an hour short of the clock.
        Dim strZone As String = Environment.GetEnvironmentVariable("TZ")
        Try
            Environment.SetEnvironmentVariable("TZ", "Europe/Berlin")
            TimeZoneInfo.ClearCachedData()
            Assert.True(ConvertTimestampToSeconds("test", "20180715@120000123", dblSeconds))
            ' 195 days to 15 July make 16848000 s, and noon adds 43200 s, giving 16891200. The
            ' expected 16887600 is 3600 s lower.
            Assert.Equal(16887600.123, dblSeconds, 3)
            Assert.True(ConvertSecondsToTimestamp("test", dblSeconds, strTimestamp))
            Assert.Equal("20180715@120000123", strTimestamp)
        Finally
            ' Restores TZ, and ClearCachedData below drops the Berlin zone, so later tests use the
            ' original local zone.
            Environment.SetEnvironmentVariable("TZ", strZone)
            TimeZoneInfo.ClearCachedData()
        End Try

        Dim dteDate As New Date(2019, 7, 4, 8, 30, 15, 250)
        Dim dteBack As Date
        Assert.True(ConvertDateToSeconds("test", dteDate, dblSeconds))
        Assert.True(ConvertSecondsToDate("test", dblSeconds, dteBack))
        Assert.Equal(dteDate, dteBack)
        strError = ""
        ' A date before 2018 has no count and fails, with the message naming the caller.
        Assert.False(ConvertDateToSeconds("test", New Date(2017, 12, 31), dblSeconds))
        Assert.StartsWith("mdlGlobals.ConvertDateToSeconds called from test", strError)

        Dim strFile As String = "[20180315@134502123] log.txt"
        Assert.True(ReplaceTimestampWithSeconds("test", strFile))
        ' The seconds are written zero-padded to ten digits before the point, with three decimals.
        Assert.Equal("[0006356702.123] log.txt", strFile)
        Assert.True(ReplaceSecondsWithTimestamp("test", strFile))
        Assert.Equal("[20180315@134502123] log.txt", strFile)
        strFile = "[no stamp] log.txt"
        Assert.False(ReplaceTimestampWithSeconds("test", strFile))
        ' On failure the name is left as it was.
        Assert.Equal("[no stamp] log.txt", strFile)
    End Sub

    <Fact>
    Public Sub SortFilesOrdersByTimestampPrefixOrElseByName()
        Dim strA As String = "[20180315@134502123] c.txt"
        Dim strB As String = "[20180316@080000000] a.txt"
        Dim strC As String = "[20180401@000000000] b.txt"
        Dim strSorted As String = ""
        ' The list is tab-separated with a trailing tab, and the result keeps that form. Ascending
        ' order here is the timestamp order A, B, C.
        Assert.True(SortFiles("test", strB & vbTab & strC & vbTab & strA & vbTab, False, strSorted))
        Assert.Equal(strA & vbTab & strB & vbTab & strC & vbTab, strSorted)
        Assert.True(SortFiles("test", strB & vbTab & strA & vbTab & strC & vbTab, True, strSorted))
        Assert.Equal(strC & vbTab & strB & vbTab & strA & vbTab, strSorted)
        ' One name without a timestamp prefix sorts the whole list by name.
        Assert.True(SortFiles("test", strB & vbTab & "notes.txt" & vbTab & strA & vbTab, False, strSorted))
        ' The expected text begins with a tab: an empty entry sorts ahead of the names.
        Assert.Equal(vbTab & strA & vbTab & strB & vbTab & "notes.txt" & vbTab, strSorted)
    End Sub

    <Fact>
    Public Sub DecryptStringReversesEncryptStringAndPassesOtherCharactersThrough()
        Dim strEncrypted As String = ""
        Dim strDecrypted As String = ""
        Assert.True(EncryptString("test", "Port 7, COM-3!", strEncrypted))
        Assert.NotEqual("Port 7, COM-3!", strEncrypted)
        ' Characters 4, 6, 7, 11 and 13 are the space, comma, space, dash and "!", which pass
        ' through unchanged; the letters and digits are changed.
        Assert.Equal(" , -!", String.Concat({4, 6, 7, 11, 13}.Select(Function(i) strEncrypted(i))))
        Assert.True(DecryptString("test", strEncrypted, strDecrypted))
        Assert.Equal("Port 7, COM-3!", strDecrypted)
        Assert.False(EncryptString("test", Nothing, strEncrypted))
        ' On failure the output is set to an empty string.
        Assert.Equal("", strEncrypted)
    End Sub

    <Fact>
    Public Sub ColorsAreFoundByNameAndForegroundsByWholeName()
        Assert.Equal(Color.Coral, ConvertTextToColor("test", "COLOR_Coral"))
        Assert.Equal(Color.DarkGoldenrod, ConvertTextToColor("test", "darkgoldenrod"))
        ' "Blue" is expected to give DodgerBlue, not Color.Blue, unlike ForegroundColor's
        ' whole-name matching below.
        Assert.Equal(Color.DodgerBlue, ConvertTextToColor("test", "Blue"))
        ' An unknown name gives Color.Empty, not an error.
        Assert.Equal(Color.Empty, ConvertTextToColor("test", "Chartreux"))
        Assert.Equal(Color.White, ForegroundColor("test", """COLOR_SeaGreen"""))
        Assert.Equal(Color.White, ForegroundColor("test", "Black"))
        Assert.Equal(Color.Black, ForegroundColor("test", "SpringGreen"))
    End Sub

    <Fact>
    Public Sub DatePathsAreBuiltAndCreatedFromADateOrATimestamp()
        Dim strPath As String = ""
        Assert.True(DatePathByDate("test", New Date(2018, 3, 5), strPath))
        ' The path is relative, with a trailing backslash: year, year and month, then the full
        ' date.
        Assert.Equal("2018\201803\20180305\", strPath)

        Dim strFolder As String = NewFolder()
        Assert.True(CreateDirectoryDatePathByTimestamp("test", strFolder & "\", "20180305@101500000"))
        Assert.True(IO.Directory.Exists(IO.Path.Combine(strFolder, "2018", "201803", "20180305")))
        ' A timestamp without "@" is refused, and no folder is created for it.
        Assert.False(CreateDirectoryDatePathByTimestamp("test", strFolder & "\", "20190305 101500000"))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(strFolder, "2019")))
    End Sub

    <Fact>
    Public Sub FileHelpersCopyMoveReadMeasureAndDelete()
        Dim strFolder As String = NewFolder()
        Dim strFirst As String = strFolder & "\first.txt"
        Dim strCopy As String = strFolder & "\copy.txt"
        Dim strMoved As String = strFolder & "\moved.txt"
        Dim strContents As String = ""
        Dim lngLength As Long
        IO.File.WriteAllText(strFirst, "hello")

        Assert.True(CopyFile("test", strFirst, strCopy))
        Assert.True(ReadFile("test", strCopy, strContents))
        Assert.Equal("hello", strContents)
        Assert.True(GetFileLength("test", strCopy, lngLength))
        Assert.Equal(5, lngLength)
        Assert.True(MoveFile("test", strCopy, strMoved))
        Assert.False(IO.File.Exists(strCopy))
        Assert.True(IO.File.Exists(strMoved))
        Assert.True(DeleteFile("test", strMoved))
        Assert.False(IO.File.Exists(strMoved))

        ' A missing file reads as empty and deletes as done; copy and move refuse it, and its
        ' length is an error.
        Assert.True(ReadFile("test", strMoved, strContents))
        Assert.Equal("", strContents)
        Assert.True(DeleteFile("test", strMoved))
        Assert.False(CopyFile("test", strMoved, strCopy))
        Assert.False(MoveFile("test", strMoved, strCopy))
        strError = ""
        Assert.False(GetFileLength("test", strMoved, lngLength))
        Assert.StartsWith("mdlGlobals.GetFileLength called from test", strError)
    End Sub

    <Fact>
    Public Sub InUseFileIsCreatedAndDeletedInTheCurrentDirectory()
        ' strCurrentDirectory is shared module state; it is saved and restored in Finally, so
        ' other tests see the original value.
        Dim strSaved As String = strCurrentDirectory
        Try
            strCurrentDirectory = NewFolder() & "\"
            InUseFileCreate("test")
            Assert.True(IO.File.Exists(strCurrentDirectory & strIDENTIFIER))
            InUseFileDelete("test")
            Assert.False(IO.File.Exists(strCurrentDirectory & strIDENTIFIER))

            ' This folder does not exist, so creating the file fails and the helper records the
            ' error rather than throwing.
            strCurrentDirectory = strCurrentDirectory & "missing\"
            strError = ""
            InUseFileCreate("test")
            Assert.StartsWith("mdlGlobals.InUseFileCreate called from test", strError)
        Finally
            strCurrentDirectory = strSaved
        End Try
    End Sub
End Class
