' *** RF Tools licensing: shown by GetInquiry when no licence is active for this version
Public Class LicenseInfoForm
    Inherits Form

    Public Sub New()
        Text = "RF Tools Licensing"
        ClientSize = New Size(380, 110)
        StartPosition = FormStartPosition.CenterScreen
        Dim Message As New Label With {.Text = "No RF Tools licence is active for Revit 2018.", .Location = New Point(15, 20), .AutoSize = True}
        Dim OKButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(290, 70)}
        Controls.Add(Message)
        Controls.Add(OKButton)
        AcceptButton = OKButton
    End Sub

End Class
