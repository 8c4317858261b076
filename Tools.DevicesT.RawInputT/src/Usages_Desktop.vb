
''' <summary>
''' Two Integer-backed enums give names to numeric HID usage IDs: one for desktop input (pointers,
''' keyboards, axes, system and display keys) and one for game controls. Every member except the
''' zero one carries a UsageTypeAttribute that names its usage kind, such as a collection, a dynamic
''' value or a one-shot control. The same number means different things in different enums; for
''' example, &amp;H30 is X here but GunBolt in Usages_GameControls. So a raw usage value only makes
''' sense once the right enum is chosen.
''' </summary>
Public Enum Usages_GenericDesktopControls As Integer
    ''' <summary>
    ''' Undefined
    ''' </summary>
    Undefined = 0

    <UsageTypeAttribute([UsageTypes].PhysicalCollection)>
    Pointer = 1

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Mouse = 2

    ''' <summary>
    ''' No member has the value 3, so a usage of 3 cast to this enum fails Enum.IsDefined and its
    ''' ToString returns "3" rather than a name.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Joystick = 4

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Gamepad = 5

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Keyboard = 6

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Keypad = 7

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    MultiAxisController = 8

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    TabletPCSystemControls = 9


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Other Usages - 0x0030-0x003e
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    X = &H30

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Y = &H31

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Z = &H32

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Rx = &H33

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Ry = &H34

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Rz = &H35

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Slider = &H36

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Dial = &H37

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Wheel = &H38


    ''' <summary>
    ''' Dynamic Value
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    HatSwitch = &H39


    ''' <summary>
    ''' CountedBuffer (&amp;H3A, 58) breaks the run of dynamic-value tags from &amp;H30 to &amp;H3B,
    ''' so code that goes by the tag rather than the number range treats it as a collection.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    CountedBuffer = &H3A

    '''<summary>
    ''' Dynamic Value
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    ByteCount = &H3B

    ''' <summary>
    ''' MotionWakeup (&amp;H3C, 60) is the only one-shot control in the &amp;H30 to &amp;H3E block;
    ''' Start and Select after it are on/off controls.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    MotionWakeup = &H3C


    ''' <summary>
    ''' Select is a Visual Basic keyword, which is why the member below has to be declared in
    ''' brackets as [Select].
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    Start = &H3D

    '''<summary>
    ''' On/Off Control
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    [Select] = &H3E


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Vector normalized - 0x0040-0x0046
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vx = &H40

    ''' <summary>
    ''' The vector members take &amp;H40 through &amp;H46 (64 to 70). &amp;H3F (63) has no member,
    ''' so the values jump from Select at &amp;H3E straight to Vx.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vy = &H41

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vz = &H42

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vbrx = &H43

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vbry = &H44

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vbrz = &H45

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Vno = &H46


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Generic and feature - 0x0047-0x0048
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    <UsageTypeAttribute([UsageTypes].DynamicValue Or [UsageTypes].DynamicFlag)>
    FeatureNotification = &H47

    ''' <summary>
    ''' FeatureNotification above is the only member in this file tagged with two kinds joined by
    ''' Or, so an equality test against DynamicValue alone is not the same as testing for that kind.
    ''' After this member (&amp;H48, 72), values &amp;H49 through &amp;H7F (73 to 127) have no
    ''' members, and the next one is SystemControl at &amp;H80 (128).
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    ResolutionMultiplier = &H48


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x System Controls - 0x0080-0x00b7
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    SystemControl = &H80

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemPowerDown = &H81

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemSleep = &H82

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemWakeUp = &H83

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemContextMenu = &H84

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemMainMenu = &H85

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemAppMenu = &H86

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemMenuHelp = &H87

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemMenuExit = &H88

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemMenuSelect = &H89

    ''' <summary>
    ''' The four menu-direction members, &amp;H8A to &amp;H8D (138 to 141), are the only retrigger
    ''' controls in this file, so grouping by tag separates them from the one-shot system keys
    ''' around them.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].ReTriggerControl)>
    SystemMenuRight = &H8A

    <UsageTypeAttribute([UsageTypes].ReTriggerControl)>
    SystemMenuLeft = &H8B

    <UsageTypeAttribute([UsageTypes].ReTriggerControl)>
    SystemMenuUp = &H8C

    <UsageTypeAttribute([UsageTypes].ReTriggerControl)>
    SystemMenuDown = &H8D

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemColdRestart = &H8E

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemWarmRestart = &H8F

    ''' <summary>
    ''' The D-pad members &amp;H90 to &amp;H93 are on/off controls. &amp;H94 through &amp;H9F (148
    ''' to 159) have no members before SystemDock at &amp;HA0 (160).
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    DPadUp = &H90

    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    DPadDown = &H91

    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    DPadRight = &H92

    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    DPadLeft = &H93

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDock = &HA0

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemUndock = &HA1

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemSetup = &HA2

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemBreak = &HA3

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDebuggerBreak = &HA4

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    ApplicationBreak = &HA5

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    ApplicationDebuggerBreak = &HA6

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemSpeakerMute = &HA7

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemHibernate = &HA8

    ''' <summary>
    ''' &amp;HA9 through &amp;HAF (169 to 175) have no members. The display members run from
    ''' &amp;HB0 to &amp;HB7 (176 to 183), and &amp;HB7 is the highest value in this enum.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayInvert = &HB0

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayInternal = &HB1

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayExternal = &HB2

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayBoth = &HB3

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayDual = &HB4

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayToggleIntExt = &HB5

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplaySwapPrimarySecondary = &HB6

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    SystemDisplayLCDAutoscale = &HB7
End Enum

''' <summary>
''' The zero member here is named Unidentified, while Usages_GenericDesktopControls and
''' Usages_Digitizer name it Undefined. Code that looks members up by name must use each enum's own
''' spelling. As with every enum, zero is also the value of an unset field of this type.
''' </summary>
Public Enum Usages_GameControls As Integer
    ''' <summary>
    ''' Undefined
    ''' </summary>
    Unidentified = 0

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    GameController3D = 1

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Pinball = 2

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Gun = 3

    ''' <summary>
    ''' &amp;H04 through &amp;H1F have no members, so PointOfView (&amp;H20, 32) is the next value
    ''' after Gun at 3.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].PhysicalCollection)>
    PointOfView = &H20

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    TurnRightLeft = &H21

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    PitchForwardBackward = &H22

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    RollRightLeft = &H23

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    MoveRightLeft = &H24

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    MoveForwardBackward = &H25

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    MoveUpDown = &H26

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    LeanRightLeft = &H27

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    LeanForwardBackward = &H28

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    HeightOfPOV = &H29

    ''' <summary>
    ''' Flipper, SecondaryFlipper and Bump are the only momentary controls in this enum.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    Flipper = &H2A

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    SecondaryFlipper = &H2B

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    Bump = &H2C

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    NewGame = &H2D

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    ShootBall = &H2E

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    Player = &H2F

    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    GunBolt = &H30

    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    GunClip = &H31

    ''' <summary>
    ''' GunSelector is tagged as a named array, and the three members after it (&amp;H33 to
    ''' &amp;H35, 51 to 53) are tagged as selectors. GunSafety at &amp;H36 is an on/off control
    ''' again.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].NamedArray)>
    GunSelector = &H32

    <UsageTypeAttribute([UsageTypes].Selector)>
    GunSingleShot = &H33

    <UsageTypeAttribute([UsageTypes].Selector)>
    GunBurst = &H34

    <UsageTypeAttribute([UsageTypes].Selector)>
    GunAutomatic = &H35

    <UsageTypeAttribute([UsageTypes].OnOffControl)>
    GunSafety = &H36

    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    GamepadFireJump = &H37

    ''' <summary>
    ''' No member has &amp;H38 (56), so GamepadFireJump (&amp;H37) and GamepadTrigger (&amp;H39) are
    ''' not adjacent values.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    GamepadTrigger = &H39
End Enum
