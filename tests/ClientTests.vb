Imports NUnit.Framework
Imports CustomAction_Installer.org.mvps.xport

' The public SOAP client.
Public Class ClientTests

    ''' <summary>
    ''' The settings entry holds url only while the constructor runs; Finally puts the saved value
    ''' back, so tests that run later see the default URL again.
    ''' </summary>
    Private Shared Function WithServiceUrl(ByVal url As String) As xPortTools3
        Dim settings = Global.CustomAction_Installer.My.MySettings.Default
        Dim saved As String = settings.Uninstall_org_mvps_xport_xPortTools3
        settings("Uninstall_org_mvps_xport_xPortTools3") = url
        Try
            Return New xPortTools3
        Finally
            settings("Uninstall_org_mvps_xport_xPortTools3") = saved
        End Try
    End Function

    ''' <summary>
    ''' A localhost URL on port 8080 turns default credentials on, and the host is matched
    ''' regardless of case. Setting Url later turns them off again unless they were set explicitly.
    ''' Port 80 and the default URL leave them off.
    ''' </summary>
    <Test> Public Sub LocalUrlSwitchesDefaultCredentialsUntilSetExplicitly()
        Dim client = WithServiceUrl("http://LocalHost:8080/xPortTools3.asmx")
        Assert.IsTrue(client.UseDefaultCredentials)
        client.Url = "http://licensing.example/xPortTools3.asmx"
        Assert.IsFalse(client.UseDefaultCredentials)

        client = WithServiceUrl("http://localhost:8080/xPortTools3.asmx")
        client.UseDefaultCredentials = True
        client.Url = "http://licensing.example/xPortTools3.asmx"
        Assert.IsTrue(client.UseDefaultCredentials)

        Assert.IsFalse(WithServiceUrl("http://localhost:80/xPortTools3.asmx").UseDefaultCredentials)
        Assert.IsFalse(New xPortTools3().UseDefaultCredentials)
    End Sub

    Private Shared ReadOnly IDs() As String = {"0123456789ABCDEF"}
    Private Shared ReadOnly IDs2() As String = {"2"}

    <Test> Public Sub Register3ReturnsTheServiceResultAndMessage()
        Dim message As String = "sent"
        ' The server sends an empty Register3Result, which the client returns as "". The refusal
        ' comes back through the ByRef message, which replaces "sent".
        Assert.AreEqual("", New xPortTools3().Register3("ABCD1234EF567890ABCD1234EF567890", IDs, IDs2, "XPORTTOOLS.TXTCLIENT", False, message))
        Assert.AreEqual(LicenseServerStandIn.REFUSAL, message)
    End Sub

    ''' <summary>Calls Register3Async and waits for Register3Completed.</summary>
    Private Shared Function RegisterAsync(ByVal client As xPortTools3) As Register3CompletedEventArgs
        ' The handler may run on another thread, so it stores e and sets the event. A limit of 20
        ' seconds fails the test instead of letting it hang when Register3Completed never comes.
        Dim completed As Register3CompletedEventArgs = Nothing
        Dim signal As New Threading.ManualResetEvent(False)
        AddHandler client.Register3Completed, Sub(sender, e)
                                                  completed = e
                                                  signal.Set()
                                              End Sub
        client.Register3Async("ABCD1234EF567890ABCD1234EF567890", IDs, IDs2, "XPORTTOOLS.TXTCLIENT", False, "sent")
        Assert.IsTrue(signal.WaitOne(20000))
        Return completed
    End Function

    <Test> Public Sub AsyncCallsGiveTheSameRefusal()
        Dim client As New xPortTools3
        Dim completed = RegisterAsync(client)
        Assert.AreEqual("", completed.Result)
        Assert.AreEqual(LicenseServerStandIn.REFUSAL, completed.lcMessage)

        Dim message As String = "sent"
        ' This is the Begin/End pair on the same client. EndRegister3 returns the result and
        ' writes the server's text into message. Reactivate=True makes no difference, since the
        ' server refuses every request alike.
        Dim pending = client.BeginRegister3("ABCD1234EF567890ABCD1234EF567890", IDs, IDs2, "XPORTTOOLS.TXTCLIENT", True, message, Nothing, Nothing)
        Assert.AreEqual("", client.EndRegister3(pending, message))
        Assert.AreEqual(LicenseServerStandIn.REFUSAL, message)
    End Sub

    <Test> Public Sub UnreachableServerFailsWithItsError()
        ' The server listens on 8080, not on 8099, so the request through this proxy cannot
        ' connect.
        Dim client As New xPortTools3 With {.Proxy = New Net.WebProxy("127.0.0.1", 8099)}
        Assert.Throws(Of Net.WebException)(Sub() client.Register3("ABCD1234EF567890ABCD1234EF567890", IDs, IDs2, "XPORTTOOLS.TXTCLIENT", False, ""))

        Dim completed = RegisterAsync(client)
        ' The asynchronous call does not throw. It reports the same WebException in Error, and
        ' reading Result then raises a TargetInvocationException that wraps it, as
        ' AsyncCompletedEventArgs does.
        Assert.IsInstanceOf(Of Net.WebException)(completed.Error)
        Assert.Throws(Of Reflection.TargetInvocationException)(Sub() completed.Result.ToString())
    End Sub

End Class
