' Lists master kinds numbered implicitly from 0 in declared order, so reordering members changes
' their values.
Namespace Old
''' <summary>
''' マスターの種別
''' </summary>
Public Enum MasterType As Integer
    Group = 0
    Job
    Tantou
    ContactFolder
    OfficialType
    ProductGroup
    NounyuLimit
    NounyuBasyo
    YuukouLimit
    ShiharaiJyouken
    JyuchuKakudo
    DepositType
    BusinessType
    NegotiateType
End Enum

End Namespace
