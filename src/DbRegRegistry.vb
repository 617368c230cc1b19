' Keeps registration data as values in a per-product registry key and checks the stored codes.
' This covers names, company, email, country, state, role, a subscription flag, the product,
' registration and activation codes, and an install date. Every read goes through GetValue using
' GetKeyName, while every write goes through the SetValue overloads using UserKeyName, so reads
' and writes can target different hives. GetKeyName starts as the current-user key and is
' re-chosen only when ProductAndVersion is assigned, which also rebuilds both key paths.
' CopyRegInfo and SetAllUsers move data between keys by temporarily repointing ProductAndVersion
' or UserKeyName and restoring it in a Finally block.
Imports Microsoft.Win32

Friend NotInheritable Class DbRegRegistry

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Shared field initializers run before this body, so _ProductAndVersion already holds its
    ''' default when the paths are built. Reads start on the current-user key without probing the
    ''' machine key.
    ''' </summary>
    Shared Sub New()
        UserKeyName = "HKEY_CURRENT_USER\Software\Galtario\" + _ProductAndVersion + "\Registration"
        MachineKeyName = "HKEY_LOCAL_MACHINE\Software\Galtario\" + _ProductAndVersion + "\Registration"
        GetKeyName = UserKeyName
    End Sub
    Private Shared _ProductAndVersion As String = "SaveToDB\5.0"

    Friend Shared Property ProductAndVersion() As String
        Get
            Return _ProductAndVersion
        End Get
        Set(value As String)
            ' Rebuilds both key paths and picks the read key: the user key if it holds both
            ' RegistrationCode and ActivationCode, else the machine key if it holds both, else the
            ' user key. A key holding only one of the two codes is never chosen.
            _ProductAndVersion = value
            UserKeyName = "HKEY_CURRENT_USER\Software\Galtario\" + _ProductAndVersion + "\Registration"
            MachineKeyName = "HKEY_LOCAL_MACHINE\Software\Galtario\" + _ProductAndVersion + "\Registration"
            If (Registry.GetValue(UserKeyName, "RegistrationCode", Nothing) IsNot Nothing AndAlso Registry.GetValue(UserKeyName, "ActivationCode", Nothing) IsNot Nothing) Then
                GetKeyName = UserKeyName
            ElseIf (Registry.GetValue(MachineKeyName, "RegistrationCode", Nothing) IsNot Nothing AndAlso Registry.GetValue(MachineKeyName, "ActivationCode", Nothing) IsNot Nothing) Then
                GetKeyName = MachineKeyName
            Else
                GetKeyName = UserKeyName
            End If
        End Set
    End Property

    Private Shared _UserKeyName As String

    Friend Shared Property UserKeyName() As String
        Get
            Return _UserKeyName
        End Get
        Set(value As String)
            _UserKeyName = value
        End Set
    End Property

    Private Shared _MachineKeyName As String

    Friend Shared Property MachineKeyName() As String
        Get
            Return _MachineKeyName
        End Get

        Set(value As String)
            _MachineKeyName = value
        End Set
    End Property

    ''' <summary>
    ''' Key used by every read; it is set only by the shared constructor and the ProductAndVersion
    ''' setter, so SetAllUsers does not change it.
    ''' </summary>
    Private Shared _GetKeyName As String

    Private Shared Property GetKeyName() As String
        Get
            Return _GetKeyName
        End Get

        Set(value As String)
            _GetKeyName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the product, registration and activation codes are all non-empty and
    ''' both ACode.Verify and RCode.Verify accept them. The second check also receives the Licensee
    ''' string.
    ''' </summary>
    Friend Shared Function IsCodeOK() As Boolean
        Dim regCode, actCode As String
        Dim prodCode As String = ProductCode
        regCode = RegistrationCode
        actCode = ActivationCode
        If (Not String.IsNullOrEmpty(prodCode) AndAlso Not String.IsNullOrEmpty(regCode) AndAlso Not String.IsNullOrEmpty(actCode)) Then

            If (Not ACode.Verify(regCode, actCode) OrElse Not RCode.Verify(prodCode, regCode, Licensee)) Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Copies registration data from an older product/version key into the current one. It copies
    ''' only when the current key has no FirstName and the two version strings differ
    ''' case-insensitively, and nothing is copied if the old key has no FirstName either.
    ''' </summary>
    Friend Shared Sub CopyRegInfo(oldProductAndVersion As String)
        If (String.IsNullOrEmpty(FirstName)) Then
            If Not (String.Equals(ProductAndVersion, oldProductAndVersion,
                                  StringComparison.OrdinalIgnoreCase)) Then
                Dim saveProductAndVersion As String = ProductAndVersion
                Try
                    ' Assigning ProductAndVersion also re-probes the hives, so the old values come
                    ' from whichever old key holds both codes.
                    ProductAndVersion = oldProductAndVersion
                    Dim oldFirstName As String = FirstName
                    If Not String.IsNullOrEmpty(oldFirstName) Then
                        Dim oldLastName As String = LastName
                        Dim oldEmail As String = email
                        Dim oldCompany As String = Company
                        Dim oldCountry As String = Country
                        Dim oldState As String = State
                        Dim oldProductCode As String = ProductCode
                        Dim oldActCode As String = ActivationCode
                        Dim oldRegCode As String = RegistrationCode
                        Dim oldRole As Integer = Role
                        ' Switching back before writing is required because SetValue writes to
                        ' UserKeyName, which follows ProductAndVersion; the Finally block repeats
                        ' the restore if a read throws.
                        ProductAndVersion = saveProductAndVersion
                        If Not String.IsNullOrEmpty(oldFirstName) Then FirstName = oldFirstName
                        If Not String.IsNullOrEmpty(oldLastName) Then LastName = oldLastName
                        If Not String.IsNullOrEmpty(oldEmail) Then email = oldEmail
                        If Not String.IsNullOrEmpty(oldCompany) Then Company = oldCompany
                        If Not String.IsNullOrEmpty(oldCountry) Then Country = oldCountry
                        If Not String.IsNullOrEmpty(oldState) Then State = oldState
                        ' Empty old values are skipped, so they never delete current ones. The
                        ' three codes are copied only when the old product code does not start
                        ' with the checked prefix, and Role is copied even when it reads as the
                        ' default 0.
                        If (Not String.IsNullOrEmpty(oldProductCode) AndAlso Not oldProductCode.StartsWith("77", StringComparison.Ordinal)) Then
                            If Not String.IsNullOrEmpty(oldProductCode) Then ProductCode = oldProductCode
                            If Not String.IsNullOrEmpty(oldActCode) Then ActivationCode = oldActCode
                            If Not String.IsNullOrEmpty(oldRegCode) Then RegistrationCode = oldRegCode
                        End If
                        Role = oldRole
                    End If
                Finally
                    ProductAndVersion = saveProductAndVersion
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the values visible through the read key into the machine key by pointing UserKeyName
    ''' at MachineKeyName while writing. SetValue ignores access errors, so a write refused for lack
    ''' of rights is skipped without notice. Empty or missing values delete any existing machine
    ''' value.
    ''' </summary>
    Friend Shared Sub SetAllUsers()
        Dim saveKeyName As String = UserKeyName
        Try
            Dim userFirstName As String = FirstName
            Dim userLastName As String = LastName
            Dim userEmail As String = email
            Dim userCompany As String = Company
            Dim userCountry As String = Country
            Dim userState As String = State
            Dim userProductCode As String = ProductCode
            Dim userActCode As String = ActivationCode
            Dim userRegCode As String = RegistrationCode
            Dim userRole As Integer = Role
            UserKeyName = MachineKeyName
            FirstName = userFirstName
            LastName = userLastName
            email = userEmail
            Company = userCompany
            Country = userCountry
            State = userState
            ProductCode = userProductCode
            ActivationCode = userActCode
            RegistrationCode = userRegCode
            Role = userRole
        Finally
            ' Restoring in Finally keeps later writes on the user key even when an exception that
            ' SetValue does not catch escapes.
            UserKeyName = saveKeyName
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to defaultVersion when the lookup returns Nothing or an empty string.
    ''' </summary>
    Friend Shared Function GetAssemblyVersion(asmName As String, defaultVersion As String) As String
        Dim ver As String = GetAssemblyVersion(asmName)
        If String.IsNullOrEmpty(ver) Then
            Return defaultVersion
        Else
            Return ver
        End If
    End Function

    Friend Shared Function GetAssemblyVersion(asmName As String) As String
        Try
            ' A path that does not exist as given is replaced by the same file name in the
            ' executing assembly's folder, taken from its CodeBase URI; any directory part of
            ' asmName is discarded.
            If Not (IO.File.Exists(asmName)) Then
                ' if it's a relative path then combine it with current folder
                Dim myPath As New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
                asmName = IO.Path.Combine(IO.Path.GetDirectoryName(myPath.LocalPath), IO.Path.GetFileName(asmName))
            End If

            ' Argument, IO (including a missing file), security and bad-image exceptions all end
            ' in the Nothing return below.
            Dim asmVer As Version = System.Reflection.AssemblyName.GetAssemblyName(asmName).Version
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0}.{1}", asmVer.Major, asmVer.Minor)
        Catch ex As ArgumentException
        Catch ex As IO.IOException
        Catch ex As Security.SecurityException
        Catch ex As BadImageFormatException
            ' just leave it empty
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Joins FirstName, LastName and Company with single spaces; missing parts read as empty
    ''' strings, so the result is never Nothing and always keeps both spaces.
    ''' </summary>
    Friend Shared ReadOnly Property Licensee() As String
        Get
            Return CType(GetValue("FirstName", ""), String) + " " + CType(GetValue("LastName", ""), String) + " " + CType(GetValue("Company", ""), String)
        End Get

    End Property

    ''' <summary>
    ''' FirstName, LastName and email read as Nothing when absent, while the other text properties
    ''' read as empty strings; CopyRegInfo tests FirstName to decide whether to copy.
    ''' </summary>
    Friend Shared Property FirstName() As String
        Get
            Return CType(GetValue("FirstName", Nothing), String)
        End Get
        Set(value As String)
            SetValue("FirstName", value)
        End Set
    End Property

    Friend Shared Property LastName() As String
        Get
            Return CType(GetValue("LastName", Nothing), String)
        End Get
        Set(value As String)
            SetValue("LastName", value)
        End Set
    End Property

    Friend Shared Property Company() As String
        Get
            Return CType(GetValue("Company", ""), String)
        End Get
        Set(value As String)
            SetValue("Company", value)
        End Set
    End Property

    Friend Shared Property email() As String
        Get
            Return CType(GetValue("Email", Nothing), String)
        End Get
        Set(value As String)
            SetValue("Email", value)
        End Set
    End Property

    Friend Shared Property Country() As String
        Get
            Return CType(GetValue("Country", ""), String)
        End Get
        Set(value As String)
            SetValue("Country", value)
        End Set
    End Property

    Friend Shared Property State() As String
        Get
            Return CType(GetValue("State", ""), String)
        End Get
        Set(value As String)
            SetValue("State", value)
        End Set
    End Property

    ''' <summary>
    ''' Stored through the Object overload, so the registry infers a DWORD from the Integer; an
    ''' absent value reads as 0.
    ''' </summary>
    Friend Shared Property Role() As Integer
        Get
            Return CType(GetValue("Role", 0), Integer)
        End Get
        Set(value As Integer)
            SetValue("Role", CObj(value))
        End Set
    End Property

    ''' <summary>
    ''' Reads as 1 when no value is stored.
    ''' </summary>
    Friend Shared Property Subscribe() As Integer
        Get
            Return CType(GetValue("Subscribe", 1), Integer)
        End Get
        Set(value As Integer)
            SetValue("Subscribe", CObj(value))
        End Set
    End Property

    Friend Shared Property ProductCode() As String
        Get
            Return CType(GetValue("ProductCode", ""), String)
        End Get
        Set(value As String)
            SetValue("ProductCode", value)
        End Set
    End Property

    Friend Shared Property RegistrationCode() As String
        Get
            Return CType(GetValue("RegistrationCode", ""), String)
        End Get
        Set(value As String)
            SetValue("RegistrationCode", value)
        End Set
    End Property

    Friend Shared Property ActivationCode() As String
        Get
            Return CType(GetValue("ActivationCode", ""), String)
        End Get

        Set(value As String)
            SetValue("ActivationCode", value)
        End Set
    End Property

    ''' <summary>
    ''' Stored as the QWORD form of DateTime.ToBinary; with no stored value, FromBinary(0) yields
    ''' DateTime.MinValue.
    ''' </summary>
    Friend Shared Property InstallDate() As Date
        Get
            Dim binInstallDate As Long = CType(GetValue("InstallDate", 0), Long)
            Return DateTime.FromBinary(binInstallDate)
        End Get
        Set(value As Date)
            SetValue("InstallDate", value.ToBinary, RegistryValueKind.QWord)
        End Set
    End Property

    ''' <summary>
    ''' Registry.GetValue returns Nothing when the key itself is missing and defaultValue when only
    ''' the value is missing, and this check maps both cases to defaultValue.
    ''' </summary>
    Private Shared Function GetValue(name As String, defaultValue As Object) As Object
        Dim v As Object = Registry.GetValue(GetKeyName, name, defaultValue)
        If (IsNothing(v)) Then v = defaultValue
        Return v
    End Function

    ''' <summary>
    ''' Writes a non-null value to UserKeyName, and Registry.SetValue creates the key if needed.
    ''' Nothing deletes an existing value after opening the key writable in the hive named by the
    ''' path prefix. Argument-null, security and unauthorized-access errors are ignored, so a
    ''' refused write or delete leaves the registry unchanged without notice.
    ''' </summary>
    Private Shared Sub SetValue(name As String, value As Object)
        Try
            If Not (IsNothing(value)) Then
                Registry.SetValue(UserKeyName, name, value)
            Else
                If Not (IsNothing(Registry.GetValue(UserKeyName, name, Nothing))) Then
                    Dim key As RegistryKey
                    If (UserKeyName.StartsWith("HKEY_LOCAL_MACHINE\", StringComparison.OrdinalIgnoreCase)) Then
                        key = Registry.LocalMachine.OpenSubKey(UserKeyName.Replace("HKEY_LOCAL_MACHINE\", ""), True)
                    Else
                        key = Registry.CurrentUser.OpenSubKey(UserKeyName.Replace("HKEY_CURRENT_USER\", ""), True)
                    End If
                    key.DeleteValue(name)
                End If
            End If
        Catch ex As ArgumentNullException
        Catch ex As Security.SecurityException
        Catch ex As UnauthorizedAccessException

        End Try
    End Sub

    ''' <summary>
    ''' Same write-or-delete logic with an explicit value kind; InstallDate uses it to store a
    ''' QWORD.
    ''' </summary>
    Private Shared Sub SetValue(name As String, value As Object, valueKind As Microsoft.Win32.RegistryValueKind)
        Try
            If Not (IsNothing(value)) Then
                Registry.SetValue(UserKeyName, name, value, valueKind)
            Else
                If Not (IsNothing(Registry.GetValue(UserKeyName, name, Nothing))) Then
                    Dim key As RegistryKey
                    If (UserKeyName.StartsWith("HKEY_LOCAL_MACHINE\", StringComparison.OrdinalIgnoreCase)) Then
                        key = Registry.LocalMachine.OpenSubKey(UserKeyName.Replace("HKEY_LOCAL_MACHINE\", ""), True)
                    Else
                        key = Registry.CurrentUser.OpenSubKey(UserKeyName.Replace("HKEY_CURRENT_USER\", ""), True)
                    End If
                    key.DeleteValue(name)
                End If
            End If
        Catch ex As ArgumentNullException
        Catch ex As Security.SecurityException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Trims text before storing, so " x " is stored as x, while Nothing, empty or whitespace-only
    ''' text deletes the value instead of storing a blank. CObj selects the Object overload, so this
    ''' method does not call itself.
    ''' </summary>
    Private Shared Sub SetValue(name As String, value As String)
        If (String.IsNullOrEmpty(Trim(value))) Then
            SetValue(name, CObj(Nothing))
        Else
            SetValue(name, CObj(Trim(value)))

        End If
    End Sub


End Class
