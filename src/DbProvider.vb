' Each instance describes one provider entry: its name, ID, class type and provider type, plus a
' server object fetched from DbServerFactory by server type. The Friend constructor derives the
' wizard visibility flags and query-table support from the class type and provider type, then may
' write a trace line. ExecuteFormat and the Dsn properties pass their work on to the server and to
' OdbcTools, keyed by the provider ID. DbProviderComparer gives these entries a fixed sort order.
Imports System.Globalization

<DebuggerDisplay("ProviderName: {ProviderName}")>
Public Class DbProvider

    ''' <summary>
    ''' This reads _Server.ServerType, so it relies on _Server having been assigned. The constructor
    ''' sets _Server before it reaches the trace call that uses this.
    ''' </summary>
    Public Function DebugName() As String
        Return String.Format(CultureInfo.InvariantCulture, _
            "DbProvider({0}, {1}, {2}, {3}, {4})", _
            _ProviderName, _ProviderID, _ProviderClassType, _ProviderType, _Server.ServerType)
    End Function

    ''' <summary>
    ''' Only the name and ID are compared, both ignoring case. The class type, provider type and
    ''' server do not affect equality.
    ''' </summary>
    Public Shared Function Equals(ByVal objA As DbProvider, ByVal objB As DbProvider) As Boolean
        If objA Is Nothing AndAlso objB Is Nothing Then Return True
        If objA Is Nothing OrElse objB Is Nothing Then Return False

        If Not String.Equals(objA.ProviderName, objB.ProviderName, StringComparison.OrdinalIgnoreCase) _
            OrElse Not String.Equals(objA.ProviderID, objB.ProviderID, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Being private, this keeps code outside the class from creating a provider without its
    ''' identifying values.
    ''' </summary>
    Private Sub New()
        ' blank.
    End Sub

    ''' <summary>
    ''' The server must be assigned before the visibility checks and DebugName, because both read
    ''' _Server.ServerType.
    ''' </summary>
    Friend Sub New(providerName As String, providerID As String, _
                   providerClassType As DbProviderClassType, providerType As DbProviderType, _
                   serverType As DbServerType)

        _ProviderName = providerName
        _ProviderID = providerID
        _ProviderClassType = providerClassType
        _ProviderType = providerType
        _Server = DbServerFactory.GetServer(serverType)

        ' Set generic provider ID from setup setting.
        ProviderGenericID = providerID

        ' Change provider visibility for different environments.
        If providerClassType = DbProviderClassType.Net AndAlso _
           _Server.ServerType = DbServerType.SqlServer Then

            ' This goes through the public setter. A .NET-class provider on SQL Server starts
            ' hidden in the connection wizard, but callers may show it again later.
            ShowInConnectionWizard = False
        End If

        If providerType = DbProviderType.GaltarioWeb _
           OrElse providerType = DbProviderType.GaltarioText _
           OrElse providerType = DbProviderType.DB2OleDbMS _
        Then
            ' The publish wizard flag is set only here, because the property is read-only. The
            ' three listed provider types are hidden in that wizard for the provider's whole life.
            _ShowInPublishWizard = False
        End If

        If _ProviderClassType = DbProviderClassType.Net OrElse _
           _ProviderType = DbProviderType.SqlServerCeOleDb OrElse _
           _ProviderType = DbProviderType.GaltarioWeb OrElse _
           _ProviderType = DbProviderType.GaltarioText Then
            ' Query-table support is turned off for every .NET-class provider and for three
            ' specific provider types. All other providers keep the default of True.
            _IsQueryTableSupported = False
        End If

        ' A trace line is written only when the factory's trace switch is enabled, and the message
        ' comes from DebugName.
        If DbServerFactory.TraceProvider.Enabled Then
            Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "DbProvider created: {0}", DebugName()))
        End If
    End Sub


    Private _ProviderName As String
    Private _ProviderID As String
    Private _ProviderClassType As DbProviderClassType
    Private _ProviderType As DbProviderType
    Private _Server As DbServer


    ''' <summary>
    ''' Provider name must come from Localizations. It has internal language-neutral value to identify
    ''' the provider by its name. This name must be localized instead.
    ''' </summary>
    Public ReadOnly Property ProviderName As String
        Get
            Return _ProviderName
        End Get
    End Property

    Public ReadOnly Property ProviderID As String
        Get
            Return _ProviderID
        End Get
    End Property

    ''' <summary>
    ''' This starts equal to the provider ID but can be written to, so it may later differ from
    ''' ProviderID.
    ''' </summary>
    Public Property ProviderGenericID As String

    Public ReadOnly Property ProviderClassType As DbProviderClassType
        Get
            Return _ProviderClassType
        End Get
    End Property

    Public ReadOnly Property ProviderType As DbProviderType
        Get
            Return _ProviderType
        End Get
    End Property

    Public ReadOnly Property Server As DbServer
        Get
            Return _Server
        End Get
    End Property

    ''' <summary>
    ''' For .NET-class providers the key gets "_NET" appended, so "TABLE" is looked up as
    ''' "TABLE_NET". Every other class type passes the key through unchanged.
    ''' </summary>
    Public Function ExecuteFormat(ByVal objectType As String) As String
        Select Case _ProviderClassType
            Case DbProviderClassType.Net
                Return Me.Server.ExecuteFormat(objectType & "_NET")
            Case Else
                Return Me.Server.ExecuteFormat(objectType)
        End Select
    End Function


    ''' <summary>
    ''' These default to True, and only the constructor clears them.
    ''' </summary>
    Private _ShowInConnectionWizard As Boolean = True
    Private _ShowInPublishWizard As Boolean = True
    Private _IsQueryTableSupported As Boolean = True

    Public Property ShowInConnectionWizard As Boolean
        Get
            Return _ShowInConnectionWizard
        End Get
        Set(value As Boolean)
            _ShowInConnectionWizard = value
        End Set
    End Property

    Public ReadOnly Property ShowInPublishWizard As Boolean
        Get
            Return _ShowInPublishWizard
        End Get
    End Property


    Public Property Description As String
    Public Property Installed As Boolean = False


    Public ReadOnly Property IsQueryTableSupported() As Boolean
        Get
            Return _IsQueryTableSupported
        End Get
    End Property


    Public ReadOnly Property IsDsn As Boolean
        Get
            Return (Me.ProviderClassType = DbProviderClassType.Dsn)
        End Get
    End Property

    ''' <summary>
    ''' Each Dsn property asks OdbcTools anew, using the provider ID as the key, on every read, with
    ''' nothing cached. They are meant for providers where IsDsn is True.
    ''' </summary>
    Public ReadOnly Property DsnServer As String
        Get
            Return OdbcTools.DsnServer(_ProviderID)
        End Get
    End Property

    Public ReadOnly Property DsnDatabase As String
        Get
            Return OdbcTools.DsnDatabase(_ProviderID)
        End Get
    End Property

    Public ReadOnly Property DsnIntegratedSecurity As Boolean
        Get
            Return OdbcTools.DsnIntegratedSecurity(_ProviderID)
        End Get
    End Property

    Public ReadOnly Property DsnUserName As String
        Get
            Return OdbcTools.DsnUserName(_ProviderID)
        End Get
    End Property

    Public ReadOnly Property DsnPassword As String
        Get
            Return OdbcTools.DsnPassword(_ProviderID)
        End Get
    End Property


End Class


Public Class DbProviderComparer
    Implements IComparer(Of DbProvider)

    ''' <summary>
    ''' Either argument being Nothing throws, so a sort over a list that contains Nothing fails.
    ''' Providers are ordered by ProviderType value, then ProviderClassType, then ProviderID
    ''' compared with case. Two providers of the same types with IDs "a" and "B" put "B" first.
    ''' </summary>
    Public Function Compare(x As DbProvider, y As DbProvider) As Integer Implements IComparer(Of DbProvider).Compare
        If x Is Nothing Then Throw New ArgumentNullException("x")
        If y Is Nothing Then Throw New ArgumentNullException("y")

        If x.ProviderType < y.ProviderType Then Return -1
        If x.ProviderType > y.ProviderType Then Return 1
        If x.ProviderClassType < y.ProviderClassType Then Return -1
        If x.ProviderClassType > y.ProviderClassType Then Return 1

        Return String.Compare(x.ProviderID, y.ProviderID, StringComparison.Ordinal)
    End Function
End Class
