''' <summary>
''' Checks the Usages_ tables in three ways. Casting a code to a table and calling ToString gives
''' the member's name, a code with no member prints as its plain number, and the UsageTypeAttribute
''' on a member's field gives its kinds. TagOf is the shared helper that reads that attribute back
''' by reflection. When a member has several kinds, the test checks each bit with HasFlag instead of
''' comparing the whole value, and it also checks that unexpected bits are absent.
''' </summary>
Public Class UsagesTests

    Private Shared Function TagOf(ByVal member As [Enum]) As UsageTypeAttribute
        ' The field is looked up by the member's ToString name, so this works only for values that
        ' are named members.
        Dim field = member.GetType().GetField(member.ToString())
        Return CType(Attribute.GetCustomAttribute(field, GetType(UsageTypeAttribute)), UsageTypeAttribute)
    End Function

    <Fact>
    Public Sub ReportedCodesConvertToTheNamedMemberOfEachTable()
        Assert.Equal("X", CType(&H30, Usages_GenericDesktopControls).ToString())
        Assert.Equal("SystemDock", CType(&HA0, Usages_GenericDesktopControls).ToString())
        Assert.Equal("GamepadTrigger", CType(&H39, Usages_GameControls).ToString())
        Assert.Equal("TipSwitch", CType(&H42, Usages_Digitizer).ToString())
        Assert.Equal("BatteryStrength", CType(&H20, Usages_GenericDeviceControls).ToString())
        Assert.Equal("A", CType(4, Usages_KeyboardKeypad).ToString())
        Assert.Equal("Q", CType(20, Usages_KeyboardKeypad).ToString())
        Assert.Equal("R", CType(21, Usages_KeyboardKeypad).ToString())
        Assert.Equal("D0", CType(39, Usages_KeyboardKeypad).ToString())
        Assert.Equal("LeftControl", CType(224, Usages_KeyboardKeypad).ToString())
        Assert.Equal("CapsLock", CType(2, Usages_LEDs).ToString())
        Assert.Equal("Track1Length", CType(17, Usages_MSRDevices).ToString())
        Assert.Equal("Track1Data", CType(33, Usages_MSRDevices).ToString())
        Assert.Equal("ZoomAdjust", CType(129, Usages_MedicalInstruments).ToString())
    End Sub

    <Fact>
    Public Sub CodesWithNoMemberStayUnnamed()
        ' &H94 is 148; with no member at that value, ToString falls back to the decimal digits.
        Assert.Equal("148", CType(&H94, Usages_GenericDesktopControls).ToString())
        Assert.False([Enum].IsDefined(GetType(Usages_GenericDesktopControls), &H94))
    End Sub

    <Fact>
    Public Sub TagsGiveEachMembersKinds()
        Assert.Equal(UsageTypes.Selector, TagOf(Usages_KeyboardKeypad.A).Types)
        Assert.Equal(UsageTypes.DynamicValue, TagOf(Usages_GenericDesktopControls.Slider).Types)

        Dim feature = TagOf(Usages_GenericDesktopControls.FeatureNotification).Types
        Assert.True(feature.HasFlag(UsageTypes.DynamicValue))
        Assert.True(feature.HasFlag(UsageTypes.DynamicFlag))
        Assert.False(feature.HasFlag(UsageTypes.StaticFlag))

        Dim track = TagOf(Usages_MSRDevices.Track1Length).Types
        Assert.True(track.HasFlag(UsageTypes.Selector))
        Assert.True(track.HasFlag(UsageTypes.DynamicFlag))
        Assert.True(track.HasFlag(UsageTypes.StaticFlag))
        Assert.False(track.HasFlag(UsageTypes.DynamicValue))

        ' An untagged member yields Nothing here, not a zero UsageTypes value.
        Assert.Null(TagOf(Usages_LEDs.Unidentified))
    End Sub

End Class
