''' <summary>
''' Exception type for unsupported server or provider features. The enum constructors build a
''' message naming the unknown value, and the protected constructor restores instances during
''' serialization.
''' </summary>
<Serializable>
Public Class UnsupportedDbFeaturesException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' The message is "Unknown server type: " followed by the enum value's name.
    ''' </summary>
    Public Sub New(ByVal serverType As DbServerType)
        MyBase.New("Unknown server type: " & serverType.ToString())
    End Sub

    Public Sub New(ByVal providerType As DbProviderType)
        MyBase.New("Unknown provider type: " & providerType.ToString())
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
