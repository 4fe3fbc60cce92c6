''' <summary>
''' Shows the calibration report of the .CAL file at CalibFilePath, as CCalibration.GenerateReport
''' builds it, in a read-only text box.
''' </summary>
Public Class frmReport

    Private Sub frmReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtReport.Text = New CCalibration(CalibFilePath).GenerateReport()
        txtReport.Select(0, 0)
    End Sub

End Class
