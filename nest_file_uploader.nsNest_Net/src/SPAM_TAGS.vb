''' <summary>
''' Field ids of the spread block/unblock request (modRequest.RMSBlockingSpreadOrder). Each value is the number that
''' ends its name, the id other requests send the same field under (e.g. 3, 10106, 63006, 46002).
''' </summary>
Public Enum SPAM_TAGS
    AccExchange_63001 = 63001
    Alt_User_Id_64052 = 64052
    Client_Id_64053 = 64053
    Contract_64503 = 64503
    Cover_Order_13034 = 13034
    Entry_Date_Time_50100 = 50100
    Expiration_46002 = 46002
    ISINCode_10106 = 10106
    ISIN_10610 = 10610
    Leg_1_Expiration_64507 = 64507
    Leg_1_Scrip_Code__64510 = 64510
    Leg_1_Series_64506 = 64506
    Leg_1_Strike_Price_64509 = 64509
    Leg_1_Symbol_64508 = 64508
    OrderPrice_20008 = 20008
    Product_Code_64253 = 64253
    Reason_Code_64174 = 64174
    Remarks_12003 = 12003
    Remote_Order_Id_64030 = 64030
    ScripCode_10100 = 10100
    Scrip_Code__63006 = 63006
    Security_Code_3 = 3
    Source_Id_54001 = 54001
    Source_User_Id_54247 = 54247
    Token_63100 = 63100
    TradeExecMethod_12008 = 12008
    Trading_Acnt_31003 = 31003
    User_Comment_32760 = 32760
    User_Id_64056 = 64056
End Enum
