' Collects a CD key in a dialog and activates it against a remote registration web service,
' handing the returned license text back to the caller. The caller calls InitForm, sets KeyVersion
' and mcClearKeyVersion, shows the form, then reads CdKey and BinaryLic once DialogResult is OK.
' Register validates the key and builds the service client with either a user-entered proxy or
' default credentials. The reply is accepted only if it parses as XML.
Imports System.Xml
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports CustomAction_Installer.org.mvps.xport
Public Class frmInputCdKey
    Inherits System.Windows.Forms.Form


    Private mcCdKey As String = String.Empty
    Private mcKeyVersion As String = String.Empty
    ''' <summary>
    ''' Passed unchanged as the third argument of Register3; the caller fills it before showing the
    ''' dialog.
    ''' </summary>
    Friend mcClearKeyVersion As String()
    Private mcMessage As String = String.Empty
    Private mcBinaryLic As String

    Private Const PRODUCT_ID As String = "XPORTTOOLS.TXTCLIENT"

    Private Enum xPortErrorCodes
        InvalidCdKey = -2000
        TrialCleintAlreadyRegistered = -2001
        RetailCleintAlreadyRegistered = -2003
    End Enum


    Const MAX_RETRY_COUNT As Integer = 3

    Friend ReadOnly Property CdKey() As String
        Get
            Return mcCdKey
        End Get
    End Property

    Friend WriteOnly Property KeyVersion() As String
        Set(ByVal Value As String)
            mcKeyVersion = Value
        End Set
    End Property

    Friend ReadOnly Property Message() As String
        Get
            Return mcMessage
        End Get
    End Property


    Friend ReadOnly Property BinaryLic() As String
        Get
            Return mcBinaryLic
        End Get
    End Property


    ''' <summary>
    ''' Resets state before each showing: clears any earlier license, collapses the proxy panel, and
    ''' defaults the result to Cancel so closing the window any other way reports a cancel.
    ''' </summary>
    Friend Sub InitForm()
        mcBinaryLic = Nothing
        chkProxy.Checked = False
        grpProxy.Visible = False
        Me.Height = 217
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click

        ' The dialog stays open: the Register button carries no DialogResult, since Mono starts
        ' closing a modal form as soon as a button sets one. Only a license that parses as XML
        ' sets OK and closes the form.
        Me.DialogResult = Windows.Forms.DialogResult.None
        ' The length check runs before dashes are removed, so dashes count toward the 32
        ' characters.
        If txtCDKey.Text.Trim.Length < 32 Then
            MessageBox.Show("Incorrect CD key input information. Please input full CD key.")
            txtCDKey.Select()
            txtCDKey.Focus()
            Exit Sub
        End If

        mcCdKey = txtCDKey.Text.Replace("-", "").Trim

        Dim lcMessage As String
        Try
            mcBinaryLic = Register(mcKeyVersion, mcClearKeyVersion, False, lcMessage)
            ' Any message returned through lcMessage is shown, and the dialog stays open for
            ' another attempt.
            If lcMessage <> String.Empty Then
                MessageBox.Show(lcMessage)
                Exit Sub
            End If

            ' VB treats Nothing as equal to String.Empty, so the Nothing returned when proxy
            ' fields are missing also ends up here.
            If mcBinaryLic = String.Empty Then
                MessageBox.Show("Error during obtaining license information. Please contact manufacturer of the product.")
                Exit Sub
            Else

                'make sure the license is valid XML
                Dim loDom As New XmlDocument
                ' LoadXml throws on malformed text; the Catch below shows that error and
                ' DialogResult stays None.
                loDom.LoadXml(mcBinaryLic)


                mcMessage = String.Empty
                Me.DialogResult = Windows.Forms.DialogResult.OK

                Exit Sub
            End If

        Catch loEx As Exception
            MessageBox.Show(loEx.Message)
        End Try

    End Sub

    Private Function Register(ByVal lcIDS As String, _
    ByVal lcIDS2 As String(), _
    ByVal llReactivate As Boolean, _
    ByRef lcMessage As String) As String

        ' The key version is split on dashes and sent as an array, e.g. "1-2-3" becomes three
        ' elements.
        Dim laKeys As String() = Split(lcIDS, "-")

        Dim loCredentials As NetworkCredential

        Dim loProxy As WebProxy

        Dim loReg As xPortTools3
        Try
            loReg = New xPortTools3

            ' With a proxy, the host and a numeric port are required; credentials come from the
            ' text boxes unless the default-credentials box is checked.
            If chkProxy.Checked Then
                If txtHost.Text.Trim <> String.Empty AndAlso _
                txtPort.Text.Trim <> String.Empty AndAlso _
                IsNumeric(txtPort.Text.Trim) Then
                    loProxy = New WebProxy(txtHost.Text.Trim, Convert.ToInt32(txtPort.Text.Trim))
                    loProxy.BypassProxyOnLocal = True
                    If chkUseDefault.Checked = False Then
                        loCredentials = New NetworkCredential(txtUser.Text, txtpassword.Text, txtDomain.Text)
                        loProxy.Credentials = loCredentials
                    Else
                        loProxy.Credentials = CredentialCache.DefaultCredentials
                    End If
                    loReg.Proxy = loProxy
                Else
                    MessageBox.Show("Missing Proxy Server IP/Name or Port Number")
                    Return Nothing
                End If
            Else
                loReg.Credentials = CredentialCache.DefaultCredentials
            End If

            Return loReg.Register3(mcCdKey, laKeys, lcIDS2, PRODUCT_ID, llReactivate, lcMessage)
        Catch loEx As Exception
            ' Any failure, including one from the service call, is rethrown with a connectivity
            ' hint and the original message for btnRegister_Click to display.
            Throw New ApplicationException("Error during license activation. Please check if you have an active Internet connection and/or firewall does not prevent application to communicate with the registration server." + vbCrLf + loEx.Message)
        Finally
            loReg = Nothing
        End Try
    End Function


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clearing the key lets the caller see an empty CdKey after a cancel.
        mcCdKey = String.Empty
    End Sub

    Private Sub chkProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProxy.CheckedChanged
        grpProxy.Enabled = chkProxy.Checked
        grpProxy.Visible = chkProxy.Checked

        If chkProxy.Checked Then
            ' The taller height makes room for the proxy group; 217 is the collapsed height that
            ' InitForm also uses.
            Me.Height = 407
        Else
            Me.Height = 217
        End If
    End Sub

    Private Sub chkUseDefault_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseDefault.CheckedChanged
        ' User, password and domain stay editable only while explicit proxy credentials will be
        ' sent.
        txtDomain.Enabled = Not chkUseDefault.Checked
        txtpassword.Enabled = Not chkUseDefault.Checked
        txtUser.Enabled = Not chkUseDefault.Checked
    End Sub

End Class
