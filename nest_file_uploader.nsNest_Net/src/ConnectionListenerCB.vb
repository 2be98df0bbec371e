' Shows connection state changes on the main window's status bar. The OM library calls
' statusChange with each connection event, and the event's type picks the text written straight
' into StatusBarPanel1 on theMDIform.
Imports com.prideren.omne.om
Class ConnectionListenerCB
    Implements com.prideren.omne.om.OMConnectionListener
    Public sDatastring As String

    Public Overridable Sub statusChange(ByVal oEvent As com.prideren.omne.om.OMConnectionEvent) Implements com.prideren.omne.om.OMConnectionListener.statusChange
        Try
            ' Maps each connection event type to the status bar text; any other type leaves the
            ' text unchanged.
            Select Case oEvent.getType()
                Case com.prideren.omne.om.OMConnectionEvent.eType.CONNECTED : theMDIform.StatusBarPanel1.Text = "Connected"
                Case com.prideren.omne.om.OMConnectionEvent.eType.CLOSED : theMDIform.StatusBarPanel1.Text = "Connection Closed"
                Case com.prideren.omne.om.OMConnectionEvent.eType.BROKEN : theMDIform.StatusBarPanel1.Text = "Connection Broken"
                Case com.prideren.omne.om.OMConnectionEvent.eType.UNKNOWN : theMDIform.StatusBarPanel1.Text = "Unknown Connection State"
            End Select
        Catch exOMException As com.prideren.omne.om.OMException
            ' Only OMException is caught here, and it is rethrown, so every exception from this
            ' method still reaches whoever raised the event.
            Throw exOMException
        End Try
    End Sub

End Class
