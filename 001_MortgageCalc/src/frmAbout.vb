Public Class frmAbout

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblAppName.Text = Me.GetType().Assembly.GetName.Name & " v" & Me.GetType().Assembly.GetName.Version.ToString
        lblCopy.Text = "© " & Year(Now) & " ObbeVik, Inc."


        If funIsRegistered() Then
            ' A registered copy shows the device owner's name, read from the Windows Mobile system
            ' state.
            lblRegistration.Text = Me.GetType().Assembly.GetName.Name & " registered to " & Microsoft.WindowsMobile.Status.SystemState.OwnerName
        Else
            lblRegistration.ForeColor = System.Drawing.Color.RoyalBlue
            lblRegistration.Text = Me.GetType().Assembly.GetName.Name & ": Unregistered."
            lblRegistration.Text = lblRegistration.Text & vbLf & "To register this copy you must go to Menu/Register and enter the Registration Code that will be provided upon purchase of a license."
            ' This check runs only for unregistered copies; if the trial has ended, the blue
            ' unregistered message is replaced by red expired text.
            If funIsTrialPeriodActive() = False Then
                lblRegistration.ForeColor = System.Drawing.Color.Red
                lblRegistration.Text = Me.GetType().Assembly.GetName.Name & ": Expired."
                lblRegistration.Text = lblRegistration.Text & vbLf & "This Trial has Expired! Please register to continue using. To register this copy you must go to Menu/Register and enter the Registration Code that will be provided upon purchase of a license."
            End If
        End If
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub
End Class
