
''' <summary>
''' Lists the magnetic stripe reader usages, with explicit jumps in value: Undefined is 0,
''' MSRDeviceReadOnly is 1, the length members start at 17 and the data members start at 32. Each
''' track member combines Selector, DynamicFlag and StaticFlag with Or instead of carrying a single
''' UsageTypes value.
''' </summary>
Public Enum Usages_MSRDevices

#Region " MSR Devices (Magnetic Stripe Reader) [ HID Table 19 ]"

    ''' <remarks>
    ''' The device is not defined.
    ''' </remarks>
    Undefined

    <UsageType(UsageTypes.ApplicationCollection)>
    MSRDeviceReadOnly

    ''' <summary>
    ''' Pinned to 17, so the four length members take 17 to 20.
    ''' </summary>
    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    Track1Length = 17

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    Track2Length

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    Track3Length

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    TrackJISLength

    ''' <summary>
    ''' Pinned to 32, so the four per-track data members follow at 33 to 36.
    ''' </summary>
    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    TrackData = 32

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    Track1Data

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    Track2Data

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    Track3Data

    <UsageType(UsageTypes.Selector Or UsageTypes.DynamicFlag Or UsageTypes.StaticFlag)>
    TrackJISData

#End Region

End Enum
