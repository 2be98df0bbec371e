Partial Module modRequest
    ''' <summary>
    ''' Data.Fields names the field ids of the requests of modRequest.BranchAdhocLimits. Data stands here, in
    ''' modRequest, so that there it is found before modGeneral's list named data (only its
    ''' constants are read; the field itself is never used).
    ''' </summary>
    Private ReadOnly Data As DataFieldIds

    Private Class DataFieldIds
        ''' <summary>
        ''' The ids the other uploads send the same values under: 63001 segment, 10100 token,
        ''' 64056 broker user, 54247 source user, 31003 user name, 50100 time, 32760 "row,total".
        ''' The rest are in the range 65014-65029, which no other request uses.
        ''' </summary>
        Public Enum Fields
            om_exchange = 63001
            om_symbol = 10100
            om_user_status = 64056
            om_pnumber = 54247
            om_username = 31003
            om_pctf = 50100
            om_text = 32760
            om_xon = 65014
            om_status = 65015
            om_security_description = 65016
            om_online_indicator = 65017
            om_security_expiration_date = 65018
            om_printerindicator = 65019
            om_product = 65020
            om_marketlit = 65021
            om_company = 65022
            om_security_interest_rate = 65023
            om_tick_value = 65024
            om_opt_number = 65025
            om_user_idd = 65026
            om_printer_destination = 65027
            om_security_sub_type = 65028
            om_security_owner_name = 65029
        End Enum
    End Class
End Module
