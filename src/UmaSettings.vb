''' <summary>
''' Stores each plugin setting as a string in PluginSettings.Instance, running it through the
''' module's single DES instance: every set routine stores the EncryptData result, and the matching
''' getter returns DecryptData of the stored value. So callers always pass and receive plain text,
''' and only the encrypted form is held in PluginSettings. Each clear routine writes an empty string
''' directly without encrypting it, so a getter called after a clear passes that empty string to
''' DecryptData. Upgrade does not touch PluginSettings; it only calls My.Settings.Upgrade.
''' </summary>
Module UmaSettings
    Dim crypt As New DES

    Sub Upgrade()
        My.Settings.Upgrade()
    End Sub

    Sub setUsername(ByVal username As String)
        PluginSettings.Instance.UserName = crypt.EncryptData(username)
    End Sub

    Function userName() As String
        Return crypt.DecryptData(PluginSettings.Instance.UserName)
    End Function

    Sub clearUserName()
        PluginSettings.Instance.UserName = ""
    End Sub

    Sub setUserPassword(ByVal password As String)
        PluginSettings.Instance.UserPassword = crypt.EncryptData(password)
    End Sub

    Function userPassword() As String
        Return crypt.DecryptData(PluginSettings.Instance.UserPassword)
    End Function

    Sub clearUserPassword()
        PluginSettings.Instance.UserPassword = ""
    End Sub

    Sub setUmaHostAddress(ByVal address As String)
        PluginSettings.Instance.HostAddress = crypt.EncryptData(address)
    End Sub

    Function umaHostAddress() As String
        Return crypt.DecryptData(PluginSettings.Instance.HostAddress)
    End Function

    Sub clearUmaHostAddress()
        PluginSettings.Instance.HostAddress = ""
    End Sub

    Sub setTrustIssuer(ByVal issuer As String)
        PluginSettings.Instance.TrustIssuer = crypt.EncryptData(issuer)
    End Sub

    Function trustIssuer() As String
        Return crypt.DecryptData(PluginSettings.Instance.TrustIssuer)
    End Function

    Sub clearTrustIssuer()
        PluginSettings.Instance.TrustIssuer = ""
    End Sub

    Sub setTrustCertificateExpireDate(ByVal dateExpire As String)
        PluginSettings.Instance.TrustCertificateExpireDate = crypt.EncryptData(dateExpire)
    End Sub

    Function trustCertificateExpireDate() As String
        Return crypt.DecryptData(PluginSettings.Instance.TrustCertificateExpireDate)
    End Function

    Sub clearTrustCertificateExpireDate()
        PluginSettings.Instance.TrustCertificateExpireDate = ""
    End Sub

    Sub setcbMFA(ByVal checkbox As String)
        PluginSettings.Instance.cbMFA = crypt.EncryptData(checkbox)
    End Sub

    Function cbMFA() As String
        Return crypt.DecryptData(PluginSettings.Instance.cbMFA)
    End Function

    Sub clearcbMFA()
        PluginSettings.Instance.cbMFA = ""
    End Sub
    Sub setUserDb(ByVal userDb As String)
        PluginSettings.Instance.userDb = crypt.EncryptData(userDb)
    End Sub

    Function userDb() As String
        Return crypt.DecryptData(PluginSettings.Instance.userDb)
    End Function

    Sub clearUserDb()
        PluginSettings.Instance.userDb = ""
    End Sub
    Sub setAuthType(ByVal type As String)
        PluginSettings.Instance.authType = crypt.EncryptData(type)
    End Sub

    Function authType() As String
        Return crypt.DecryptData(PluginSettings.Instance.authType)
    End Function

    Sub clearAuthType()
        PluginSettings.Instance.authType = ""
    End Sub

End Module
