Imports System.Reflection
Imports NUnit.Framework
Imports CustomAction_Installer

' Starts the licence-server stand-in on port 8080 for every test; the README's test command points
' the client at it with http_proxy.
<SetUpFixture> Public Class LicenseServerStandIn
    ''' <summary>What the stand-in answers for the key ABCD1234EF567890ABCD1234EF567890, the tests' full key.</summary>
    Public Const REFUSAL As String = "The CD key ABCD1234EF567890ABCD1234EF567890 is not valid for XPORTTOOLS.TXTCLIENT. No licence was issued."
    Private Shared server As Process
    Private Shared ReadOnly received As New List(Of String)

    <OneTimeSetUp> Public Sub Start()
        Dim started As New Threading.ManualResetEvent(False)
        server = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "LicenseServer.exe") & """ 8080") With {.UseShellExecute = False, .RedirectStandardOutput = True}}
        AddHandler server.OutputDataReceived, Sub(sender, e)
                                                  If e.Data Is Nothing Then Return
                                                  SyncLock received
                                                      If e.Data.StartsWith("Register3 ") Then received.Add(e.Data)
                                                  End SyncLock
                                                  started.Set()
                                              End Sub
        server.Start()
        server.BeginOutputReadLine()
        Assert.IsTrue(started.WaitOne(20000), "the licence-server stand-in did not start")
    End Sub

    <OneTimeTearDown> Public Sub [Stop]()
        server.Kill()
    End Sub

    ''' <summary>The lines the stand-in printed for the requests it received since the count given.</summary>
    Public Shared Function Requests(ByVal since As Integer) As List(Of String)
        Threading.Thread.Sleep(300)
        SyncLock received
            Return received.Skip(since).ToList()
        End SyncLock
    End Function

    Public Shared ReadOnly Property Count() As Integer
        Get
            SyncLock received
                Return received.Count
            End SyncLock
        End Get
    End Property
End Class

' Shows the CD-key dialog as the installer does, runs a user's action in it, reads and closes each
' message box it opens, and returns their texts. stayedOpen tells whether the dialog was still open
' after the action, when the user then cancels it.
Public Module DialogRunner
    Public Function Run(ByVal form As frmInputCdKey, ByVal action As Action, Optional ByRef stayedOpen As Boolean = False) As List(Of String)
        Return Run(Sub() form.ShowDialog(), Sub(dialog) action(), stayedOpen)
    End Function

    ''' <summary>The same, for the dialog that show opens itself, as Installer1.Install does.</summary>
    Public Function Run(ByVal show As Action, ByVal action As Action(Of frmInputCdKey), Optional ByRef stayedOpen As Boolean = False) As List(Of String)
        Dim messages As New List(Of String)
        Dim done, open, started As Boolean
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim form As frmInputCdKey = Application.OpenForms.OfType(Of frmInputCdKey).FirstOrDefault()
                                   Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                   If box IsNot Nothing Then
                                       messages.Add(Field(box, "msgbox_text"))
                                       CType(Field(box, "buttons"), Button())(0).PerformClick()
                                   ElseIf done Then
                                       timer.Stop()
                                       open = form IsNot Nothing AndAlso form.Visible
                                       If open Then form.btnCancel.PerformClick()
                                   ElseIf form IsNot Nothing AndAlso Not started Then
                                       started = True
                                       form.BeginInvoke(Sub()
                                                            action(form)
                                                            done = True
                                                        End Sub)
                                   End If
                               End Sub
        timer.Start()
        show()
        timer.Dispose()
        stayedOpen = open
        Return messages
    End Function

    Private Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>A CD-key dialog set up as Installer1.Install sets it up.</summary>
    Public Function NewDialog() As frmInputCdKey
        Dim dialog As New frmInputCdKey
        dialog.InitForm()
        dialog.KeyVersion = "0123456789ABCDEF-FEDCBA9876543210"
        dialog.mcClearKeyVersion = New String() {"2", "3"}
        Return dialog
    End Function
End Module
