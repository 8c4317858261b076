''' <summary>
''' Generic device control usage IDs (battery, wireless and security-code events) are given names
''' here. Every member other than Unidentified starts at &amp;H20 (32) or above and is tagged as
''' either a dynamic value or a one-shot control.
''' </summary>
Public Enum Usages_GenericDeviceControls As Integer

    ''' <summary>
    ''' Undefined
    ''' </summary>
    Unidentified = 0

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    BatteryStrength = &H20

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    WirelessChannel = &H21

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    WirelessID = &H22

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    DiscoverWirelessControl = &H23

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SecurityCodeCharacterEntered = &H24

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SecurityCodeCharacterErased = &H25

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SecurityCodeCleared = &H26
End Enum
