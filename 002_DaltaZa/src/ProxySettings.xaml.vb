' *** Proxy Settings: saves the proxy address that the updater's downloads go through as [ProxyAddress] in RFSettings.ini
Partial Public Class ProxySettings

    Sub New()
        InitializeComponent()
        AddressBox.Text = GetValueFromUpdateIni("ProxyAddress", WebFileDownloader.SettingsPath)
    End Sub

    Private Sub OKButton_Click(sender As Object, e As RoutedEventArgs) Handles OKButton.Click
        WriteValueToIni(WebFileDownloader.SettingsPath, "ProxyAddress", AddressBox.Text.Trim)
        DialogResult = True
    End Sub

End Class
