Namespace Report
''' <summary>
''' Typed report named by its layout ThermoReport.rpt, like BPReport; callers give it the DataSet and the
''' parameter values through the ReportClass members.
''' </summary>
Public Class ThermoReport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "ThermoReport.rpt"
        End Get
        Set
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Return "Teldalor.Report.ThermoReport.rpt"
        End Get
        Set
        End Set
    End Property
End Class
End Namespace
