Imports NUnit.Framework
Imports CustomAction_Installer.org.mvps.xport

' Job 5: the public SOAP client.
Public Class ClientTests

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

End Class
