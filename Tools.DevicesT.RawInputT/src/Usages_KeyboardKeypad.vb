
''' <summary>
''' Values follow declaration order from 0 and change only at explicit assignments. Inserting,
''' removing or reordering a member moves every later code up to the next assigned one.
''' </summary>
Public Enum Usages_KeyboardKeypad

#Region " Keyboard/Keypad [ HID Table 12 ]"

    ''' <summary>
    ''' Code 0 reports no key at all. ErrorRollOver, POSTFail and ErrorUndefined take 1 to 3, so the
    ''' first letter lands on 4.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    ReservedNoEventIndicated

    ''' <remarks>
    ''' ErrorRollOver is a system-generated error condition resulting from too many simultaneous key depressions for the keyboard design to handle.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    ErrorRollOver

    ''' <remarks>
    ''' POSTFail is a system-generated error condition resulting from an internal failure detected by the keyboard during power-on self test.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    POSTFail

    ''' <remarks>
    ''' ErrorUndefined is a system-generated error condition resulting from any error not covered by other Error codes.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    ErrorUndefined

    ''' <summary>
    ''' A is 4 and each later letter adds one, so P comes out at 19.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    A

    <UsageType(UsageTypes.Selector)>
    B

    <UsageType(UsageTypes.Selector)>
    C

    <UsageType(UsageTypes.Selector)>
    D

    <UsageType(UsageTypes.Selector)>
    E

    <UsageType(UsageTypes.Selector)>
    F

    <UsageType(UsageTypes.Selector)>
    G

    <UsageType(UsageTypes.Selector)>
    H

    <UsageType(UsageTypes.Selector)>
    I

    <UsageType(UsageTypes.Selector)>
    J

    <UsageType(UsageTypes.Selector)>
    K

    <UsageType(UsageTypes.Selector)>
    L

    <UsageType(UsageTypes.Selector)>
    M

    <UsageType(UsageTypes.Selector)>
    N

    <UsageType(UsageTypes.Selector)>
    O

    <UsageType(UsageTypes.Selector)>
    P

    <UsageType(UsageTypes.Selector)>
    Q

    <UsageType(UsageTypes.Selector)>
    R = 21

    ''' <summary>
    ''' R is pinned to 21, right after Q at 20. S follows at 22.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    S

    <UsageType(UsageTypes.Selector)>
    T

    <UsageType(UsageTypes.Selector)>
    U

    <UsageType(UsageTypes.Selector)>
    V

    <UsageType(UsageTypes.Selector)>
    W

    <UsageType(UsageTypes.Selector)>
    X

    <UsageType(UsageTypes.Selector)>
    Y

    <UsageType(UsageTypes.Selector)>
    Z

    ''' <summary>
    ''' Digits run D1 = 30 through D9 = 38, with D0 last at 39, in the order of the keyboard row
    ''' rather than numeric order.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    D1

    <UsageType(UsageTypes.Selector)>
    D2

    <UsageType(UsageTypes.Selector)>
    D3

    <UsageType(UsageTypes.Selector)>
    D4

    <UsageType(UsageTypes.Selector)>
    D5

    <UsageType(UsageTypes.Selector)>
    D6

    <UsageType(UsageTypes.Selector)>
    D7

    <UsageType(UsageTypes.Selector)>
    D8

    <UsageType(UsageTypes.Selector)>
    D9

    <UsageType(UsageTypes.Selector)>
    D0

    <UsageType(UsageTypes.Selector)>
    Enter

    <UsageType(UsageTypes.Selector)>
    Escape

    <UsageType(UsageTypes.Selector)>
    DeleteBackspace

    <UsageType(UsageTypes.Selector)>
    Tab

    <UsageType(UsageTypes.Selector)>
    Spacebar

    <UsageType(UsageTypes.Selector)>
    Minus

    <UsageType(UsageTypes.Selector)>
    Equals

    <UsageType(UsageTypes.Selector)>
    OpenBrace

    <UsageType(UsageTypes.Selector)>
    CloseBrace

    <UsageType(UsageTypes.Selector)>
    Backslash

    ''' <remarks>
    ''' Keyboard Non-US # and ~(Typically near the Enter key in Europe)
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    Hash

    <UsageType(UsageTypes.Selector)>
    Semicolon

    <UsageType(UsageTypes.Selector)>
    GraveAccentAndDoubleGraveAccent

    <UsageType(UsageTypes.Selector)>
    GraveAccentAndTilde

    <UsageType(UsageTypes.Selector)>
    Comma

    <UsageType(UsageTypes.Selector)>
    Dot

    <UsageType(UsageTypes.Selector)>
    Slash

    ''' <summary>
    ''' CapsLock comes out at 57 (39H), ScrollLock at 71 (47H) and KeypadNumLockAndClear at 83
    ''' (53H). The locking-key remarks below cite these codes, so the counting above has to keep
    ''' them there.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    CapsLock

    <UsageType(UsageTypes.Selector)>
    F1

    <UsageType(UsageTypes.Selector)>
    F2

    <UsageType(UsageTypes.Selector)>
    F3

    <UsageType(UsageTypes.Selector)>
    F4

    <UsageType(UsageTypes.Selector)>
    F5

    <UsageType(UsageTypes.Selector)>
    F6

    <UsageType(UsageTypes.Selector)>
    F7

    <UsageType(UsageTypes.Selector)>
    F8

    <UsageType(UsageTypes.Selector)>
    F9

    <UsageType(UsageTypes.Selector)>
    F10

    <UsageType(UsageTypes.Selector)>
    F11

    <UsageType(UsageTypes.Selector)>
    F12

    <UsageType(UsageTypes.Selector)>
    PrintScreen

    <UsageType(UsageTypes.Selector)>
    ScrollLock

    <UsageType(UsageTypes.Selector)>
    Pause

    <UsageType(UsageTypes.Selector)>
    Insert

    <UsageType(UsageTypes.Selector)>
    Home

    <UsageType(UsageTypes.Selector)>
    PageUp

    <UsageType(UsageTypes.Selector)>
    DeleteForward

    <UsageType(UsageTypes.Selector)>
    [End]

    <UsageType(UsageTypes.Selector)>
    PageDown

    <UsageType(UsageTypes.Selector)>
    RightArrow

    <UsageType(UsageTypes.Selector)>
    LeftArrow

    <UsageType(UsageTypes.Selector)>
    DownArrow

    <UsageType(UsageTypes.Selector)>
    UpArrow

    <UsageType(UsageTypes.Selector)>
    KeypadNumLockAndClear

    <UsageType(UsageTypes.Selector)>
    KeypadSlash

    <UsageType(UsageTypes.Selector)>
    KeypadAsterisk

    <UsageType(UsageTypes.Selector)>
    KeypadMinus

    <UsageType(UsageTypes.Selector)>
    KeypadPlus

    <UsageType(UsageTypes.Selector)>
    KeypadENTER

    <UsageType(UsageTypes.Selector)>
    Keypad1

    <UsageType(UsageTypes.Selector)>
    Keypad2

    <UsageType(UsageTypes.Selector)>
    Keypad3

    <UsageType(UsageTypes.Selector)>
    Keypad4

    <UsageType(UsageTypes.Selector)>
    Keypad5

    <UsageType(UsageTypes.Selector)>
    Keypad6

    <UsageType(UsageTypes.Selector)>
    Keypad7

    <UsageType(UsageTypes.Selector)>
    Keypad8

    <UsageType(UsageTypes.Selector)>
    Keypad9

    <UsageType(UsageTypes.Selector)>
    Keypad0

    <UsageType(UsageTypes.Selector)>
    KeypadDot

    ''' <remarks>
    ''' Keyboard Non-US \ and | /(Typically near the Left-Shift key in AT-102), This scan code is supposed to be next to the right shift
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    Backslash2

    ''' <remarks>
    ''' This key is intended to cause an "application menu" to display near the current location of the cursor.
    ''' The application menu is a general context-sensitive menu respective to any given selection, and may include for example 
    ''' options like "properties" for a selected file or font, "Copy", or "Block Indent".
    ''' Windows 95/98 does not implement this key. It will generate normal ASCII codes to the application. (VK_APPS).
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    Application

    ''' <remarks>
    ''' Not intended to control the system power state.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    Power

    ''' <remarks>
    ''' Keypad Equal sign (Used on Mac Keyboards)
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    KeypadEquals

    ''' <summary>
    ''' F13 to F24 take 104 to 115, separate from F1 to F12 at 58 to 69.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    F13

    <UsageType(UsageTypes.Selector)>
    F14

    <UsageType(UsageTypes.Selector)>
    F15

    <UsageType(UsageTypes.Selector)>
    F16

    <UsageType(UsageTypes.Selector)>
    F17

    <UsageType(UsageTypes.Selector)>
    F18

    <UsageType(UsageTypes.Selector)>
    F19

    <UsageType(UsageTypes.Selector)>
    F20

    <UsageType(UsageTypes.Selector)>
    F21

    <UsageType(UsageTypes.Selector)>
    F22

    <UsageType(UsageTypes.Selector)>
    F23

    <UsageType(UsageTypes.Selector)>
    F24

    <UsageType(UsageTypes.Selector)>
    Execute

    <UsageType(UsageTypes.Selector)>
    Help

    <UsageType(UsageTypes.Selector)>
    Menu

    <UsageType(UsageTypes.Selector)>
    [Select]

    <UsageType(UsageTypes.Selector)>
    [Stop]

    <UsageType(UsageTypes.Selector)>
    Again

    <UsageType(UsageTypes.Selector)>
    Undo

    <UsageType(UsageTypes.Selector)>
    Cut

    <UsageType(UsageTypes.Selector)>
    Copy

    <UsageType(UsageTypes.Selector)>
    Paste

    <UsageType(UsageTypes.Selector)>
    Find

    ''' <summary>
    ''' Mute is 127, VolumeUp 128 and VolumeDown 129.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    Mute

    <UsageType(UsageTypes.Selector)>
    VolumeUp

    <UsageType(UsageTypes.Selector)>
    VolumeDown

    ''' <remarks>
    ''' Deprecated. Instead of these Locking Key Usages, the use of the standard Keyboard/Keypad Usages CapsLock(39H), NumLock(53H), 
    ''' and ScrollLock (47H) are preferred. Certain existing systems may still be using these Locking Key Usages.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    LockingCapsLock

    ''' <remarks>
    ''' Deprecated. Instead of these Locking Key Usages, the use of the standard Keyboard/Keypad Usages CapsLock(39H), NumLock(53H), 
    ''' and ScrollLock (47H) are preferred. Certain existing systems may still be using these Locking Key Usages.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    LockingNumLock

    ''' <remarks>
    ''' Deprecated. Instead of these Locking Key Usages, the use of the standard Keyboard/Keypad Usages CapsLock(39H), NumLock(53H), 
    ''' and ScrollLock (47H) are preferred. Certain existing systems may still be using these Locking Key Usages.
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    LockingScrollLock

    ''' <summary>
    ''' The three locking keys take 130 to 132, so KeypadComma is 133.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    KeypadComma

    ''' <remarks>
    ''' Keypad Equal sign (Used on AS/400 Keyboards)
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    KeypadEqualSign

    ''' <summary>
    ''' International1 to International9 are 135 to 143, and LANG1 to LANG9 follow at 144 to 152.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    International1

    <UsageType(UsageTypes.Selector)>
    International2

    <UsageType(UsageTypes.Selector)>
    International3

    <UsageType(UsageTypes.Selector)>
    International4

    <UsageType(UsageTypes.Selector)>
    International5

    <UsageType(UsageTypes.Selector)>
    International6

    <UsageType(UsageTypes.Selector)>
    International7

    <UsageType(UsageTypes.Selector)>
    International8

    <UsageType(UsageTypes.Selector)>
    International9

    <UsageType(UsageTypes.Selector)>
    LANG1

    <UsageType(UsageTypes.Selector)>
    LANG2

    <UsageType(UsageTypes.Selector)>
    LANG3

    <UsageType(UsageTypes.Selector)>
    LANG4

    <UsageType(UsageTypes.Selector)>
    LANG5

    <UsageType(UsageTypes.Selector)>
    LANG6

    <UsageType(UsageTypes.Selector)>
    LANG7

    <UsageType(UsageTypes.Selector)>
    LANG8

    <UsageType(UsageTypes.Selector)>
    LANG9

    <UsageType(UsageTypes.Selector)>
    AlternateErase

    <UsageType(UsageTypes.Selector)>
    SysReqAttention

    <UsageType(UsageTypes.Selector)>
    Cancel

    <UsageType(UsageTypes.Selector)>
    Clear

    <UsageType(UsageTypes.Selector)>
    Prior

    <UsageType(UsageTypes.Selector)>
    [Return]

    <UsageType(UsageTypes.Selector)>
    Separator

    <UsageType(UsageTypes.Selector)>
    Out

    <UsageType(UsageTypes.Selector)>
    [Oper]

    <UsageType(UsageTypes.Selector)>
    ClearAgain

    <UsageType(UsageTypes.Selector)>
    CrSelProps

    ''' <summary>
    ''' ExSel is 164, the last counted value before the jump, so codes 165 to 175 have no member.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    ExSel

    ''' <summary>
    ''' Pinned to 176 so the keypad block keeps its code whatever happens above; without it this
    ''' member would be 165.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    Keypad00 = 176

    <UsageType(UsageTypes.Selector)>
    Keypad000

    <UsageType(UsageTypes.Selector)>
    ThousandsSeparator

    <UsageType(UsageTypes.Selector)>
    DecimalSeparator

    <UsageType(UsageTypes.Selector)>
    CurrencyUnit

    <UsageType(UsageTypes.Selector)>
    CurrencySubUnit

    <UsageType(UsageTypes.Selector)>
    KeypadOpenBrace

    <UsageType(UsageTypes.Selector)>
    KeypadCloseBrace

    <UsageType(UsageTypes.Selector)>
    KeypadOpenBracket

    <UsageType(UsageTypes.Selector)>
    KeypadCloseBracket

    <UsageType(UsageTypes.Selector)>
    KeypadTab

    <UsageType(UsageTypes.Selector)>
    KeypadBackspace

    ''' <summary>
    ''' KeypadA to KeypadF take 188 to 193 in a row.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    KeypadA

    <UsageType(UsageTypes.Selector)>
    KeypadB

    <UsageType(UsageTypes.Selector)>
    KeypadC

    <UsageType(UsageTypes.Selector)>
    KeypadD

    <UsageType(UsageTypes.Selector)>
    KeypadE

    <UsageType(UsageTypes.Selector)>
    KeypadF

    <UsageType(UsageTypes.Selector)>
    KeypadXOR

    <UsageType(UsageTypes.Selector)>
    KeypadCaret

    <UsageType(UsageTypes.Selector)>
    KeypadPercent

    <UsageType(UsageTypes.Selector)>
    KeypadLessThan

    <UsageType(UsageTypes.Selector)>
    KeypadGreateThan

    <UsageType(UsageTypes.Selector)>
    KeypadAndpresand

    <UsageType(UsageTypes.Selector)>
    KeypadAndpresands

    <UsageType(UsageTypes.Selector)>
    KeypadPipe

    <UsageType(UsageTypes.Selector)>
    KeypadPipes

    <UsageType(UsageTypes.Selector)>
    KeypadColon

    <UsageType(UsageTypes.Selector)>
    KeypadHash

    <UsageType(UsageTypes.Selector)>
    KeypadSpace

    <UsageType(UsageTypes.Selector)>
    KeypadAt

    <UsageType(UsageTypes.Selector)>
    KeypadExclamation

    <UsageType(UsageTypes.Selector)>
    KeypadMemoryStore

    <UsageType(UsageTypes.Selector)>
    KeypadMemoryRecall

    <UsageType(UsageTypes.Selector)>
    KeypadMemoryClear

    <UsageType(UsageTypes.Selector)>
    KeypadMemoryAdd

    <UsageType(UsageTypes.Selector)>
    KeypadMemorySubtract

    <UsageType(UsageTypes.Selector)>
    KeypadMemoryMultiply

    <UsageType(UsageTypes.Selector)>
    KeypadMemoryDivide

    <UsageType(UsageTypes.Selector)>
    KeypadPlusMinus

    <UsageType(UsageTypes.Selector)>
    KeypadClear

    <UsageType(UsageTypes.Selector)>
    KeypadClearEntry

    <UsageType(UsageTypes.Selector)>
    KeypadBinary

    <UsageType(UsageTypes.Selector)>
    KeypadOctal

    <UsageType(UsageTypes.Selector)>
    KeypadDecimal

    ''' <summary>
    ''' Pinned to 224, while KeypadDecimal ends at 220, so 221 to 223 have no member. The eight
    ''' modifiers then run 224 to 231 in Control, Shift, Alt, GUI order, left side first.
    ''' </summary>
    <UsageType(UsageTypes.DynamicValue)>
    LeftControl = 224

    <UsageType(UsageTypes.Selector)>
    LeftShift

    <UsageType(UsageTypes.Selector)>
    LeftAlt

    ''' <remarks>
    ''' Keyboard Left GUI (Windows, Apple, Meta)
    ''' </remarks>
    <UsageType(UsageTypes.Selector)>
    LeftGUI

    ''' <summary>
    ''' RightControl is 228, four above LeftControl. Each right modifier is its left counterpart
    ''' plus 4, for example RightShift 229 and LeftShift 225.
    ''' </summary>
    <UsageType(UsageTypes.Selector)>
    RightControl

    <UsageType(UsageTypes.Selector)>
    RightShift

    <UsageType(UsageTypes.Selector)>
    RightAlt

    ''' <remarks>
    ''' Keyboard Right GUI (Windows, Apple, Meta)
    ''' </remarks>
    <UsageType(UsageTypes.DynamicValue)>
    RightGUI

#End Region

End Enum
