Imports Xunit

Public Class SettingsTests

    <Fact>
    Public Sub SettingsAreStoredEncryptedAndReadBackPlain()
        ' The raw setting must differ from the plain host and not be empty, yet umaHostAddress
        ' returns the plain host.
        UmaSettings.setUmaHostAddress("archive.example")
        Dim stored As String = PluginSettings.Instance.HostAddress
        Assert.NotEqual("", stored)
        Assert.NotEqual("archive.example", stored)
        Assert.Equal("archive.example", UmaSettings.umaHostAddress())

        ' An empty host stays empty both as stored and as read.
        UmaSettings.setUmaHostAddress("")
        Assert.Equal("", PluginSettings.Instance.HostAddress)
        Assert.Equal("", UmaSettings.umaHostAddress())
    End Sub

    <Fact>
    Public Sub FindValueFromKeyReadsTheValueOfAKey()
        Dim answer As String = "{""success"":true,""sessionid"":""ab12"",""token"":""t""}"
        ' Quoted and unquoted values both come back as bare text, and a missing key gives an empty
        ' string.
        Assert.Equal("ab12", Uma.findValueFromKey(answer, "sessionid"))
        Assert.Equal("true", Uma.findValueFromKey(answer, "success"))
        Assert.Equal("", Uma.findValueFromKey(answer, "error"))
    End Sub
End Class
