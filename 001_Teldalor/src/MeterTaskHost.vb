''' <summary>
''' Hosts the meter tasks that have no wizard of their own: clearing the meter's memory (UC_Step12
''' in clearMeterRecord mode, then UC_ClearMeterRecord) and setting its clock to the PC's time
''' (UC_Step12 in setMeterTime mode).
''' </summary>
Public Class MeterTaskHost
    Inherits UserControl

    Private mode As UC_Step12.setMode
    Private WithEvents step12 As UC_Step12
    Private WithEvents clearRecord As New UC_ClearMeterRecord
    Private PCL_Connect As New PCLinkLib_Connect
    Private Minfo As UC_Step12.SelectMeterConnectInfo

    Public Sub New(ByVal MODE As UC_Step12.setMode)
        Me.mode = MODE
        Size = New Size(718, 584)
        step12 = New UC_Step12(MODE)
        step12.Dock = DockStyle.Fill
        clearRecord.Dock = DockStyle.Fill
        Controls.Add(step12)
    End Sub

    ''' <summary>Next on the meter step: the meter must answer before anything is done to it.</summary>
    Private Sub step12_rtEvent_Button(bIsNext As Boolean) Handles step12.rtEvent_Button
        Minfo = step12.getConnectInfo
        Dim port As Integer = 0
        Cursor = Cursors.WaitCursor
        Dim bFound As Boolean = Minfo.iCOM_Port <> -1 AndAlso PCL_Connect.Connect2Meter(Minfo.iCOM_Port, Minfo.sMeterID, Minfo.bisCable, port)
        Cursor = Cursors.Default
        If Not bFound Then
            MessageBox.Show(MainForm.rm.GetString("Msg_ComError"), MainForm.APP_Title)
        ElseIf mode = UC_Step12.setMode.clearMeterRecord Then
            clearRecord.reLoadUI()
            Controls.Remove(step12)
            Controls.Add(clearRecord)
        ElseIf PCL_Connect.setTime(DateTime.Now, Minfo.sMeterID) Then
            MessageBox.Show(MainForm.rm.GetString("Main_SetMeterTimeOK"), MainForm.APP_Title)
        Else
            MessageBox.Show(MainForm.rm.GetString("Main_SetMeterTimeFail"), MainForm.APP_Title)
        End If
    End Sub

    Private Sub clearRecord_rtEvent_Button(bIsNext As Boolean) Handles clearRecord.rtEvent_Button
        If Not bIsNext Then
            Controls.Remove(clearRecord)
            Controls.Add(step12)
            step12.reload()
        ElseIf PCL_Connect.ClearRecord(Minfo.bMultiUser) Then
            clearRecord.setMessage(MainForm.rm.GetString("Main_ClearMeterOK"), True)
        Else
            clearRecord.setMessage(MainForm.rm.GetString("Main_ClearMeterFail"), False)
        End If
    End Sub
End Class
