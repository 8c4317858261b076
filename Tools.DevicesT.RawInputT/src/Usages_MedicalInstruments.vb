
''' <summary>
''' Lists the medical instrument usages in blocks that start at the explicit values 32, 64, 96, 112,
''' 128 and 160. Members between two pins count up by one from the last pinned value. Undefined is 0
''' and MedicalUltrasound, the one ApplicationCollection member, is 1.
''' </summary>
Public Enum Usages_MedicalInstruments

#Region " Medical Instruments [ HID Table 25 ]"

    Undefined

    ''' <remarks>
    ''' Ultrasound diagnostic equipment
    ''' </remarks>
    <UsageType(UsageTypes.ApplicationCollection)>
    MedicalUltrasound

    ''' <summary>
    ''' VCRAcquisition and FreezeThaw are OnOffControl at 32 and 33. The six one-shot members after
    ''' them take 34 to 39.
    ''' </summary>
    <UsageType(UsageTypes.OnOffControl)>
    VCRAcquisition = 32

    <UsageType(UsageTypes.OnOffControl)>
    FreezeThaw

    <UsageType(UsageTypes.OneShotControl)>
    ClipStore

    <UsageType(UsageTypes.OneShotControl)>
    Update

    <UsageType(UsageTypes.OneShotControl)>
    [Next]

    <UsageType(UsageTypes.OneShotControl)>
    Save

    <UsageType(UsageTypes.OneShotControl)>
    Print

    <UsageType(UsageTypes.OneShotControl)>
    MicrophoneEnable

    ''' <summary>
    ''' The linear controls start at 64, so Cine through Depth take 64 to 68.
    ''' </summary>
    <UsageType(UsageTypes.LinearControl)>
    Cine = 64

    <UsageType(UsageTypes.LinearControl)>
    TransmitPower

    <UsageType(UsageTypes.LinearControl)>
    Volume

    <UsageType(UsageTypes.LinearControl)>
    Focus

    <UsageType(UsageTypes.LinearControl)>
    Depth

    <UsageType(UsageTypes.LinearControl)>
    SoftStepPrimary = 96

    <UsageType(UsageTypes.LinearControl)>
    SoftStepSecondary

    <UsageType(UsageTypes.LinearControl)>
    DepthGainCompensation = 112

    ''' <summary>
    ''' From 128 the members alternate: each OneShotControl select is followed by a LinearControl
    ''' adjust one higher. For example, ZoomSelect is 128 and ZoomAdjust is 129, and the run ends
    ''' with Mode2DAdjust at 137.
    ''' </summary>
    <UsageType(UsageTypes.OneShotControl)>
    ZoomSelect = 128

    <UsageType(UsageTypes.LinearControl)>
    ZoomAdjust

    <UsageType(UsageTypes.OneShotControl)>
    SpectralDopplerModeSelect

    <UsageType(UsageTypes.LinearControl)>
    SpectralDopplerAdjust

    <UsageType(UsageTypes.OneShotControl)>
    ColorDopplerModeSelect

    <UsageType(UsageTypes.LinearControl)>
    ColorDopplerAdjust

    <UsageType(UsageTypes.OneShotControl)>
    MotionModeSelect

    <UsageType(UsageTypes.LinearControl)>
    MotionModeAdjust

    <UsageType(UsageTypes.OneShotControl)>
    Mode2DSelect

    <UsageType(UsageTypes.LinearControl)>
    Mode2DAdjust

    <UsageType(UsageTypes.OneShotControl)>
    SoftControlSelect = 160

    ''' <summary>
    ''' SoftControlAdjust is 161, the highest value in the enum.
    ''' </summary>
    <UsageType(UsageTypes.LinearControl)>
    SoftControlAdjust

#End Region

End Enum
