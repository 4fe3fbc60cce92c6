' The names called in another form, the automatic-operation codes, the copy-protection helpers and
' the start-up check of the security file.
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class GapsTests
    Inherits DialogWatchingFixture


    Private Shared Function Names(first As CTextRecord) As String
        Dim list As New List(Of String)
        Do Until first Is Nothing
            list.Add(first.Value("NAME", ""))
            first = first.NextRecord
        Loop
        Return String.Join(",", list)
    End Function

    <Test>
    Public Sub InsertionAsLastAppendsInOrderAndKeepsTheHead()
        Dim head As CTextRecord = Nothing
        For Each name As String In {"a", "b", "c"}
            CTextRecord.Insert(head, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True)).SetValue("NAME", name)
        Next
        ' Appending from a record in the middle still goes to the end
        Dim middle As CTextRecord = head.NextRecord
        CTextRecord.Insert(middle, CTextRecord.EnumInsertionTypes.itLast, New CTextRecord(True, True)).SetValue("NAME", "d")

        Assert.AreEqual("a,b,c,d", Names(head))
        Assert.AreEqual("b", middle.Value("NAME", ""))
    End Sub

    <Test>
    Public Sub TextReadFromTheDeviceIsBoundedBeforeItReachesItsControl()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = Connect(meter)
            ' The gas day start hour (0 to 23) as the device file reply text
            LoadConfigGeneralPage(VDS_FILE_GAS_DAY_START, "30", RETURN_CODE_FILE_SUCCESS)
            Assert.AreEqual(23D, main.numConfGenStartingHr.Value)
            Assert.AreEqual("23", main.numConfGenStartingHr.Tag)
        End Using
    End Sub

    <Test>
    Public Sub CancelledAutomaticConnectionEndsWithTheRetryCode()
        ' A listener that takes the connection and never answers, so the detection waits
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim canceller As New Timer With {.Interval = 500}
        Try
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            CommandLineText = "-net 127.0.0.1:" & CType(listener.LocalEndpoint, Net.IPEndPoint).Port & " -dwn p1"
            Assert.IsTrue(AutoExecuteOperation(AutoOperationConstants.PARSE_COMMAND_LINE))

            ' The user cancels with the connect button while the connection is being made
            AddHandler canceller.Tick, Sub()
                                           If ConnectingToDevice Then
                                               canceller.Stop()
                                               main.btnConnect_Click(Nothing, Nothing)
                                           End If
                                       End Sub
            canceller.Start()
            Dim errorMessage As String = ""
            Assert.IsFalse(AutoExecuteOperation(AutoOperationConstants.CONNECTION_START, STR_MODE_AUTO_COMMAND, errorMessage))
            Assert.AreEqual("Connection cancelled", errorMessage)

            ' The cancelled-connection handler queues the exit with code 2 (retry), which the
            ' main window's timer takes up
            Assert.IsTrue(WaitFor(Function() Environment.ExitCode = 2 AndAlso AutomaticOperationsSchedule.Length = 0, 20), "exit code " & Environment.ExitCode)
            Assert.IsNull(GasMeter)
        Finally
            canceller.Dispose()
            listener.Stop()
            Environment.ExitCode = 0
            CommandLineText = ""
            SetModeAutomaticOperation(EnumAutoOperationModeConstants.Manual)
        End Try
    End Sub

    <Test>
    Public Sub AuthenticationKeyIsSplitFromItsEmbeddedData()
        Dim key As String = "AB12-CD34|FEATURES=84X|MORE"
        Dim data As String = Nothing
        ' The form passes the same variable as input and key
        ExtractAuthenticationKeyAndData(key, key, data)
        Assert.AreEqual("AB12-CD34", key)
        Assert.AreEqual("FEATURES=84X|MORE", data)

        ExtractAuthenticationKeyAndData("AB12-CD34", key, data)
        Assert.AreEqual("AB12-CD34", key)
        Assert.AreEqual("", data)
    End Sub

    <Test>
    Public Sub KeyTypedIntoTheCopyProtectionFormIsRefusedAndNoSecurityFileIsWritten()
        Dim main As frmMain = StartMainWindow(NewDataFolder())
        Dim hadSecurity2 As Boolean = File.Exists(PathSecurity2)
        Using form As New frmCopyProtection
            form.Show()
            form.txtAuthenticationKey.Text = "0123-4567-89AB-CDEF|84X"
            Assert.AreEqual("Submit", form.btnSubmit.Text)
            form.btnSubmit.PerformClick()
            Assert.AreEqual("Authentication key is invalid", form.lbAuthentication.Text)
            Assert.IsTrue(form.Visible)
        End Using
        Assert.IsFalse(File.Exists(PathSecurity1))
        Assert.AreEqual(hadSecurity2, File.Exists(PathSecurity2))
        Assert.IsEmpty(Dialogs)
    End Sub

    <Test>
    Public Sub StartUpCheckAcceptsNoMissingOrWrongSecurityFile()
        Dim main As frmMain = StartMainWindow(NewDataFolder())
        Assume.That(File.Exists(PathSecurity2), [Is].False, "a security file lies beside the test host")
        Assert.IsFalse(main.IsSecurityFileAccepted())

        ' A security file holding a typed key
        Dim record As New CTextRecord(New String(,) {{FN_SECURITY_DESCRIPTION, "typed"}, {FN_SECURITY_KEY, "0123-4567-89AB-CDEF"}, {FN_SECURITY_DATA, "84X"}})
        Assert.IsTrue(record.SaveFile(PathSecurity1))
        Assert.AreEqual("0123-4567-89AB-CDEF", ReturnSecurityFileKey(PathSecurity1))
        Assert.IsFalse(main.IsSecurityFileAccepted())
    End Sub

End Class
