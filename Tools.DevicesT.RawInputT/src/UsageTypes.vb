''' <summary>
''' The kinds of a usage as the HID usage tables name them. A usage can be of several kinds at once,
''' so the values are single bits that combine with Or.
''' </summary>
<Flags>
Public Enum UsageTypes
    LinearControl = &H1
    OnOffControl = &H2
    MomentaryControl = &H4
    OneShotControl = &H8
    ReTriggerControl = &H10
    Selector = &H20
    StaticFlag = &H40
    DynamicFlag = &H80
    DynamicValue = &H100
    NamedArray = &H200
    ApplicationCollection = &H400
    LogicalCollection = &H800
    PhysicalCollection = &H1000
    UsageSwitch = &H2000
    UsageModifier = &H4000
End Enum
