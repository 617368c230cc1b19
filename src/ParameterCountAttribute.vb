''' <summary>
''' The least and the most parameters a mode takes, counting the executable and the mode
''' itself; a maximum of 0 sets no limit.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Friend NotInheritable Class ParameterCountAttribute
    Inherits Attribute

    Public Sub New(ByVal min As Integer, ByVal max As Integer)
        Me.Min = min
        Me.Max = max
    End Sub

    Public ReadOnly Property Min As Integer
    Public ReadOnly Property Max As Integer
End Class
