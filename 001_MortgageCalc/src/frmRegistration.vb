' Shows the device owner's name and the licence state: registered if funIsRegistered is true,
' otherwise the trial days left or an expiry notice. The first-run date comes from the registry
' value "Run" under a key built from frmMain's assembly name, passed through funDecrypt with
' modSecurity.keyEncryptionKey. One menu item hands the typed code to subRegisterSoftware; the
' other closes the form.
Imports Microsoft.WindowsMobile.Status

Public Class frmRegistration

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Call subRegisterSoftware(txtRegistrationCode.Text)
    End Sub

    Private Sub frmRegistration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtmFirstRunDate As Date

        lblName.Text = SystemState.OwnerName

        If funIsRegistered() Then
            lblTrialDaysLeftTitle.Text = ""
            lblTrialDaysLeft.Text = "Registered"
            txtRegistrationCode.Enabled = False
        Else
            dtmFirstRunDate = funDecrypt(funGetRegistryKey("SOFTWARE\ObbeVik\" & My.Forms.frmMain.GetType.Assembly.GetName.Name, "Run"), modSecurity.keyEncryptionKey)
            ' The trial ends 60 days after the first run. For example, a first run 50 days ago
            ' leaves 10 days, while a difference of zero or less shows the expiry text.
            If DateDiff(DateInterval.Day, Now, DateAdd(DateInterval.Day, 60, dtmFirstRunDate)) > 0 Then
                lblTrialDaysLeft.Text = Format(DateDiff(DateInterval.Day, Now, DateAdd(DateInterval.Day, 60, dtmFirstRunDate)), "#0 Days left")
            Else
                lblTrialDaysLeft.ForeColor = System.Drawing.Color.Red
                lblTrialDaysLeft.Text = "Expired! Please register to continue using."
            End If
        End If

    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Close()
    End Sub

    Private Sub txtRegistrationCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRegistrationCode.TextChanged
        ' Appending "0" lets an empty or blank box pass as numeric. Any other non-numeric entry
        ' clears the whole box.
        If Not IsNumeric(Trim(txtRegistrationCode.Text) + "0") Then
            txtRegistrationCode.Text = ""
        End If
    End Sub

End Class
