Option Strict Off
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.String
Imports com.prideren.omne.om
Imports com.prideren.omne
Imports com.prideren.omne.ose
Imports com.prideren.gds.response.allclients
Imports com.prideren.omne.si
Imports com.prideren.gds.request
Imports com.prideren.gds.frame.allclients
Imports com.prideren.all.comm
Imports com.prideren.gds.event
Imports com.prideren.gds.response

Partial Module modRequest


    Partial Class CRqCbChkAcct
        Inherits RqCb
        Public Overrides Sub notify(ByVal oRq As OMRequest, ByVal oNM As OMNM, ByVal oContext As Object)
            Dim i As Integer
            Dim iRpCount As Integer
            Dim iMaxRpcount As Integer
            Dim sRpText As String
            Try

                'Find out how many responses are currently available
                iRpCount = oRq.OMgetRpCount()
                ' Find out how many responses were th lot
                iMaxRpcount = oRq.OMgetMaxRpCount()

                If iRpCount > 0 Then
                    ' If you requested for multiple clients, Consider selecting just one

                    Dim oRpMsgs As IList = oRq.OMgetRp(iRpCount - 1).OMgetRpMsgs

                    ' An empty message list adds nothing.
                    If Not oRpMsgs.Count < 1 Then
                        Dim oRpMsg As OMNM = oRpMsgs.Item(0)
                        ' Only the first message of the latest response is added to ArrClntList,
                        ' even when several clients were requested.
                        ArrClntList.Add(oRpMsg.OMgetDataString(54001, 0))
                    Else
                    End If

                    'Get the text from the message
                    Dim oRpMsg1 As OMNM = oRq.OMgetRp(iRpCount - 1).OMgetRpCodeMsg

                    ' The field is checked before it is read, so a reply without text leaves
                    ' sRpText as Nothing and the "LAST" test below fails.
                    If oRpMsg1.OMgetFieldCount(32760) > 0 Then
                        sRpText = oRpMsg1.OMgetDataString(32760, 0)
                    End If
                End If

                ' Check if all requested responses are received.

                If sRpText = "LAST" Then
                    ' This flag is only ever set here, never cleared.
                    boolClnt = True

                End If

            Catch ex As OMException
                ' Only OMException is caught; any other exception escapes notify.
                MsgBox(ex.Message)
            End Try
        End Sub
    End Class

End Module
