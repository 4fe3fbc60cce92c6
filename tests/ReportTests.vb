' The profile report (interval combination and templates) and the command code table.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class ReportTests
    Inherits DialogWatchingFixture


    ' A VDS3000 profile: 15-minute rows, one out of order, and a state channel.
    Private Const PROFILE_SOURCE As String =
        "date/time,gastemp,casetemp,gaspress,auxpress,uncorr,corr,aux1" & vbCrLf &
        "01/03/24 00:00:00,10,20,300,0,1,3,0" & vbCrLf &
        "01/03/24 00:15:00,12,20,300,0,1,3,0" & vbCrLf &
        "01/03/24 00:30:00,14,20,300,0,1,3,1" & vbCrLf &
        "01/03/24 00:20:00,99,99,999,9,50,150,7" & vbCrLf &
        "01/03/24 00:45:00,16,20,300,0,1,3,1" & vbCrLf &
        "01/03/24 01:00:00,20,20,300,0,2,6,0" & vbCrLf &
        "01/03/24 01:15:00,20,20,300,0,2,6,0" & vbCrLf &
        "01/03/24 01:30:00,20,20,300,0,2,6,0" & vbCrLf &
        "01/03/24 01:45:00,20,20,300,0,2,6,0" & vbCrLf &
        "01/03/24 02:00:00,20,20,300,0,2,6,0"

    <Test>
    Public Sub DownloadedProfileIsCombinedToTheIntervalAndWrittenThroughTheTemplate()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)

            ' The user picks the hourly report interval on the download page (15-minute records)
            main.DisplayPage(PID_DOWNLOAD)
            main.tabDownloadContext.SelectedIndex = 1
            main.txtDowProfDays.Text = "2"
            ' The combo box lists the same intervals as ReturnValidProfileIntervals(False), so the
            ' index of 60 in that array selects the hourly entry.
            main.cbProfileInterval.SelectedIndex = Array.IndexOf(ReturnValidProfileIntervals(False), 60)
            DisplayDownloadPage(True)
            ' The report interval must read back as 60 before the download starts, or the hourly
            ' spacing checked below would be tested against another interval.
            Assert.AreEqual(60, ReturnProfileIntervalForReport())
            ' Cleared so that the path check below can only pass on a file written by this
            ' download.
            pathLastDownloadData = ""
            main.btnDownProfDownload.PerformClick()

            ' Saved in the device's site folder through the VDS3000 type's template (PRO format):
            ' serial, date and time, temperature, pressure, uncorrected, corrected, four aux states
            StringAssert.StartsWith(PathSites.Replace("\", "/"), pathLastDownloadData.Replace("\", "/"), main.lbDownloadResult.Text & " " & String.Join(" | ", Dialogs))
            Dim lines() As String = File.ReadAllLines(pathLastDownloadData)
            ' Two days of hourly rows give well over 20 lines; fewer means the day count or the
            ' combination was not applied.
            Assert.Greater(lines.Length, 20)
            Dim previous As Date = Nothing
            For index As Integer = 0 To lines.Length - 1
                Dim fields() As String = lines(index).Split(","c)
                ' With serial, time, temperature and pressure first, fields(4) is the uncorrected
                ' volume checked below.
                Assert.AreEqual(10, fields.Length, lines(index))
                Assert.AreEqual(VDSSettings.Device.SerialNo, fields(0))
                Dim time As Date = Date.ParseExact(fields(1), "dd MMM yyyy HH:mm", Globalization.CultureInfo.InvariantCulture)
                ' Consecutive lines must be exactly 60 minutes apart, so no hour is repeated or
                ' missing; the last line is left out of the volume check because it may cover
                ' fewer than four records.
                If index > 0 Then Assert.AreEqual(60, time.Subtract(previous).TotalMinutes, lines(index))
                ' Four 15-minute records of 0.625 make each complete hour
                If index < lines.Length - 1 Then Assert.AreEqual("2.5000", fields(4), lines(index))
                previous = time
            Next
        End Using
    End Sub

    <Test>
    Public Sub CombiningSumsIncrementsAveragesReadingsKeepsStatesAndSkipsARowOutOfOrder()
        Dim combination As New StructIntervalCombinationData
        Dim result() As String = Nothing
        Dim messages As String = ""
        ' Fills in how each VDS3000 column is combined before any row is processed.
        GetProfileIntervalCombinationData3000(combination)

        ' For the 00:00 hour the rows 00:00, 00:15, 00:30 and 00:45 give gastemp (10+12+14+16)/4 =
        ' 13, uncorr 1+1+1+1 = 4 and corr 4×3 = 12, while aux1 reads 1 as its last two records do;
        ' the 00:20 row follows 00:30 and is dropped, so its 99 and 50 never enter the sums. The
        ' 01:00 hour gives 8 and 24, and the lone 02:00 row yields no output row.
        Assert.IsTrue(CombineProfileIntervalsX(Split(PROFILE_SOURCE, vbCrLf), 60, combination, result, messages), messages)
        Assert.AreEqual(New String() {
            "date/time,gastemp,casetemp,gaspress,auxpress,uncorr,corr,aux1",
            "01/03/24 00:00:00,13.0000,20.0000,300.0000,0.0000,4.0000,12.0000,1",
            "01/03/24 01:00:00,20.0000,20.0000,300.0000,0.0000,8.0000,24.0000,0"}, result)
        ' The dropped row is also counted in the messages text.
        StringAssert.Contains("Rows skipped (not later than the row before): 1", messages)
    End Sub

    <Test>
    Public Sub CommandCodeTableIsSortedAndSearchedByCode()
        Dim table() As StructCommandCodeData = Nothing
        ' The array is passed ByRef, so the second call adds to the table the resource filled.
        LoadCommandCodeDatas(table, Global.VALRETEC.My.Resources.ABUS_Cmds_846)
        ' An entry appended after the resource's comments still takes its place by code
        LoadCommandCodeDatas(table, "; appended" & vbLf & "C_FIRST 0x0001 Appended entry")

        ' The key is the code with its top bit cleared; BinarySearch needs the table sorted by
        ' code and its element type comparable to an Integer.
        Dim index As Integer = Array.BinarySearch(table, &H8411 And &H7FFF)
        Assert.GreaterOrEqual(index, 0)
        Assert.AreEqual("C_ADDR1", table(index).Name)
        Assert.AreEqual("Meter Identification structure", table(index).Description)
        ' Finding C_FIRST shows the appended entry was sorted into place rather than left at the
        ' end.
        index = Array.BinarySearch(table, 1)
        Assert.GreaterOrEqual(index, 0)
        Assert.AreEqual("C_FIRST", table(index).Name)
        ' A negative result means no entry has that code.
        Assert.Less(Array.BinarySearch(table, &H7FFE), 0)
    End Sub

    Private Function LoadTemplate(text As String, ByRef template As StructReportTemplateData) As Boolean
        ' Each call writes into a new folder, so an earlier template is never picked up; ';' is
        ' passed as the fourth argument, and the '; a comment' line below never reaches the
        ' report.
        Dim path As String = IO.Path.Combine(NewDataFolder(), "template.txt")
        File.WriteAllText(path, text)
        Return LoadReportTemplateData(path, template, "", ";", "")
    End Function

    <Test>
    Public Sub ReportTextSubstitutesTheTokensOfHeaderRowsAndFooter()
        Dim template As New StructReportTemplateData
        Dim report As String = ""
        Dim errorMessage As String = ""
        Assert.IsTrue(LoadTemplate("; a comment" & vbCrLf & "Serial $SERIAL$" & vbCrLf & "[ROW]" & vbCrLf &
                                   "$DATETIME|HH:mm$;$uncorr|0.0$;$2$;$aux9?$" & vbCrLf & "[FOOTER]" & vbCrLf & "End of $SITENAME$", template))
        ' Header and footer tokens are filled from these pairs, set after loading.
        template.SubstituteValues = New String(,) {{"$SERIAL$", "S1"}, {"$SITENAME$", "Site A"}}

        ' The trailing line break adds no row. $uncorr|0.0$ matches the 'uncorr [m3]' header and
        ' formats 4 as 4.0, $2$ takes the second source column (also 4), and $aux9?$, a column the
        ' data lacks, becomes empty without an error.
        GetReportText(report, "date/time,uncorr [m3]" & vbCrLf & "01/03/24 00:00:00,4" & vbCrLf & "01/03/24 01:00:00,8" & vbCrLf, template, errorMessage)
        Assert.AreEqual("", errorMessage)
        Assert.AreEqual("Serial S1" & vbCrLf & "00:00;4.0;4;" & vbCrLf & "01:00;8.0;8;" & vbCrLf & "End of Site A", report)
    End Sub

    <Test>
    Public Sub ReportTextReportsATemplateItCannotUse()
        Dim template As New StructReportTemplateData
        Dim report As String = ""
        Dim errorMessage As String = ""
        Const SOURCE As String = "date/time,uncorr" & vbCrLf & "01/03/24 00:00:00,4"

        ' No [ROW] section
        Assert.IsTrue(LoadTemplate("Serial $SERIAL$", template))
        ' Without a [ROW] section nothing is written and the error names the missing section.
        GetReportText(report, SOURCE, template, errorMessage)
        Assert.AreEqual("", report)
        StringAssert.Contains("[ROW]", errorMessage)

        ' A column the source data does not hold, and a data column outside the rows
        Assert.IsTrue(LoadTemplate("$uncorr$" & vbCrLf & "[ROW]" & vbCrLf & "$press$,$uncorr$", template))
        ' Both problems appear in one error text, so checking does not stop at the first.
        GetReportText(report, SOURCE, template, errorMessage)
        StringAssert.Contains("$press$ not found", errorMessage)
        StringAssert.Contains("Unknown token $uncorr$", errorMessage)

        ' A template file that cannot be read
        Assert.IsFalse(LoadReportTemplateData(IO.Path.Combine(NewDataFolder(), "missing.txt"), template, errorMessage))
        StringAssert.Contains("Could not read template file", errorMessage)
    End Sub

End Class
