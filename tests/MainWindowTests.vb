<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class MainWindowTests

    <TearDown>
    Public Sub TearDown()
        CloseMainWindow()
    End Sub

    <Test>
    Public Sub StartsBehindTheCheckOnTheConnectionPage()
        Dim main As frmMain = StartMainWindow(NewDataFolder())
        Assert.AreEqual("Connect", main.btnConnect.Text)
        Assert.AreEqual("Site files", main.tvNavigate.Nodes(KEY_NAV_SITES).Text)
    End Sub

    <Test>
    Public Sub ConnectsOverTheNetworkToTheVds3000StandIn()
        Using meter As New StandInMeter("vds3000")
            Dim main As frmMain = StartMainWindow(NewDataFolder())
            main.tbConType.SelectedIndex = 3
            main.txtConNetworkHost.Text = "127.0.0.1"
            main.txtConNetworkPort.Text = meter.Port.ToString()
            main.btnConnect.PerformClick()
            Assert.IsTrue(WaitFor(Function() GasMeter IsNot Nothing AndAlso GasMeter.IsConnected, 90), ConnectionFailMessage)
            Assert.AreNotEqual("Connect", main.btnConnect.Text)
        End Using
    End Sub

End Class
