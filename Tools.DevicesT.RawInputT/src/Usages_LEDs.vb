
''' <summary>
''' Maps each LED-page indicator usage to a numeric ID and tags it with a UsageType attribute that
''' says how the indicator is driven. Most members are OnOffControl, but the indicator-state, timing
''' and color members use Selector, DynamicValue, UsageSwitch or UsageModifier. No member has an
''' explicit value, so every ID is its position counted from Unidentified at 0. Inserting, removing
''' or reordering a member shifts every ID after it.
''' </summary>
Public Enum Usages_LEDs

#Region " LED [ HID Table 19 ]"

    ''' <summary>
    ''' Value 0, and the only member here with no UsageType attribute.
    ''' </summary>
    Unidentified

    <UsageType(UsageTypes.OnOffControl)>
    NumLock

    <UsageType(UsageTypes.OnOffControl)>
    CapsLock

    <UsageType(UsageTypes.OnOffControl)>
    ScrollLock

    <UsageType(UsageTypes.OnOffControl)>
    Compose

    <UsageType(UsageTypes.OnOffControl)>
    Kana

    <UsageType(UsageTypes.OnOffControl)>
    Power

    <UsageType(UsageTypes.OnOffControl)>
    Shift

    <UsageType(UsageTypes.OnOffControl)>
    DoNotDisturb

    <UsageType(UsageTypes.OnOffControl)>
    Mute

    <UsageType(UsageTypes.OnOffControl)>
    ToneEnable

    <UsageType(UsageTypes.OnOffControl)>
    HighCutFilter

    <UsageType(UsageTypes.OnOffControl)>
    LowCutFilter

    <UsageType(UsageTypes.OnOffControl)>
    EqualizerEnable

    <UsageType(UsageTypes.OnOffControl)>
    SoundFieldOn

    <UsageType(UsageTypes.OnOffControl)>
    SurroundOn

    <UsageType(UsageTypes.OnOffControl)>
    Repeat

    <UsageType(UsageTypes.OnOffControl)>
    Stereo

    <UsageType(UsageTypes.OnOffControl)>
    SamplingRateDetect

    <UsageType(UsageTypes.OnOffControl)>
    Spinning

    ''' <remarks>
    ''' Constant Angular Velocity
    ''' </remarks>
    <UsageType(UsageTypes.OnOffControl)>
    CAV

    ''' <remarks>
    ''' Constant Linear Velocity
    ''' </remarks>
    <UsageType(UsageTypes.OnOffControl)>
    CLV

    <UsageType(UsageTypes.OnOffControl)>
    RecordingFormatDetect

    <UsageType(UsageTypes.OnOffControl)>
    OffHook

    <UsageType(UsageTypes.OnOffControl)>
    Ring

    <UsageType(UsageTypes.OnOffControl)>
    MessageWaiting

    <UsageType(UsageTypes.OnOffControl)>
    DataMode

    <UsageType(UsageTypes.OnOffControl)>
    BatteryOperation

    <UsageType(UsageTypes.OnOffControl)>
    BatteryOK

    <UsageType(UsageTypes.OnOffControl)>
    BatteryLow

    <UsageType(UsageTypes.OnOffControl)>
    Speaker

    <UsageType(UsageTypes.OnOffControl)>
    HeadSet

    <UsageType(UsageTypes.OnOffControl)>
    Hold

    <UsageType(UsageTypes.OnOffControl)>
    Microphone

    <UsageType(UsageTypes.OnOffControl)>
    Coverage

    <UsageType(UsageTypes.OnOffControl)>
    NightMode

    <UsageType(UsageTypes.OnOffControl)>
    SendCalls

    <UsageType(UsageTypes.OnOffControl)>
    CallPickup

    <UsageType(UsageTypes.OnOffControl)>
    Conference

    <UsageType(UsageTypes.OnOffControl)>
    StandBy

    <UsageType(UsageTypes.OnOffControl)>
    CameraOn

    <UsageType(UsageTypes.OnOffControl)>
    CameraOff

    <UsageType(UsageTypes.OnOffControl)>
    OnLine

    <UsageType(UsageTypes.OnOffControl)>
    OffLine

    <UsageType(UsageTypes.OnOffControl)>
    Busy

    <UsageType(UsageTypes.OnOffControl)>
    Ready

    <UsageType(UsageTypes.OnOffControl)>
    PaperOut

    <UsageType(UsageTypes.OnOffControl)>
    PaperJam

    <UsageType(UsageTypes.OnOffControl)>
    Remote

    <UsageType(UsageTypes.OnOffControl)>
    Forward

    <UsageType(UsageTypes.OnOffControl)>
    Reverse

    ''' <summary>
    ''' The brackets let keywords such as Stop and Error serve as member names. The value is still
    ''' set by position, which puts Stop at 51 and Error at 57.
    ''' </summary>
    <UsageType(UsageTypes.OnOffControl)>
    [Stop]

    <UsageType(UsageTypes.OnOffControl)>
    Rewind

    <UsageType(UsageTypes.OnOffControl)>
    FastForward

    <UsageType(UsageTypes.OnOffControl)>
    Play

    <UsageType(UsageTypes.OnOffControl)>
    [Pause]

    <UsageType(UsageTypes.OnOffControl)>
    Record

    <UsageType(UsageTypes.OnOffControl)>
    [Error]

    ''' <summary>
    ''' UsageSelectedIndicator is 58 and UsageInUseIndicator is 59 by position. Both are tagged
    ''' UsageSwitch rather than OnOffControl.
    ''' </summary>
    <UsageType(UsageTypes.UsageSwitch)>
    UsageSelectedIndicator

    ''' <remarks>
    ''' Associated usage is the selector usage
    ''' </remarks>
    <UsageType(UsageTypes.UsageSwitch)>
    UsageInUseIndicator

    ''' <summary>
    ''' UsageMultiModeIndicator is 60 and is tagged UsageModifier. The five Selector members after
    ''' it run from IndicatorOn at 61 to IndicatorOff at 65.
    ''' </summary>
    <UsageType(UsageTypes.UsageModifier)>
    UsageMultiModeIndicator

    <UsageType(UsageTypes.Selector)>
    IndicatorOn

    <UsageType(UsageTypes.Selector)>
    IndicatorFlash

    <UsageType(UsageTypes.Selector)>
    IndicatorSlowBlink

    <UsageType(UsageTypes.Selector)>
    IndicatorFastBlink

    <UsageType(UsageTypes.Selector)>
    IndicatorOff

    ''' <summary>
    ''' The five timing members, 66 to 70, are DynamicValue rather than on/off controls, so they
    ''' carry a quantity instead of a state.
    ''' </summary>
    <UsageType(UsageTypes.DynamicValue)>
    FlashOnTime

    <UsageType(UsageTypes.DynamicValue)>
    SlowBlinkOnTime

    <UsageType(UsageTypes.DynamicValue)>
    SlowBlinkOffTime

    <UsageType(UsageTypes.DynamicValue)>
    FastBlinkOnTime

    <UsageType(UsageTypes.DynamicValue)>
    FastBlinkOffTime

    ''' <summary>
    ''' UsageIndicatorColor is 71 and is another UsageModifier. The three color Selectors follow it
    ''' at 72, 73 and 74.
    ''' </summary>
    <UsageType(UsageTypes.UsageModifier)>
    UsageIndicatorColor

    <UsageType(UsageTypes.Selector)>
    IndicatorRed

    <UsageType(UsageTypes.Selector)>
    IndicatorGreen

    <UsageType(UsageTypes.Selector)>
    IndicatorAmber

    ''' <summary>
    ''' GenericIndicator goes back to OnOffControl at 75, followed by SystemSuspend at 76.
    ''' </summary>
    <UsageType(UsageTypes.OnOffControl)>
    GenericIndicator

    ''' <remarks>
    ''' Goes into effect upon being set.
    ''' </remarks>
    <UsageType(UsageTypes.OnOffControl)>
    SystemSuspend

    ''' <summary>
    ''' ExternalPowerConnected is the last member, at 77. A usage appended after it takes 78 and
    ''' leaves every earlier ID unchanged.
    ''' </summary>
    <UsageType(UsageTypes.OnOffControl)>
    ExternalPowerConnected

#End Region

End Enum
