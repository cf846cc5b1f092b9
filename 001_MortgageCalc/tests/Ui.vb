Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Runs the program as its start does, on a thread of its own: the default forms of My.Forms
''' belong to the thread that uses them, so each test gets new ones.
''' </summary>
Module Ui

    Public Const AppKey As String = "SOFTWARE\ObbeVik\MortgageCalc"

    Private ReadOnly registryFolder As String = KeepRegistryApart()

    ' Mono keeps LocalMachine in the folder that MONO_REGISTRY_PATH names; the tests use one of
    ' their own, empty at the start of each test.
    Private Function KeepRegistryApart() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "MortgageCalc.Tests." & Process.GetCurrentProcess().Id)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", folder)
        Return folder
    End Function

    Public Sub ClearRegistry()
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\ObbeVik", False)
    End Sub

    ''' <summary>Starts the program, hands its main form to whileRunning, then closes it.</summary>
    Public Sub RunProgram(ByVal whileRunning As Action(Of Global.MortgageCalc.frmMain))
        Dim failure As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Dim timer As New System.Windows.Forms.Timer With {.Interval = 300}
                                    AddHandler timer.Tick, Sub()
                                                               timer.Stop()
                                                               Try
                                                                   whileRunning(Global.MortgageCalc.My.MyProject.Forms.frmMain)
                                                               Catch ex As Exception
                                                                   failure = ex
                                                               Finally
                                                                   Global.MortgageCalc.My.MyProject.Forms.frmMain.Close()
                                                               End Try
                                                           End Sub
                                    timer.Start()
                                    Global.MortgageCalc.My.MyProject.Application.Run(New String() {})
                                Catch ex As Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        If Not t.Join(60000) Then Throw New TimeoutException("the program did not close")
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ''' <summary>
    ''' Calls open, which shows a modal window; once it is up, inspect gets it and it is closed,
    ''' so that no test waits on a dialog or a message box.
    ''' </summary>
    Public Sub WhileModal(ByVal open As Action, ByVal inspect As Action(Of Form))
        Dim failure As Exception = Nothing
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' The newest modal window is the one on top.
                                   For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                                       Dim f As Form = Application.OpenForms(i)
                                       If f.Modal AndAlso f.Visible Then
                                           timer.Stop()
                                           Try
                                               inspect(f)
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        open()
        timer.Stop()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>The text of a message box, and an empty string for any other window.</summary>
    Public Function MessageText(ByVal f As Form) As String
        Dim field As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If field Is Nothing Then Return ""
        Return CStr(field.GetValue(f))
    End Function

    ''' <summary>The message of every message box that action shows.</summary>
    Public Function MessagesOf(ByVal action As Action) As String
        Dim said As String = ""
        WhileModal(action, Sub(f) said &= MessageText(f))
        Return said
    End Function

End Module
