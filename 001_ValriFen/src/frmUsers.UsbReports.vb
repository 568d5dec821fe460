Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends outputReportBuffer to the desk reader (when blnWrite), then starts the read of its reply, which
    ''' GetInputReportData hands to the form. A failed write marks the reader lost, so the next exchange looks
    ''' for it again.
    ''' </summary>
    Private Sub ExchangeInputAndOutputReports(ByVal blnWrite As Boolean)
        If blnWrite Then
            Dim myOutputReport As New modHid.OutputReportViaInterruptTransfer
            If Not myOutputReport.Write(outputReportBuffer, writeHandle) Then
                myDeviceDetected = False
                Exit Sub
            End If
        End If

        ReDim inputReportBuffer(hidUSBCSN.Capabilities.InputReportByteLength - 1)
        Dim myInputReport As New modHid.InputReportViaInterruptTransfer
        Dim MyReadInputReportDelegate As New ReadInputReportDelegate(AddressOf myInputReport.Read)
        MyReadInputReportDelegate.BeginInvoke(hidHandle, readHandle, writeHandle, myDeviceDetected, inputReportBuffer, blnSuccess, New AsyncCallback(AddressOf GetInputReportData), MyReadInputReportDelegate)
    End Sub

End Class
