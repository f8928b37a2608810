''' <summary>
''' Chart input built from findData_MResult rows. i1DayMaxCount is the most readings on one day,
''' the slots per day the trend charts reserve.
''' </summary>
Public Structure stTOchart
    Dim retList As List(Of PCLinkMSChart.MPDataStruct)
    Dim i1DayMaxCount As Integer
End Structure

Public Structure stBPchart
    Dim retList As List(Of PCLinkMSChart.BPDataStruct)
    Dim i1DayMaxCount As Integer
End Structure

''' <summary>
''' Turns stored readings into the chart controls' lists: values in the user's units with the
''' meter's rounding, mDate in MainForm.sDateFormat and mTime in MainForm.sTimeFormat, which is
''' how the charts match readings to their date labels and hours.
''' </summary>
Public Class Record2CarolChart
    Private Shared Function maxPerDay(rows As IEnumerable(Of DataRow)) As Integer
        Return rows.GroupBy(Function(r) r("MDate").ToString).Select(Function(g) g.Count).DefaultIfEmpty(0).Max
    End Function

    ' Glucose-type readings; a Lo/Hi reading (PMeasuredStatus 1/2) carries no value and is left out.
    Public Function setSource2MP(dt As DataTable) As stTOchart
        Dim ret As New stTOchart With {.retList = New List(Of PCLinkMSChart.MPDataStruct)}
        Dim rows = dt.Rows.Cast(Of DataRow).Where(Function(r) Convert.ToInt16(r("PMeasuredStatus")) = 0).ToList
        For Each r As DataRow In rows
            Dim d As New PCLinkMSChart.MPDataStruct
            Dim pt As Integer = Convert.ToInt16(r("PParasType"))
            d.hasValue = True
            d.PSlot = Convert.ToInt16(r("PMeterSlotType"))
            d.PValue = Convert.ToSingle(r("PValue1"))
            MP_Value(r("MeterNo").ToString, r("PParasSubType").ToString, r("PValue1"), pt, d.PValue, d.sShowPUnit)
            d.sShowPName = getParasTypeName(pt, Convert.ToInt16(r("PParasSubType")))
            d.iSStatus = Convert.ToInt16(r("SMeasuredStatus"))
            d.sShowSName = getParasTypeName(ParasType.MP, Convert.ToInt16(r("SMPType")))
            If d.iSStatus = 0 Then
                d.SValue = Convert.ToSingle(r("SValue1"))
                MP_Value(r("MeterNo").ToString, r("SMPType").ToString, r("SValue1"), pt, d.SValue, d.sShowSUnit)
            End If
            d.mDate = PublicFunction.DateFormat(r("MDate").ToString, MainForm.sDateFormat)
            d.mTime = PublicFunction.TimeFormat(r("MTime").ToString, MainForm.sTimeFormat)
            ret.retList.Add(d)
        Next
        ret.i1DayMaxCount = maxPerDay(rows)
        Return ret
    End Function

    ' Blood pressure: systolic and diastolic in the user's unit, pulse as stored.
    Public Function setSource2BP(dt As DataTable) As stBPchart
        Dim ret As New stBPchart With {.retList = New List(Of PCLinkMSChart.BPDataStruct)}
        Dim rows = dt.Rows.Cast(Of DataRow).ToList
        For Each r As DataRow In rows
            Dim mr As MeterRound = getMeterRound(r("MeterNo").ToString, ParasType.BP)
            Dim d As New PCLinkMSChart.BPDataStruct
            d.hasValue = True
            d.SysValue = BPValueTransfer(Convert.ToSingle(r("PValue1")), mr)
            d.DiaValue = BPValueTransfer(Convert.ToSingle(r("PValue2")), mr)
            d.HRValue = Convert.ToSingle(r("PValue3"))
            d.mDate = PublicFunction.DateFormat(r("MDate").ToString, MainForm.sDateFormat)
            d.mTime = PublicFunction.TimeFormat(r("MTime").ToString, MainForm.sTimeFormat)
            ret.retList.Add(d)
        Next
        ret.i1DayMaxCount = maxPerDay(rows)
        Return ret
    End Function

    ' Temperature in the user's unit; no secondary value (status 3).
    Public Function setSource2IRT(dt As DataTable) As stTOchart
        Dim ret As New stTOchart With {.retList = New List(Of PCLinkMSChart.MPDataStruct)}
        Dim rows = dt.Rows.Cast(Of DataRow).ToList
        For Each r As DataRow In rows
            Dim d As New PCLinkMSChart.MPDataStruct
            d.hasValue = True
            d.PSlot = Convert.ToInt16(r("PMeterSlotType"))
            d.PValue = ThermoValueTransfer(Convert.ToSingle(r("PValue1")), getMeterRound(r("MeterNo").ToString, ParasType.IRT))
            d.sShowPName = getParasTypeName(ParasType.IRT, 0)
            d.sShowPUnit = getUnitString(My.Settings.SThermoUnit)
            d.iSStatus = 3
            d.mDate = PublicFunction.DateFormat(r("MDate").ToString, MainForm.sDateFormat)
            d.mTime = PublicFunction.TimeFormat(r("MTime").ToString, MainForm.sTimeFormat)
            ret.retList.Add(d)
        Next
        ret.i1DayMaxCount = maxPerDay(rows)
        Return ret
    End Function
End Class

' The glucose report names the same helper so.
Friend Class Record2TelbelorChart : Inherits Record2CarolChart
End Class
