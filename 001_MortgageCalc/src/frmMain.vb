''' <summary>
''' Computes a fixed monthly mortgage payment from a principal, an annual percentage rate and a term
''' in years. It then lists a month-by-month amortization schedule with yearly subtotals and overall
''' totals. The text boxes and the year selector keep the public fields current through their change
''' handlers, and they replace non-numeric text with zero text. The Calculate menu reads those
''' fields rather than parsing the controls itself. Clear resets the controls, and their change
''' handlers reset the fields in turn. subInitSecurity runs on load and again on every activation.
''' </summary>
Public Class frmMain

    Private Sub frmMain_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        subInitSecurity()

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        subInitSecurity()


    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        frmAbout.ShowDialog()
    End Sub

    Private Sub mnuRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRegister.Click
        frmRegistration.ShowDialog()
    End Sub

    ''' <summary>
    ''' These hold the last values parsed from the inputs. The payment is set back to zero and
    ''' recomputed on each Calculate.
    ''' </summary>
    Public dblMortgageMonthlyPayment As Double = 0
    Public dblPrincipal As Double = 0
    Public dblInterest As Double = 0
    Public intTerm As Int32 = 1
    Private Sub txtInterest_GotFocus(sender As Object, e As System.EventArgs) Handles txtInterest.GotFocus
        txtInterest.SelectAll()
    End Sub
    Private Sub txtInterest_TextChanged(sender As Object, e As System.EventArgs) Handles txtInterest.TextChanged
        ' Writing the zero text raises TextChanged again, and that pass parses it, so dblInterest
        ' becomes 0 instead of keeping a stale value.
        If Not IsNumeric(txtInterest.Text) Then
            txtInterest.Text = "0.0000"
        Else
            dblInterest = CDbl(txtInterest.Text)
        End If
    End Sub
    Private Sub txtPrincipal_GotFocus(sender As Object, e As System.EventArgs) Handles txtPrincipal.GotFocus
        txtPrincipal.SelectAll()
    End Sub

    Private Sub txtPrincipal_TextChanged(sender As Object, e As System.EventArgs) Handles txtPrincipal.TextChanged
        ' As with the rate, the reset text re-enters this handler and sets dblPrincipal to 0.
        If Not IsNumeric(txtPrincipal.Text) Then
            txtPrincipal.Text = "0.00"
        Else
            dblPrincipal = CDbl(txtPrincipal.Text)
        End If
    End Sub

    Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click
        nudTermYears.Value = 1
        txtInterest.Text = "0.0000"
        txtPrincipal.Text = "0.00"
        lbxPayments.Items.Clear()
        lblToPay.Text = "To Pay"
    End Sub

    Private Sub mnuCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculate.Click


        Dim dblCurrentMonthPrin As Double
        Dim dblBalance As Double = 0
        Dim dblInterestPaid As Double
        Dim dblTotalPrincipalPaid As Double = 0
        Dim dblSumPrincipalPaid As Double = 0
        Dim dblTotalInterestPaid As Double = 0
        Dim dblSumInterestPaid As Double = 0

        lbxPayments.Items.Clear()

        ' Reformatting the text raises TextChanged, so the fields are reparsed from the formatted
        ' text before the payment is computed.
        txtInterest.Text = Format(CDbl(txtInterest.Text), "#0.0000")
        txtPrincipal.Text = Format(CDbl(txtPrincipal.Text), "#,##0.00")

        If Not IsNumeric(nudTermYears.Value) Then
            nudTermYears.Value = 1
        Else
            intTerm = nudTermYears.Value
        End If
        dblMortgageMonthlyPayment = 0 'this keeps a payment from being remembered if options change
        ' Standard annuity payment with monthly rate r = rate/1200 over term*12 months. For
        ' example, 100,000 at 6% for 30 years gives r = 0.005, n = 360 and about $599.55 a month.
        ' At a rate of zero the principal is paid in equal parts.
        If dblInterest = 0 Then
            dblMortgageMonthlyPayment = dblPrincipal / (intTerm * 12)
        Else
            dblMortgageMonthlyPayment = dblPrincipal * (dblInterest / 1200 / (1 - (1 + dblInterest / 1200) ^ (-intTerm * 12))) 'formula
        End If
        lblToPay.Text = (Format(dblMortgageMonthlyPayment, "$#,##0.00") & " Monthly Payment")
        ' dblCurrentMonthPrin is the outstanding balance at the start of each month. dblBalance
        ' holds the fixed payment, not a balance.
        dblCurrentMonthPrin = dblPrincipal
        dblBalance = dblMortgageMonthlyPayment
        For i As Integer = 1 To intTerm * 12

            ' Months 1, 13, 25 and so on start a new year. The header number is i/12+1 rounded, so
            ' month 13 gives 2.08, which is shown as "2".
            If i Mod 12 = 1 Then
                If i <> 1 Then
                    lbxPayments.Items.Add("__________________________________________________________________________________________")
                End If
                lbxPayments.Items.Add("Year # " & Format((i / 12) + 1, "0"))
                dblTotalPrincipalPaid = 0
                dblTotalInterestPaid = 0
            End If

            ' Each month's interest is the opening balance times the monthly rate, and the rest of
            ' the payment goes to principal. For example, with 100,000 at 6%, month 1 pays 500.00
            ' interest and 99.55 principal, which leaves 99,900.45.
            dblInterestPaid = dblCurrentMonthPrin * (dblInterest / 1200)
            dblTotalPrincipalPaid += dblMortgageMonthlyPayment - dblInterestPaid
            dblTotalInterestPaid += dblInterestPaid

            ' Each row right-aligns the month, opening balance, interest and principal by padding
            ' them to widths of 5, 15, 14 and 12 characters.
            lbxPayments.Items.Add(Space(5 - Len(i.ToString)) & i.ToString & " " & Space(15 - Len(Format(dblCurrentMonthPrin, "$#,##0.00"))) & Format(dblCurrentMonthPrin, "$#,##0.00") & "   " & Space(14 - Len(Format(dblInterestPaid, "$#,##0.00"))) & Format(dblInterestPaid, "$#,##0.00") & "   " & Space(12 - Len(Format(dblMortgageMonthlyPayment - dblInterestPaid, "$#,##0.00"))) & Format(dblMortgageMonthlyPayment - dblInterestPaid, "$#,##0.00"))
            ' The balance is not reduced after the final month, so it keeps the opening balance of
            ' that month.
            If i + 1 <= intTerm * 12 Then
                dblCurrentMonthPrin = dblCurrentMonthPrin - (dblBalance - dblInterestPaid)
            End If

            ' Every twelfth month, the year's subtotals are added to the running sums and printed.
            ' Because the term is whole years, the last month always closes a year and brings on
            ' the final summary.
            If i Mod 12 = 0 Then
                dblSumPrincipalPaid += dblTotalPrincipalPaid
                dblSumInterestPaid += dblTotalInterestPaid
                lbxPayments.Items.Add("                                 -----------------     ----------------")
                lbxPayments.Items.Add(Space(30) & Space(14 - Len(Format(dblTotalInterestPaid, "$#,##0.00"))) & Format(dblTotalInterestPaid, "$#,##0.00") & "   " & Space(12 - Len(Format(dblTotalPrincipalPaid, "$#,##0.00"))) & Format(dblTotalPrincipalPaid, "$#,##0.00"))
                If i = intTerm * 12 Then
                    lbxPayments.Items.Add("")
                    lbxPayments.Items.Add("Balance after " & intTerm * 12 & " installments is " & Format(dblCurrentMonthPrin - dblCurrentMonthPrin, "$#,##0.00"))
                    lbxPayments.Items.Add("Total Principal Paid: " & Format(dblSumPrincipalPaid, "$#,##0.00"))
                    lbxPayments.Items.Add("Total Interest Paid: " & Format(dblSumInterestPaid, "$#,##0.00"))
                    lbxPayments.Items.Add("")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keeps intTerm in step with the selector, so Calculate and the zero-rate division use the
    ''' current term.
    ''' </summary>
    Private Sub nudTermYears_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudTermYears.ValueChanged
        If Not IsNumeric(nudTermYears.Value) Then
            nudTermYears.Value = 1
        Else
            intTerm = nudTermYears.Value
        End If
    End Sub
End Class
