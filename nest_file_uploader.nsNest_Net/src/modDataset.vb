''' <summary>
''' Holds the program's shared in-memory tables and data sets as public module fields, and gives
''' each table a routine that adds its typed columns. Those routines only call Columns.Add on a
''' field that must already hold a DataTable. Of all the routines, only Create_FileToDataTable
''' creates its own table, and it makes a fresh one on every call. Callers must therefore assign a
''' New DataTable first and run its routine once, because a second run adds names already present
''' and Columns.Add raises a DuplicateNameException. Other code then fills rows and reads columns by
''' name, or by the ordinal set by the order of the Add calls.
''' </summary>
Module modDataset
    ''' <summary>
    ''' Every name in a comma list takes the trailing As clause, so each one here is a DataSet. None
    ''' is created in this module, so each stays Nothing until other code assigns it. Being Public,
    ''' any code in the project can replace them.
    ''' </summary>
    Public custDS, custDScontract, custDScontractMCXFO, custDSncdexcontract As DataSet
    Public custDS_MCXSX_CM As DataSet
    Public custDSBFOcontract As DataSet
    Public custDSBSECDcontract As DataSet
    Public custDSbse_CDcontract As DataSet
    Public BCX_CO_ContractSet As DataSet
    Public NSE_CO_ContractSet As DataSet

    Public ACEContractDS As DataSet
    Public ICEXContractDS As DataSet
    Public BINXContractDS As DataSet

    Public custDSmcxcontract, custDSmcxsxcontract As DataSet
    Public custDSNSELcontract As DataSet
    Public custEquity As DataSet
    Public SCRIPmasDS As DataSet
    Public ISINmasDS As DataSet
    Public CrossCurrencyDS As DataSet
    Public ISINBSEDS As DataSet
    Public ISINmrvMasterDS As DataSet
    Public ISINmasDS1 As DataSet
    Public custDSCDcontract As DataSet
    Public custDGCXcontract As DataSet
    Public FilesDS As DataSet
    Public ErrorDS As DataSet
    Public HaircutDS As DataSet
    Public PSO3DS As DataSet
    Public InvestorClientDS, AcctExchAcctDS As DataSet
    Public MutualFundDS As DataSet
    Public bse_MutualFundDS As DataSet
    ''' <summary>
    ''' This is a DataView, not a DataSet. Nothing in this module builds it, so it is Nothing until
    ''' it is assigned.
    ''' </summary>
    Public dv_bse_MutualFund As DataView
    Public NMCEContractDS, NMCEPriceDS, ContractSizeDS, ErrorListDS As DataSet
    Public SLBMContractDS, SLBMFirstLegTransactionsDS, SLBMReverseLegTransactionsDS, SLBMSummaryReportDS, BhavcopyDS As DataSet

    ''' <summary>
    ''' Each name in this list is a DataTable field. The matching Create routine below only adds
    ''' columns, so the field must first be set to a New DataTable, or Columns.Add fails with a
    ''' NullReferenceException.
    ''' </summary>
    Public SecurityTable, SecurityTable_MCXSX_CM, ContractTable, ContractTableMCXFO, ncdexContractTable, mcxContractTable, mcxsxContractTable, BFOContractTable, BCX_CO_ContractTable, NSE_CO_ContractTable, CrossCurrencyTable, ISINBSETable, ISINmrvMasterTable, bse_CDContractTable As DataTable
    Public ACEContractTable As DataTable
    Public ICEXContractTable As DataTable
    Public BINXContractTable As DataTable
    Public NSELContractTable, EquityTable, SCRIPmasTable, ISINmasTable1, ISINmasTable, CDContractTable, DGCXContractTable As DataTable
    Public FilesTable, ErrorTable, HaircutTable, PS03Table, InvestorClientTable, AcctExchAcctTable As DataTable
    Public MutualFundTable, bse_MutualFundTable, NMCEContractTable, NMCEPriceTable, ContractSizeTable, ErrorListTable As DataTable
    Public SLBMContractTable, SLBMFirstLegTransactions, SLBMReverseLegTransactions, SLBMSummaryReport, BhavcopyTable As DataTable
    ''' <summary>
    ''' Unlike the other tables, Create_FileToDataTable builds this one itself and replaces any
    ''' earlier instance.
    ''' </summary>
    Public File_To_DataTable As DataTable
    Public DPID_ClientID_Table As DataTable
    Public headercountDS As DataSet
    Public headercountTable As DataTable
    Public default_settingDS As DataSet
    Public default_settingTable As DataTable


    ''' <summary>
    ''' Sets up a name/value layout in which both columns are text. A setting saved from the integer
    ''' 5 is stored as "5" and must be converted back when it is read.
    ''' </summary>
    Sub create_default_setting()
        default_settingTable.Columns.Add("header", Type.GetType("System.String"))
        default_settingTable.Columns.Add("value", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' rowcount is a String column, so comparing or sorting it as text puts "10" before "9".
    ''' Convert it to a number before any arithmetic or ordering.
    ''' </summary>
    Sub create_header_count()
        headercountTable.Columns.Add("header", Type.GetType("System.String"))
        headercountTable.Columns.Add("rowcount", Type.GetType("System.String"))
    End Sub

    Public makerDS As DataSet
    Public makerTable As DataTable
    ''' <summary>
    ''' Adds five text columns in a fixed order, with Userid at ordinal 0 and HashKey at ordinal 4.
    ''' RowCount and MaxCount are strings, so both must be parsed before they are compared; as text,
    ''' "100" sorts below "99".
    ''' </summary>
    Sub Create_maker_checker_table()
        makerTable.Columns.Add("Userid", Type.GetType("System.String"))
        makerTable.Columns.Add("FileName", Type.GetType("System.String"))
        makerTable.Columns.Add("RowCount", Type.GetType("System.String"))
        makerTable.Columns.Add("MaxCount", Type.GetType("System.String"))
        makerTable.Columns.Add("HashKey", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' All four columns are text, so Expirydate keeps whatever date format the source used, and
    ''' matches need the same format on both sides. Column lookup by name ignores case when only one
    ''' column matches, so "ExpiryDate" also resolves to this column.
    ''' </summary>
    Sub CreatePS03table()
        PS03Table.Columns.Add("AccountId", Type.GetType("System.String"))
        PS03Table.Columns.Add("Symbol", Type.GetType("System.String"))
        PS03Table.Columns.Add("Expirydate", Type.GetType("System.String"))
        PS03Table.Columns.Add("PS03row", Type.GetType("System.String"))

    End Sub
    ''' <summary>
    ''' Token and ActiveScrip are Int32, so assigning "1234" stores 1234. An empty or non-numeric
    ''' string makes the DataRow setter throw an ArgumentException. A missing value has to be
    ''' written as DBNull.Value instead.
    ''' </summary>
    Sub CreateSecuritytable()
        SecurityTable.Columns.Add("Token", Type.GetType("System.Int32"))
        SecurityTable.Columns.Add("Symbol", Type.GetType("System.String"))
        SecurityTable.Columns.Add("Series", Type.GetType("System.String"))
        SecurityTable.Columns.Add("ActiveScrip", Type.GetType("System.Int32"))
        SecurityTable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Has the same first five columns as SecurityTable, but ActiveScrip is text here and LotSize
    ''' is added as Int32 at ordinal 5. Code shared by both tables must not assume ActiveScrip has
    ''' one type.
    ''' </summary>
    Sub Create_MCXSX_EQ_Securitytable()
        SecurityTable_MCXSX_CM.Columns.Add("Token", Type.GetType("System.Int32"))
        SecurityTable_MCXSX_CM.Columns.Add("Symbol", Type.GetType("System.String"))
        SecurityTable_MCXSX_CM.Columns.Add("Series", Type.GetType("System.String"))
        SecurityTable_MCXSX_CM.Columns.Add("ActiveScrip", Type.GetType("System.String"))
        SecurityTable_MCXSX_CM.Columns.Add("ISIN", Type.GetType("System.String"))
        SecurityTable_MCXSX_CM.Columns.Add("LotSize", Type.GetType("System.Int32"))
    End Sub
    ''' <summary>
    ''' Adds ten columns, with TradingSymbol at ordinal 7 and MaturityDate at ordinal 9. StrikePrice
    ''' and LotSize are Int32, so "105" is accepted while a fractional strike such as "105.5" raises
    ''' an ArgumentException.
    ''' </summary>
    Sub CreateContracttable()
        ContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        ContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        ContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        ContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        ContractTable.Columns.Add("ExpiryMonthYear", Type.GetType("System.String"))
        ContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        ContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        ContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
        ContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        ContractTable.Columns.Add("MaturityDate", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Repeats ContractTable's first nine columns in the same order, then adds four text columns in
    ''' place of MaturityDate: PriceNum, PriceDen, GeneralNum and GeneralDen at ordinals 9 to 12. A
    ''' ratio built from them must parse both strings first.
    ''' </summary>
    Sub CreateContracttableMCXFO()
        ContractTableMCXFO.Columns.Add("Token", Type.GetType("System.Int32"))
        ContractTableMCXFO.Columns.Add("InstrumentName", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("Symbol", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("ExpiryMonthYear", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        ContractTableMCXFO.Columns.Add("OptionType", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("TradingSymbol", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("LotSize", Type.GetType("System.Int32"))
        ContractTableMCXFO.Columns.Add("PriceNum", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("PriceDen", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("GeneralNum", Type.GetType("System.String"))
        ContractTableMCXFO.Columns.Add("GeneralDen", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' A shorter layout with no LotSize or expiry month column. As in ContractTable, StrikePrice is
    ''' Int32, so only whole-number strikes can be stored.
    ''' </summary>
    Sub CreateBFOContracttable()
        BFOContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        BFOContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        BFOContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        BFOContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        BFOContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        BFOContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        BFOContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Here StrikePrice is a String, unlike in ContractTable, so a decimal strike keeps its written
    ''' form. LotSize and Precision are Int32 and must be whole numbers. Precision is last, at
    ''' ordinal 12.
    ''' </summary>
    Sub CreateBCX_CO_Contracttable()

        BCX_CO_ContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        BCX_CO_ContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("StrikePrice", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        BCX_CO_ContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
        BCX_CO_ContractTable.Columns.Add("Precision", Type.GetType("System.Int32"))

    End Sub


    ''' <summary>
    ''' Like the BCX_CO layout, but Multiplier is inserted as Int32 at ordinal 6. That shifts
    ''' TradingSymbol to ordinal 7 and Precision to ordinal 13, so one set of ordinals used on both
    ''' tables would misread every column after OptionType.
    ''' </summary>
    Sub CreateNSE_CO_Contracttable()
        NSE_CO_ContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        NSE_CO_ContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("StrikePrice", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("Multiplier", Type.GetType("System.Int32"))
        NSE_CO_ContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        NSE_CO_ContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
        NSE_CO_ContractTable.Columns.Add("Precision", Type.GetType("System.Int32"))
    End Sub

 

    ''' <summary>
    ''' Token is a String here, while most other contract tables use Int32. A value such as "007"
    ''' keeps its leading zeros and is compared as text, not as the number 7.
    ''' </summary>
    Sub CreatencdexContracttable()
        ncdexContractTable.Columns.Add("Token", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        ncdexContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        ncdexContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        ncdexContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Declared as a Function but never sets a result, so a call evaluates to Nothing; it is used
    ''' for the columns it adds. All five columns are text, including TradingLot and
    ''' ContractMultiplier, so they must be parsed before any arithmetic.
    ''' </summary>
    Function CreateICEXContracttable()
        ICEXContractTable.Columns.Add("UniqueIdentifier", Type.GetType("System.String"))
        ICEXContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        ICEXContractTable.Columns.Add("TradingLot", Type.GetType("System.String"))
        ICEXContractTable.Columns.Add("TradingUnit", Type.GetType("System.String"))
        ICEXContractTable.Columns.Add("ContractMultiplier", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Every column except LotSize (Int32) is text, Token and Precision included. This layout has
    ''' no TradingSymbol column, so code that reads TradingSymbol from other contract tables cannot
    ''' be pointed at this one.
    ''' </summary>
    Function CreateBINXContracttable()
        BINXContractTable.Columns.Add("Token", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("StrikePrice", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        BINXContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
        BINXContractTable.Columns.Add("Precision", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Adds Month as text and Year as Int32 after ExpiryDate, and puts TradingSymbol last at
    ''' ordinal 13, not ordinal 7 as in ContractTable. Year takes only whole numbers, and a
    ''' two-digit "24" is stored as 24 without being widened.
    ''' </summary>
    Sub CreatemcxContracttable()
        mcxContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        mcxContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("Month", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("Year", Type.GetType("System.Int32"))
        mcxContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        mcxContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        mcxContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
        mcxContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Uses the same column names, types and order as mcxContractTable, so code written for one
    ''' layout reads the other unchanged, by name or by ordinal.
    ''' </summary>
    Sub CreatemcxsxContracttable()
        mcxsxContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        mcxsxContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("Month", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("Year", Type.GetType("System.Int32"))
        mcxsxContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        mcxsxContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        mcxsxContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
        mcxsxContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Adds the same fourteen columns, in the same order and with the same types, as the two mcx
    ''' layouts above.
    ''' </summary>
    Sub CreateNSELContracttable()
        NSELContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        NSELContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("Month", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("Year", Type.GetType("System.Int32"))
        NSELContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        NSELContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("LotSize", Type.GetType("System.Int32"))
        NSELContractTable.Columns.Add("PriceNum", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("PriceDen", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("GeneralNum", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("GeneralDen", Type.GetType("System.String"))
        NSELContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Precision and Multiplier are Int32 and follow OptionType, leaving TradingSymbol last at
    ''' ordinal 8. StrikePrice is Int32, so a fractional strike is rejected, as in ContractTable.
    ''' </summary>
    Sub CreateCDContracttable()
        CDContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        CDContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        CDContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        CDContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        CDContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        CDContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        CDContractTable.Columns.Add("Precision", Type.GetType("System.Int32"))
        CDContractTable.Columns.Add("Multiplier", Type.GetType("System.Int32"))
        CDContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' A Function that sets no result, so a call yields Nothing. All six columns are text, so the
    ''' price and rate columns keep the source's decimal form ("83.2150" keeps its trailing zero)
    ''' and must be parsed before use.
    ''' </summary>
    Function CreateCrossCurrencytable()
        CrossCurrencyTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        CrossCurrencyTable.Columns.Add("Symbol", Type.GetType("System.String"))
        CrossCurrencyTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        CrossCurrencyTable.Columns.Add("CrossCurrencyPrice", Type.GetType("System.String"))
        CrossCurrencyTable.Columns.Add("RBIRefferencyRate", Type.GetType("System.String"))
        CrossCurrencyTable.Columns.Add("MTMSettlementPrice", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Adds the same nine columns, with the same types and ordinals, as CreateCDContracttable, but
    ''' to bse_CDContractTable. Like the other Functions here, it sets no result.
    ''' </summary>
    Function CreateBSECDContracttable()
        bse_CDContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        bse_CDContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        bse_CDContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        bse_CDContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        bse_CDContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        bse_CDContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        bse_CDContractTable.Columns.Add("Precision", Type.GetType("System.Int32"))
        bse_CDContractTable.Columns.Add("Multiplier", Type.GetType("System.Int32"))
        bse_CDContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Token is Int32 and must parse as a whole number. Symbol, Series and ISIN are kept as text.
    ''' </summary>
    Sub CreateMutualFundtable()
        MutualFundTable.Columns.Add("Token", Type.GetType("System.Int32"))
        MutualFundTable.Columns.Add("Symbol", Type.GetType("System.String"))
        MutualFundTable.Columns.Add("Series", Type.GetType("System.String"))
        MutualFundTable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Shares Token, Symbol and ISIN with MutualFundTable but has no Series column. The two
    ''' redemption columns are free text.
    ''' </summary>
    Sub CreateMutualFundtable_bse()
        bse_MutualFundTable.Columns.Add("Token", Type.GetType("System.Int32"))
        bse_MutualFundTable.Columns.Add("Symbol", Type.GetType("System.String"))
        bse_MutualFundTable.Columns.Add("ISIN", Type.GetType("System.String"))
        bse_MutualFundTable.Columns.Add("RedemptionAllowed", Type.GetType("System.String"))
        bse_MutualFundTable.Columns.Add("RedemptionTransactionMode", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Adds seven columns, ending with TradingSymbol at ordinal 6. Token and StrikePrice are Int32.
    ''' As a Function with no assigned result, a call returns Nothing.
    ''' </summary>
    Function CreateNMCEContracttable()
        NMCEContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        NMCEContractTable.Columns.Add("InstrumentName", Type.GetType("System.String"))
        NMCEContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        NMCEContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        NMCEContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        NMCEContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        NMCEContractTable.Columns.Add("TradingSymbol", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Token is Int32, the same type as Token in NMCEContractTable, so a DataRelation between the
    ''' two is allowed, since a relation needs matching column types. ClosingPrice stays text.
    ''' </summary>
    Function CreateNMCEPricetable()
        NMCEPriceTable.Columns.Add("Token", Type.GetType("System.Int32"))
        NMCEPriceTable.Columns.Add("ClosingPrice", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' Only three text columns, Symbol, Series and ISIN, with no Token.
    ''' </summary>
    Sub CreateEquitytable()
        EquityTable.Columns.Add("Symbol", Type.GetType("System.String"))
        EquityTable.Columns.Add("Series", Type.GetType("System.String"))
        EquityTable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Scripcode is the only numeric column (Int32). ISIN sits at ordinal 5, after ScripRefKey.
    ''' </summary>
    Sub CreateScripmastable()
        SCRIPmasTable.Columns.Add("Scripcode", Type.GetType("System.Int32"))
        SCRIPmasTable.Columns.Add("TradingSymbol", System.Type.GetType("System.String"))
        SCRIPmasTable.Columns.Add("Desc", Type.GetType("System.String"))
        SCRIPmasTable.Columns.Add("Group", Type.GetType("System.String"))
        SCRIPmasTable.Columns.Add("ScripRefKey", Type.GetType("System.String"))
        SCRIPmasTable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Adds columns to the DataTable ISINmrvMasterTable. Token, Scripcode and Token_MCXSX_CM are
    ''' all Int32, so a row with only some of these ids known must hold DBNull in the rest, because
    ''' "" cannot be stored in an Int32 column.
    ''' </summary>
    Sub Create_ISINmrvMasterDS()
        ISINmrvMasterTable.Columns.Add("ISIN", Type.GetType("System.String"))
        ISINmrvMasterTable.Columns.Add("Token", Type.GetType("System.Int32"))
        ISINmrvMasterTable.Columns.Add("Scripcode", Type.GetType("System.Int32"))
        ISINmrvMasterTable.Columns.Add("Token_MCXSX_CM", Type.GetType("System.Int32"))
        ISINmrvMasterTable.Columns.Add("SymbolName", Type.GetType("System.String"))
        ISINmrvMasterTable.Columns.Add("Series", Type.GetType("System.String"))


    End Sub


    ''' <summary>
    ''' Four Int32 columns follow ISIN. Assigning an empty string to any of them raises an
    ''' ArgumentException, so a missing id must be written as DBNull.Value.
    ''' </summary>
    Sub CreateISIN_NSE_BSE_table()
        ISINmasTable1.Columns.Add("ISIN", Type.GetType("System.String"))
        ISINmasTable1.Columns.Add("Token", Type.GetType("System.Int32"))
        ISINmasTable1.Columns.Add("ActiveScrip", Type.GetType("System.Int32"))
        ISINmasTable1.Columns.Add("Scripcode", Type.GetType("System.Int32"))
        ISINmasTable1.Columns.Add("Token_MCXSX_CM", Type.GetType("System.Int32"))
    End Sub


    ''' <summary>
    ''' Scripcode comes first here (ordinal 0) with ISIN at ordinal 1, while in SCRIPmasTable ISIN
    ''' is at ordinal 5. Read these two tables by name, not by a shared ordinal.
    ''' </summary>
    Sub CreateISINtable()
        ISINmasTable.Columns.Add("Scripcode", Type.GetType("System.Int32"))
        ISINmasTable.Columns.Add("ISIN", Type.GetType("System.String"))
        ISINmasTable.Columns.Add("ScripRefKey", System.Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Holds just Scripcode (Int32) and ISIN, the same first two columns as ISINmasTable but
    ''' without ScripRefKey.
    ''' </summary>
    Sub CreateBSE_ISIN_table()
        ISINBSETable.Columns.Add("Scripcode", Type.GetType("System.Int32"))
        ISINBSETable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' A single text column, so each row carries one string.
    ''' </summary>
    Sub RowsGenerated()
        FilesTable.Columns.Add("FileRows", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Same one-column text shape as FilesTable, with the column named ErrorRows.
    ''' </summary>
    Sub ErrorGenerated()
        ErrorTable.Columns.Add("ErrorRows", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Token, Scripcode and MCXToken are Int32 while Haircut stays text, so "12.5" keeps its
    ''' decimal form. A row keyed by only one of the ids needs DBNull, not "", in the other two.
    ''' </summary>
    Sub HaircutGenerated()
        HaircutTable.Columns.Add("Token", Type.GetType("System.Int32"))
        HaircutTable.Columns.Add("Haircut", Type.GetType("System.String"))
        HaircutTable.Columns.Add("Scripcode", Type.GetType("System.Int32"))
        HaircutTable.Columns.Add("MCXToken", Type.GetType("System.Int32"))
        HaircutTable.Columns.Add("Segment", Type.GetType("System.String"))
        HaircutTable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' One text column, so a count stored here is a string and has to be parsed before it is
    ''' compared.
    ''' </summary>
    Sub CreateInvestorClientTable()
        InvestorClientTable.Columns.Add("InvestorClientCount", Type.GetType("System.String"))
    End Sub
    ''' <summary>
    ''' Three text columns that put AccountID beside NSEExchAccountID and NFOExchAccountID.
    ''' </summary>
    Sub CreateAcctExchAcctID()

        AcctExchAcctTable.Columns.Add("AccountID", Type.GetType("System.String"))
        AcctExchAcctTable.Columns.Add("NSEExchAccountID", Type.GetType("System.String"))
        AcctExchAcctTable.Columns.Add("NFOExchAccountID", Type.GetType("System.String"))

    End Sub

    ''' <summary>
    ''' LotSize is text here, though most contract layouts use Int32, while Token, StrikePrice and
    ''' Precision are Int32. UniqueIdentifier comes first, ahead of Token.
    ''' </summary>
    Sub CreateDGCXContracttable()
        DGCXContractTable.Columns.Add("UniqueIdentifier", Type.GetType("System.String"))
        DGCXContractTable.Columns.Add("Token", Type.GetType("System.Int32"))
        DGCXContractTable.Columns.Add("RecordType", Type.GetType("System.String"))
        DGCXContractTable.Columns.Add("ContractCode", Type.GetType("System.String"))
        DGCXContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        DGCXContractTable.Columns.Add("StrikePrice", Type.GetType("System.Int32"))
        DGCXContractTable.Columns.Add("OptionType", Type.GetType("System.String"))
        DGCXContractTable.Columns.Add("LotSize", Type.GetType("System.String"))
        DGCXContractTable.Columns.Add("Precision", Type.GetType("System.Int32"))
    End Sub

    ''' <summary>
    ''' ClosingPrice is text, so "1050.00" keeps its trailing zeros and sorts as text unless it is
    ''' parsed.
    ''' </summary>
    Function CreateBhavcopyTable()
        BhavcopyTable.Columns.Add("Symbol", Type.GetType("System.String"))
        BhavcopyTable.Columns.Add("Series", Type.GetType("System.String"))
        BhavcopyTable.Columns.Add("ClosingPrice", Type.GetType("System.String"))
    End Function

    ''' <summary>
    ''' All five columns are text, Token included, unlike the Int32 Token in SecurityTable.
    ''' </summary>
    Function CreateSLBMContracttable()
        SLBMContractTable.Columns.Add("Token", Type.GetType("System.String"))
        SLBMContractTable.Columns.Add("Symbol", Type.GetType("System.String"))
        SLBMContractTable.Columns.Add("Series", Type.GetType("System.String"))
        SLBMContractTable.Columns.Add("ExpiryDate", Type.GetType("System.String"))
        SLBMContractTable.Columns.Add("ISIN", Type.GetType("System.String"))
    End Function
    ''' <summary>
    ''' TradeNo is Int64, so trade numbers above Int32's 2147483647 still fit. TradeQty is Double,
    ''' so storing "15" gives 15.0, while a non-numeric quantity raises an ArgumentException.
    ''' TradePrice and TradeAmt stay text.
    ''' </summary>
    Function CreateSLBMFirstLegTransactions()
        SLBMFirstLegTransactions.Columns.Add("TradeNo", Type.GetType("System.Int64"))
        SLBMFirstLegTransactions.Columns.Add("BuySell", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("SettlementType", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("SettlementNo", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("UserId", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("AccountId", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("Symbol", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("Series", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("Expirydate", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("TradeQty", Type.GetType("System.Double"))
        SLBMFirstLegTransactions.Columns.Add("TradePrice", Type.GetType("System.String"))
        SLBMFirstLegTransactions.Columns.Add("TradeAmt", Type.GetType("System.String"))
    End Function
    ''' <summary>
    ''' Uses the same Int64 TradeNo and Double TradeQty as the first-leg table. It has
    ''' ReceivingDelivering in place of BuySell, no UserId, and keeps LendingPrice and TotalAmt as
    ''' text.
    ''' </summary>
    Function CreateSLBMReverseLegTransactions()
        SLBMReverseLegTransactions.Columns.Add("TradeNo", Type.GetType("System.Int64"))
        SLBMReverseLegTransactions.Columns.Add("ReceivingDelivering", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("SettlementType", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("SettlementNo", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("AccountId", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("Symbol", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("Series", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("Expirydate", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("TradeQty", Type.GetType("System.Double"))
        SLBMReverseLegTransactions.Columns.Add("LendingPrice", Type.GetType("System.String"))
        SLBMReverseLegTransactions.Columns.Add("TotalAmt", Type.GetType("System.String"))
    End Function
    ''' <summary>
    ''' Every column is text, TradeNo and TradeQty included, so sorting by TradeNo here is lexical:
    ''' "10" comes before "9". Values copied from the leg tables become strings, so 15.0 is stored
    ''' as "15".
    ''' </summary>
    Function CreateSLBMSumaryReport()
        SLBMSummaryReport.Columns.Add("TradeNo", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("ReceivingDelivering", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("SettlementType", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("AccountId", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("Symbol", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("Series", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("Expirydate", Type.GetType("System.String"))
        SLBMSummaryReport.Columns.Add("TradeQty", Type.GetType("System.String"))
    End Function


    ''' <summary>
    ''' All five columns are text, so Multiplier and TradingLot must be parsed before any
    ''' arithmetic.
    ''' </summary>
    Function CreateACEContracttable()
        ACEContractTable.Columns.Add("UniqueIdentifier", Type.GetType("System.String"))
        ACEContractTable.Columns.Add("TradingLot", Type.GetType("System.String"))
        ACEContractTable.Columns.Add("TradingUnit", Type.GetType("System.String"))
        ACEContractTable.Columns.Add("SecurityTypeName", Type.GetType("System.String"))
        ACEContractTable.Columns.Add("Multiplier", Type.GetType("System.String"))
    End Function
    ''' <summary>
    ''' Both columns are text, so comparing FileSize values needs parsing first.
    ''' </summary>
    Function CreateContractSize()
        ContractSizeTable.Columns.Add("ContractFileName", Type.GetType("System.String"))
        ContractSizeTable.Columns.Add("FileSize", Type.GetType("System.String"))
    End Function
    ''' <summary>
    ''' A single text column for error descriptions.
    ''' </summary>
    Function CreateErrorList()
        ErrorListTable.Columns.Add("ErrorDesp", Type.GetType("System.String"))
    End Function
    ''' <summary>
    ''' Like the fields above, these are declared without instances. No routine in this module adds
    ''' columns to them, so their layout is whatever the assigned table brings.
    ''' </summary>
    Public ps03_source_file_dt, bse_CDContractTable_Interoperability As DataTable
    Public ps03_source_file_ds, bse_CDContractSet_Interoperability As DataSet
    Public EquityContractTable_Interoperability As DataTable
    Public EquityContractSet_Interoperability As DataSet
    Public CD_Applicable_Contract_Table, FO_Applicable_Contract_Table As DataTable
    Public CD_Applicable_Contract_Set, FO_Applicable_Contract_Set As DataSet
    ''' <summary>
    ''' Builds the generic all-text table that file rows are split into; its width comes from
    ''' col_size, and only this routine builds the table itself.
    ''' </summary>
    Sub Create_FileToDataTable(ByVal col_size As Integer)

        ' The If branch is empty, so only an existing table has its reference cleared. Either way
        ' the field is reassigned below, and any code that still holds the old DataTable keeps its
        ' columns and rows.
        If File_To_DataTable Is Nothing Then
        Else
            File_To_DataTable = Nothing
        End If

        ' A new instance on every call, so this routine can run again and again without the
        ' duplicate-name failure the other Create routines would hit.
        File_To_DataTable = New DataTable

        ' Adds three columns beyond col_size, and the loop's inclusive upper bound adds one more.
        Dim input_cols_count As Integer = col_size + 3

        ' The bound 0 To input_cols_count is inclusive, so col_size = 5 gives input_cols_count = 8
        ' and columns Column0 through Column8, nine in all. A col_size of -4 gives a bound of -1,
        ' so the loop body never runs and the table has no columns.
        For i As Integer = 0 To input_cols_count
            ' Names come only from the index, so they are unique within the new table and
            ' Columns.Add cannot hit a duplicate name here. A short row's missing fields read as
            ' blank, as the checks that test for DBNull treat them.
            File_To_DataTable.Columns.Add("Column" & i, Type.GetType("System.String")).DefaultValue = ""
        Next

    End Sub
End Module
