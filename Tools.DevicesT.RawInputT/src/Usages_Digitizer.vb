''' <summary>
''' Digitizer usage IDs are given names here: tablets, pens, touch devices, and the values and
''' switches they report. Every member except Undefined is tagged with its usage kind through
''' UsageTypeAttribute. The members fall into blocks: application collections from 1 to 13, logical
''' collections from &amp;H20 to &amp;H22, then values and controls from &amp;H30 up to &amp;H46
''' (70). BatteryStrength here is &amp;H3B (59), while Usages_GenericDeviceControls has a
''' BatteryStrength at &amp;H20 (32). So the same name, like the same number, only makes sense
''' together with its enum.
''' </summary>
Public Enum Usages_Digitizer As Integer

    ''' <summary>
    ''' Undefined
    ''' </summary>
    Undefined = 0


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Application Collection - 0x0001-0x000d
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Digitizer = 1

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Pen = 2

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    LightPen = 3

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    TouchScreen = 4

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    TouchPad = 5

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    WhiteBoard = 6

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    CoordinateMeasuringMachine = 7

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Digitizer3D = 8

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    StereoPlotter = 9

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    ArticulatedArm = 10

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    Armature = 11

    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    MultiplePointDigitizer = 12

    ''' <summary>
    ''' FreeSpaceWand at 13 is the last application collection. &amp;HE through &amp;H1F (14 to 31)
    ''' have no members before Stylus at &amp;H20 (32).
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].ApplicationCollection)>
    FreeSpaceWand = 13


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Logical Collection - 0x0020-0x0022
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    Stylus = &H20

    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    Puck = &H21

    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    Finger = &H22


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Values and Controls - 0x0030-0x0038
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    '''''''''''''''''''''''''''''''''''''''''''''''      
    'Dynamic Values
    '''''''''''''''''''''''''''''''''''''''''''''''      
    ''' <summary>
    ''' Defines tip pressure
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    TipPressure = &H30

    ''' <summary>
    ''' defines barrel pressure
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    BarrelPressure = &H31


    ''' <summary>
    ''' Momentary Controls (on down, off up)
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    InRange = &H32

    ''' <summary>
    ''' Touch is tagged as a momentary control, but Untouch below it is a one-shot control, so code
    ''' grouping by tag will not find the two in the same kind.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    Touch = &H33


    ''' <summary>
    ''' One Shot Controls (sent once)
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    Untouch = &H34

    <UsageTypeAttribute([UsageTypes].OneShotControl)>
    Tap = &H35


    ''' <summary>
    ''' Dynamic Value
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Quality = &H36

    ''' <summary>
    ''' Momentary Control 
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    DataValid = &H37

    ''' <summary>
    ''' Dynamic Value
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    TransducerIndex = &H38


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'x Collections, Values and Controls - 0x0039-0x0046
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    TabletFunctionKeys = &H39

    ''' <summary>
    ''' TabletFunctionKeys and ProgramChangeKeys (&amp;H39 and &amp;H3A, 57 and 58) are logical
    ''' collections placed inside the run of values and controls, so the number range alone does not
    ''' tell which kind a member is.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].LogicalCollection)>
    ProgramChangeKeys = &H3A

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    BatteryStrength = &H3B

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    Invert = &H3C

    ''' <summary>
    ''' XTilt through Twist, &amp;H3D to &amp;H41 (61 to 65), are dynamic values. Every member from
    ''' TipSwitch (&amp;H42) to TabletPick (&amp;H46) is a momentary control.
    ''' </summary>
    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    XTilt = &H3D

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    YTilt = &H3E

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Azimuth = &H3F

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Altitude = &H40

    <UsageTypeAttribute([UsageTypes].DynamicValue)>
    Twist = &H41

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    TipSwitch = &H42

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    SecondaryTipSwitch = &H43

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    BarrelSwitch = &H44

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    Eraser = &H45

    <UsageTypeAttribute([UsageTypes].MomentaryControl)>
    TabletPick = &H46
End Enum
