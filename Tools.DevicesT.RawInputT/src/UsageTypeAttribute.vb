''' <summary>
''' Tags a usage table member with its kinds. Read it back with
''' Attribute.GetCustomAttribute on the member's field; a member with no tag yields Nothing.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Public NotInheritable Class UsageTypeAttribute
    Inherits Attribute

    Public Sub New(ByVal Types As UsageTypes)
        Me.Types = Types
    End Sub

    Public ReadOnly Property Types As UsageTypes
End Class
