Imports QuataRo.Tariscope.Common

Public Class ConfigurationBaseTests

    <Fact>
    Public Sub EncryptThenDecryptGivesTheConfigurationBack()
        ' Encrypt changes only DataSourceConfiguration. TariscopeConnectionString stays plain, and
        ' Decrypt restores the original text.
        Dim conf As New ObserverConfiguration() With {.DataSourceConfiguration = "host=10.0.0.5;password=secret", .TariscopeConnectionString = "Data Source=x"}
        conf.Encrypt()
        Assert.NotEqual("host=10.0.0.5;password=secret", conf.DataSourceConfiguration)
        Assert.Equal("Data Source=x", conf.TariscopeConnectionString)
        conf.Decrypt()
        Assert.Equal("host=10.0.0.5;password=secret", conf.DataSourceConfiguration)
    End Sub

    <Fact>
    Public Sub DecryptOfTextThatIsNoCipherGivesEmpty()
        ' Text that is not valid Base64 decrypts to an empty string instead of throwing.
        Dim settings As New CallExportSettings() With {.DataSourceSettings = "not base64 !"}
        settings.Decrypt()
        Assert.Equal(String.Empty, settings.DataSourceSettings)
    End Sub

End Class
