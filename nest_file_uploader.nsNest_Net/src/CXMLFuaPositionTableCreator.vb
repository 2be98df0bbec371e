Namespace Global.nest_file_uploader.nsXML_Creators
    Public Class CXMLFuaPositionTableCreator
        ''' <summary>
        ''' Field ids of a carry-forward position message (modRequest.PS03CDFile), the ids the PS03
        ''' position requests send the same values under (modRequest.PS03CDInteroperability: 54001 account, 64050
        ''' "account-", 63001 exchange, 10100 token, 54041-54044 quantities and values, 64030
        ''' product, 54211 "NP", 64056 broker user, 54247 source user, 50100 time, 63059 "1",
        ''' 32760 "row,total").
        ''' </summary>
        Public Enum enPositionTable
            enFcmid = 54001
            StactBacctid = 64050
            StexchangetoLogon = 63001
            StprodType = 10100
            StbuyQty = 54041
            StsellQty = 54042
            StMtmbuyQty = 54043
            StMtmsellQty = 54044
            StGtclOrdId = 64030
            StComplianceId = 54211
            SteStrategyDesc = 64056
            Stislandid = 54247
            StClamt = 50100
            Stisnrioseq = 63059
            StTotalRows = 32760
        End Enum
    End Class
End Namespace
