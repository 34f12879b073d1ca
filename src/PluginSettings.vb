''' <summary>
''' Stores the plugin's settings as string values under one fixed HKEY_CURRENT_USER registry key,
''' reached through the shared Instance. The constructor is private, and Instance creates the single
''' object the first time it is read, without locking. Every property has no backing field: each get
''' reads the registry through GetRegistryValue and each set writes through SetRegistryValue, so a
''' change is seen at once by every reader. MigrateFromOldSettings copies the application settings
''' into these properties and then blanks them in My.Settings.
''' </summary>
Public Class PluginSettings

    Private Const regKey As String = "HKEY_CURRENT_USER\Software\Solvelia\UMA\Outlook\Plugin"

    Private Shared instanceObject As PluginSettings = Nothing

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Copies through the property setters, so every value lands in the registry before the
    ''' application settings are blanked and saved. A second call copies the blanked values and
    ''' overwrites the registry with empty strings.
    ''' </summary>
    Public Sub MigrateFromOldSettings()
        Me.CryptKey = My.Settings.CryptKey
        Me.HostAddress = My.Settings.HostAddress
        Me.UserName = My.Settings.UserName
        Me.UserPassword = My.Settings.UserPassword
        Me.TrustIssuer = My.Settings.TrustIssuer
        Me.TrustCertificateExpireDate = My.Settings.TrustCertificateExpireDate
        ' Reset old values
        My.Settings.CryptKey = ""
        My.Settings.HostAddress = ""
        My.Settings.UserName = ""
        My.Settings.UserPassword = ""
        My.Settings.TrustIssuer = ""
        My.Settings.TrustCertificateExpireDate = ""
        My.Settings.Save()
    End Sub

    Public Function GetRegistryValue(registryKey As String, Optional defaultValue As String = "") As String
        ' When the named value is missing under the key, GetValue returns defaultValue, which is
        ' an empty string unless the caller gives one.
        Return CStr(My.Computer.Registry.GetValue(regKey, registryKey, defaultValue))
    End Function

    Public Sub SetRegistryValue(registryKey As String, Optional value As String = "")
        ' SetValue creates the key if it is missing.
        My.Computer.Registry.SetValue(regKey, registryKey, value)
    End Sub

    Public Property CryptKey As String
        Get
            ' The value is stored under the name "Signatur", not "CryptKey", so any code that
            ' reads the registry directly must use that name.
            Return Me.GetRegistryValue("Signatur")
        End Get
        Set(value As String)
            Me.SetRegistryValue("Signatur", value)
        End Set
    End Property

    Public Property UserName As String
        Get
            Return Me.GetRegistryValue("UserName")
        End Get
        Set(value As String)
            Me.SetRegistryValue("UserName", value)
        End Set
    End Property

    Public Property UserPassword As String
        Get
            Return Me.GetRegistryValue("UserPassword")
        End Get
        Set(value As String)
            Me.SetRegistryValue("UserPassword", value)
        End Set
    End Property

    Public Property HostAddress As String
        Get
            Return Me.GetRegistryValue("HostAddress")
        End Get
        Set(value As String)
            Me.SetRegistryValue("HostAddress", value)
        End Set
    End Property

    Public Property TrustIssuer As String
        Get
            Return Me.GetRegistryValue("TrustIssuer")
        End Get
        Set(value As String)
            Me.SetRegistryValue("TrustIssuer", value)
        End Set
    End Property

    Public Property TrustCertificateExpireDate As String
        Get
            Return Me.GetRegistryValue("TrustCertificateExpireDate")
        End Get
        Set(value As String)
            Me.SetRegistryValue("TrustCertificateExpireDate", value)
        End Set
    End Property

    Public Property cbMFA As String
        Get
            Return Me.GetRegistryValue("cbMFA")
        End Get
        Set(value As String)
            Me.SetRegistryValue("cbMFA", value)
        End Set
    End Property

    Public Property userDb As String
        Get
            Return Me.GetRegistryValue("userDb")
        End Get
        Set(value As String)
            Me.SetRegistryValue("userDb", value)
        End Set
    End Property

    Public Property authType As String
        Get
            Return Me.GetRegistryValue("authType")
        End Get
        Set(value As String)
            Me.SetRegistryValue("authType", value)
        End Set
    End Property

    Public Shared ReadOnly Property Instance() As PluginSettings
        Get
            ' The check and the creation are not synchronized, so the first access is assumed to
            ' come from one thread.
            If (IsNothing(instanceObject)) Then
                instanceObject = New PluginSettings
            End If
            Return instanceObject
        End Get
    End Property

End Class
