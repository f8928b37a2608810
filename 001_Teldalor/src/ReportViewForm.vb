''' <summary>
''' Modal window that shows a report in the report viewer.
''' </summary>
Public Class ReportViewForm
    Inherits Form
    Friend WithEvents CrystalReportViewer1 As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New(report As CrystalDecisions.CrystalReports.Engine.ReportDocument)
        ClientSize = New Size(860, 640)
        StartPosition = FormStartPosition.CenterParent
        Text = MainForm.APP_Title
        Controls.Add(CrystalReportViewer1)
        CrystalReportViewer1.ReportSource = report
    End Sub
End Class
