Imports Com.Omnesys.Omne.Om
Class ConnectionListenerCB
    Implements Com.Omnesys.Omne.Om.OMConnectionListener
    Public sDatastring As String

    Public Overridable Sub statusChange(ByVal oEvent As Com.Omnesys.Omne.Om.OMConnectionEvent) Implements Com.Omnesys.Omne.Om.OMConnectionListener.statusChange
        Try
            ' Maps each connection event type to the status bar text; any other type leaves the
            ' text unchanged.
            Select Case oEvent.getType()
                Case Com.Omnesys.Omne.Om.OMConnectionEvent.eType.CONNECTED : theMDIform.StatusBarPanel1.Text = "Connected"
                Case Com.Omnesys.Omne.Om.OMConnectionEvent.eType.CLOSED : theMDIform.StatusBarPanel1.Text = "Connection Closed"
                Case Com.Omnesys.Omne.Om.OMConnectionEvent.eType.BROKEN : theMDIform.StatusBarPanel1.Text = "Connection Broken"
                Case Com.Omnesys.Omne.Om.OMConnectionEvent.eType.UNKNOWN : theMDIform.StatusBarPanel1.Text = "Unknown Connection State"
            End Select
        Catch exOMException As Com.Omnesys.Omne.Om.OMException
            Throw exOMException
        End Try
    End Sub

End Class
