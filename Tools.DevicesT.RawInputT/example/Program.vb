''' <summary>
''' Prints the member and kinds of one code in one usage table: UsageLookup KeyboardKeypad 4
''' prints "A: Selector". The code is decimal, or hexadecimal after 0x.
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: UsageLookup TABLE CODE, e.g. UsageLookup KeyboardKeypad 4 or UsageLookup GenericDesktopControls 0x30")
            Return 2
        End If

        ' Builds the enum's full name as the namespace of UsageTypes plus "Usages_" plus the table
        ' argument, and looks for it in the same assembly. The final True ignores case, so
        ' "keyboardkeypad" still finds Usages_KeyboardKeypad, and False returns Nothing instead of
        ' throwing when no type matches.
        Dim table = GetType(UsageTypes).Assembly.GetType(GetType(UsageTypes).Namespace & ".Usages_" & args(0), False, True)
        If table Is Nothing OrElse Not table.IsEnum Then
            Console.Error.WriteLine("No usage table is named " & args(0) & ".")
            Return 1
        End If

        Dim code As Integer
        Dim parsed As Boolean
        If args(1).StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            ' Substring(2) drops the "0x" prefix before the hex parse, so "0x30" gives 48.
            parsed = Integer.TryParse(args(1).Substring(2), Globalization.NumberStyles.HexNumber, Nothing, code)
        Else
            parsed = Integer.TryParse(args(1), code)
        End If
        If Not parsed OrElse Not [Enum].IsDefined(table, code) Then
            Console.Error.WriteLine(table.Name & " has no member for code " & args(1) & ".")
            Return 1
        End If

        Dim name = [Enum].GetName(table, code)
        ' The kinds come from the UsageTypeAttribute on the member's field. Because UsageTypes is
        ' a Flags enum, several kinds print as comma-separated names.
        Dim tag = CType(Attribute.GetCustomAttribute(table.GetField(name), GetType(UsageTypeAttribute)), UsageTypeAttribute)
        Console.WriteLine(name & ": " & If(tag Is Nothing, "no kind", tag.Types.ToString()))
        Return 0
    End Function

End Module
