''' <summary>
''' Field ids of the TPlant uploads of modRequest.CoverOrderLimits. edtKey and edtData carry the segment and
''' the token, sent elsewhere as 63001 and 10100 (modRequest.MarginAndCollateralMaster, CollateralMultiplier, ThrottleAndOpenInterest); TokenNo is that token
''' too; DeviceId carries "row,total" as 32760 does in the other uploads. The ids from Amount on
''' are in the range 65001-65013, which no other request uses.
''' </summary>
Public Enum OMFieldId
    edtKey = 63001
    edtData = 10100
    TokenNo = 10100
    DeviceId = 32760
    Amount = 65001
    VarMargin = 65002
    MarginPercentage = 65003
    AddMargin = 65004
    SpreadMargin = 65005
    DayVolume = 65006
    TriggerPercentage = 65007
    BasedOn = 65008
    TriggerVariationA = 65009
    TriggerVariationB = 65010
    AddShiftCircuitLimit = 65011
    PermittedTotalTriggerPer = 65012
    RejectQuntity = 65013
End Enum
