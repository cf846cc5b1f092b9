Imports Microsoft.Win32
Imports MortgageCalc.modSecurity

''' <summary>
''' Each test runs the program through its main form, one fresh program per call to RunProgram, and
''' reads or writes the program's registry key to set the trial start.
''' </summary>
Public Class MortgageCalcTests

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this constructor runs before each test and
    ''' clears the registry, so that no test sees another test's stored first run.
    ''' </summary>
    Public Sub New()
        ClearRegistry()
    End Sub

    ' Stores a first run that lies the given number of days back, as the program stores it.
    Private Shared Sub StartedDaysAgo(ByVal days As Double)
        ' Runs the program's security setup before funEncrypt is used with keyEncryptionKey.
        subInitSecurity()
        ' The date is moved back by a number of days that may be fractional, so 9.5 lies nine days
        ' and twelve hours back.
        subUpdateRegistryKeyValue(AppKey, "Run", funEncrypt(Format(Now.AddDays(-days), "yyyy/MM/dd HH:mm:ss"), keyEncryptionKey))
    End Sub

    <Fact>
    Public Sub StartOpensTheWindowAndStoresTheTrialStart()
        RunProgram(Sub(f)
                       Assert.Equal("Mortgage Calculator", f.Text)
                       Assert.True(f.Visible)
                       Assert.True(f.pnlMain.Enabled)
                       ' The first start stores "Run" itself; it must not hold the plain date
                       ' separator, and it must decrypt to a time within the last minute.
                       Dim stored As String = CStr(Registry.LocalMachine.OpenSubKey(AppKey).GetValue("Run"))
                       Assert.DoesNotContain("/", stored)
                       Assert.InRange(CDate(funDecrypt(stored, keyEncryptionKey)), Now.AddMinutes(-1), Now)
                   End Sub)
    End Sub

    <Fact>
    Public Sub StartAfterSixtyDaysDisablesDataEntry()
        ' The values 59 and 61 fall on either side of the sixty-day limit, and each RunProgram
        ' starts a new program that reads the stored start again.
        StartedDaysAgo(59)
        RunProgram(Sub(f) Assert.True(f.pnlMain.Enabled))
        StartedDaysAgo(61)
        RunProgram(Sub(f) Assert.False(f.pnlMain.Enabled))
    End Sub

    <Fact>
    Public Sub CalculateGivesPaymentAndScheduleByYear()
        RunProgram(Sub(f)
                       ' A 6% yearly rate is 0.5% a month, so 100,000 over 360 months gives
                       ' 599.55, and the first month's interest is 100,000 × 0.005 = 500.00,
                       ' leaving 99.55 of principal.
                       f.nudTermYears.Value = 30
                       f.txtInterest.Text = "6"
                       f.txtPrincipal.Text = "100000"
                       f.mnuCalculate.PerformClick()
                       Assert.Equal("$599.55 Monthly Payment", f.lblToPay.Text)
                       Assert.Equal("6.0000", f.txtInterest.Text)
                       Assert.Equal("100,000.00", f.txtPrincipal.Text)
                       ' Year 1 takes rows 0 to 15: its heading, twelve monthly rows and three
                       ' further rows, so the heading for year 2 is at row 16.
                       Dim rows As String() = f.lbxPayments.Items.Cast(Of String)().ToArray()
                       Assert.Equal("Year # 1", rows(0))
                       Assert.Equal("    1     $100,000.00          $500.00         $99.55", rows(1))
                       Assert.Equal("Year # 2", rows(16))
                       Assert.Equal(30, rows.Count(Function(r) r.StartsWith("Year # ")))
                       Assert.Equal("Total Principal Paid: $100,000.00", rows(rows.Length - 3))
                       ' The unrounded payment of about 599.5505 times 360 is 215,838.19, and
                       ' after the 100,000 of principal that leaves this interest.
                       Assert.Equal("Total Interest Paid: $115,838.19", rows(rows.Length - 2))
                   End Sub)
    End Sub

    <Fact>
    Public Sub TextThatIsNoNumberTurnsIntoZero()
        RunProgram(Sub(f)
                       f.txtInterest.Text = "5"
                       ' A valid value followed by text that is not a number still ends as zero,
                       ' both in the box and in the field behind it.
                       f.txtInterest.Text = "abc"
                       f.txtPrincipal.Text = "1,000"
                       f.txtPrincipal.Text = "x1"
                       Assert.Equal("0.0000", f.txtInterest.Text)
                       Assert.Equal("0.00", f.txtPrincipal.Text)
                       Assert.Equal(0.0, f.dblInterest)
                       Assert.Equal(0.0, f.dblPrincipal)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ClearValuesResetsTheForm()
        RunProgram(Sub(f)
                       f.nudTermYears.Value = 15
                       f.txtInterest.Text = "4.5"
                       f.txtPrincipal.Text = "2000"
                       f.mnuCalculate.PerformClick()
                       f.mnuClear.PerformClick()
                       ' After Clear, the term is set back to 1 and the schedule list is empty.
                       Assert.Equal(1D, f.nudTermYears.Value)
                       Assert.Equal("0.0000", f.txtInterest.Text)
                       Assert.Equal("0.00", f.txtPrincipal.Text)
                       Assert.Equal("To Pay", f.lblToPay.Text)
                       Assert.Equal(0, f.lbxPayments.Items.Count)
                   End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsUnregisteredOrExpired()
        RunProgram(Sub(f)
                       ' WhileModal closes the About box after inspecting it, so the test does not
                       ' wait on a modal window.
                       WhileModal(AddressOf f.mnuAbout.PerformClick,
                                  Sub(about)
                                      Dim a = DirectCast(about, Global.MortgageCalc.frmAbout)
                                      Assert.Equal("MortgageCalc v" & GetType(Global.MortgageCalc.frmMain).Assembly.GetName().Version.ToString(), a.lblAppName.Text)
                                      Assert.Equal("© " & Now.Year & " ObbeVik, Inc.", a.lblCopy.Text)
                                      Assert.StartsWith("MortgageCalc: Unregistered.", a.lblRegistration.Text)
                                      Assert.Equal(Drawing.Color.RoyalBlue, a.lblRegistration.ForeColor)
                                  End Sub)
                       ' The start is moved while the program runs, and the second About box shows
                       ' the expired state, so About reads the stored start each time it opens.
                       StartedDaysAgo(61)
                       WhileModal(AddressOf f.mnuAbout.PerformClick,
                                  Sub(about)
                                      Dim a = DirectCast(about, Global.MortgageCalc.frmAbout)
                                      Assert.StartsWith("MortgageCalc: Expired.", a.lblRegistration.Text)
                                      Assert.Equal(Drawing.Color.Red, a.lblRegistration.ForeColor)
                                  End Sub)
                   End Sub)
    End Sub

    <Fact>
    Public Sub RegisterShowsOwnerAndDaysAndRefusesBadCodes()
        RunProgram(Sub(f)
                       ' This start lies 9.5 days back, which leaves 60 − 9.5 = 50.5 days; the
                       ' dialog shows this as 50.
                       StartedDaysAgo(9.5)
                       WhileModal(AddressOf f.mnuRegister.PerformClick,
                                  Sub(dialog)
                                      Dim r = DirectCast(dialog, Global.MortgageCalc.frmRegistration)
                                      Assert.Equal(Environment.UserName, r.lblName.Text)
                                      Assert.Equal("50 Days left", r.lblTrialDaysLeft.Text)
                                      r.txtRegistrationCode.Text = ""
                                      Assert.Equal("Registration code cannot be empty!", MessagesOf(AddressOf r.MenuItem1.PerformClick))
                                      ' A code containing a letter does not survive in the box;
                                      ' the box ends up empty.
                                      r.txtRegistrationCode.Text = "12a"
                                      Assert.Equal("", r.txtRegistrationCode.Text)
                                      r.txtRegistrationCode.Text = "12"
                                      ' A code made only of digits can still be refused.
                                      Assert.Equal("Registration code is invalid.", MessagesOf(AddressOf r.MenuItem1.PerformClick))
                                      r.MenuItem2.PerformClick()
                                      Assert.False(r.Visible)
                                  End Sub)
                       ' Because both codes were refused, no RegistrationCode value is stored.
                       Assert.Null(Registry.LocalMachine.OpenSubKey(AppKey).GetValue("RegistrationCode"))
                       StartedDaysAgo(61)
                       WhileModal(AddressOf f.mnuRegister.PerformClick,
                                  Sub(dialog)
                                      Dim r = DirectCast(dialog, Global.MortgageCalc.frmRegistration)
                                      Assert.Equal("Expired! Please register to continue using.", r.lblTrialDaysLeft.Text)
                                  End Sub)
                   End Sub)
    End Sub

End Class
