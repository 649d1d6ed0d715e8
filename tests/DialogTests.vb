Imports NUnit.Framework

' The CD-key dialog, registering with the licence-server stand-in.
Public Class DialogTests

    <Test> Public Sub FullKeyIsSentAndRefusedThenCancelClears()
        Dim dialog = NewDialog()
        ' Every test shares one server and one list of printed lines, so this count marks where
        ' this test's own requests begin.
        Dim before As Integer = LicenseServerStandIn.Count
        Dim stayedOpen As Boolean
        Dim messages = Run(dialog, Sub()
                                       ' The key is typed with dashes but sent without them, so
                                       ' the server sees 32 characters.
                                       dialog.txtCDKey.Text = "ABCD-1234-EF56-7890-ABCD-1234-EF56-7890"
                                       dialog.btnRegister.PerformClick()
                                   End Sub, stayedOpen)
        CollectionAssert.AreEqual({LicenseServerStandIn.REFUSAL}, messages)
        Assert.IsTrue(stayedOpen)
        ' The request line shows KeyVersion split at "-" into IDs and mcClearKeyVersion as IDs2.
        ' RawUrl is the full service address because the client reaches the server as an HTTP
        ' proxy.
        CollectionAssert.AreEqual({"Register3 http://licensing.example/xPortTools3.asmx CdKey=ABCD1234EF567890ABCD1234EF567890 IDs=0123456789ABCDEF-FEDCBA9876543210 IDs2=2-3 ProductToActivate=XPORTTOOLS.TXTCLIENT Reactivate=false"}, LicenseServerStandIn.Requests(before))
        ' The refusal leaves the dialog open. After the runner's Cancel click, the result is
        ' Cancel and CdKey is empty.
        Assert.AreEqual(DialogResult.Cancel, dialog.DialogResult)
        Assert.AreEqual("", dialog.CdKey)
    End Sub

    <Test> Public Sub ShortKeyIsNotSent()
        Dim dialog = NewDialog()
        Dim before As Integer = LicenseServerStandIn.Count
        Dim stayedOpen As Boolean
        Dim messages = Run(dialog, Sub()
                                       ' Once the spaces are trimmed, 30 characters remain, two
                                       ' fewer than a full key. The dialog therefore shows its
                                       ' message and sends nothing.
                                       dialog.txtCDKey.Text = "  ABCD1234EF567890ABCD1234EF5678 "
                                       dialog.btnRegister.PerformClick()
                                   End Sub, stayedOpen)
        CollectionAssert.AreEqual({"Incorrect CD key input information. Please input full CD key."}, messages)
        Assert.IsTrue(stayedOpen)
        Assert.IsEmpty(LicenseServerStandIn.Requests(before))
    End Sub

    <Test> Public Sub ProxyGroupAndCredentialFieldsFollowTheirBoxes()
        Dim dialog = NewDialog()
        Dim seen As New List(Of Object)
        Run(dialog, Sub()
                        dialog.chkProxy.Checked = True
                        seen.AddRange({dialog.grpProxy.Visible, dialog.grpProxy.Enabled, dialog.Height, dialog.txtUser.Enabled})
                        dialog.chkUseDefault.Checked = False
                        seen.AddRange({dialog.txtUser.Enabled, dialog.txtpassword.Enabled, dialog.txtDomain.Enabled})
                        dialog.chkProxy.Checked = False
                        seen.AddRange({dialog.grpProxy.Visible, dialog.Height})
                    End Sub)
        ' Checking chkProxy shows and enables the group and grows the form to 407, while txtUser
        ' stays disabled as long as chkUseDefault is checked. Unchecking chkUseDefault enables
        ' user, password and domain, and unchecking chkProxy hides the group and brings the height
        ' back to 217.
        CollectionAssert.AreEqual({True, True, 407, False, True, True, True, False, 217}, seen)
    End Sub

    ''' <summary>
    ''' Registers the full key through the given proxy host and port with explicit credentials (user
    ''' only, no password) and returns the texts of the message boxes.
    ''' </summary>
    Private Shared Function RegisterThroughProxy(ByVal host As String, ByVal port As String) As List(Of String)
        Dim dialog = NewDialog()
        Return Run(dialog, Sub()
                               dialog.txtCDKey.Text = "ABCD1234EF567890ABCD1234EF567890"
                               dialog.chkProxy.Checked = True
                               dialog.chkUseDefault.Checked = False
                               dialog.txtUser.Text = "user"
                               dialog.txtHost.Text = host
                               dialog.txtPort.Text = port
                               dialog.btnRegister.PerformClick()
                           End Sub)
    End Function

    <Test> Public Sub RegisterGoesThroughTheProxyFields()
        Dim before As Integer = LicenseServerStandIn.Count
        CollectionAssert.AreEqual({LicenseServerStandIn.REFUSAL}, RegisterThroughProxy("127.0.0.1", "8080"))
        StringAssert.StartsWith("Register3 http://licensing.example/xPortTools3.asmx CdKey=ABCD1234EF567890ABCD1234EF567890", LicenseServerStandIn.Requests(before).Single())

        ' Nothing listens on 8099. The message must start with the hint and carry the cause on a
        ' further line.
        Dim messages = RegisterThroughProxy("127.0.0.1", "8099")
        StringAssert.StartsWith("Error during license activation. Please check", messages.Single())
        Assert.That(messages.Single().Split(vbLf).Length, [Is].GreaterThan(1), "the cause follows the hint")
    End Sub

    <Test> Public Sub MissingProxyHostOrPortSendsNothing()
        Dim before As Integer = LicenseServerStandIn.Count
        ' The two cases are an empty host and a port that is not a number. Each must stop before
        ' any request, so no line appears after the saved count.
        For Each proxy In {({"", "8080"}), ({"127.0.0.1", "port"})}
            Dim messages = RegisterThroughProxy(proxy(0), proxy(1))
            Assert.AreEqual("Missing Proxy Server IP/Name or Port Number", messages.First())
        Next
        Assert.IsEmpty(LicenseServerStandIn.Requests(before))
    End Sub

End Class
