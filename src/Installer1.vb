' Runs as an installer custom action that activates a license during setup and removes the license
' file at uninstall. Install collects machine identifiers through WMI and the registry (GetKey,
' AddItemToArray, GetRegItem), hashes each one with a keyed MACTripleDES in GetVersion, and hands
' the dash-joined hashes to frmInputCdKey, which returns license XML. That XML is then stored in
' the registry by InstallLicense and written as a file in the target folder. A failure along that
' path is rethrown as InstallException, so setup stops, while Uninstall catches its own exceptions
' so it does not throw.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Management
Imports System.Text
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Windows.Forms


''' <summary>
''' RunInstaller(True) lets installer tooling find this class and call Install and Uninstall with
''' the Context.Parameters passed in by setup.
''' </summary>
<RunInstaller(True)> Public Class Installer1
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Compared with Environment.OSVersion.Version.Major in GetKey; only this major version selects
    ''' HKEY_VERSION_NT as the registry path to read.
    ''' </summary>
    Private Const WinXP As Integer = 5
    ''' <summary>
    ''' Registry key and value read by GetRegItem as the last machine identifier, used only when WMI
    ''' gave no nonblank OS serial number.
    ''' </summary>
    Private Const HKEY_VERSION_NT As String = "Software\Microsoft\Windows\CurrentVersion"
    Private Const HKEY_VALUE As String = "ProductId"
    ''' <summary>
    ''' Subkey and value under which InstallLicense stores the license XML, in both HKLM and HKCU.
    ''' </summary>
    Private Const HKEY_LICENSE As String = "Software\xPortTools\TxtClient"
    Private Const HKEY_LICENSE_VALUE As String = "Settings"
    ''' <summary>
    ''' Used both when writing the license into the target folder and when Uninstall looks for the
    ''' file to delete.
    ''' </summary>
    Private Const LIC_FILE_NAME As String = "xPortTools.TxtClient.lic"
    Private Const PRODUCT_ID As String = "XPORTTOOLS.TXTCLIENT"
    ' The source id fills all 24 bytes of the MACTripleDES key: Mono refuses a key whose last 8 bytes
    ' are zero, a weak DES key.
    Private Const SOURCE_ID As String = "YOUR_SOURCE_ID_GOES_HERE"
    Private Const MAX_RETRY_COUNT As Integer = 3

    ''' <summary>
    ''' Order matters: the base installer runs first, identifiers are gathered and hashed before the
    ''' dialog opens because the dialog needs KeyVersion, and the registry and file writes happen
    ''' only after the dialog returns OK with license XML.
    ''' </summary>
    Public Overloads Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        ' TargetFolder comes from the setup's custom action data; when it is empty the license is
        ' stored in the registry only, and no file or success message is produced.
        Dim targetPath As String = Context.Parameters.Item("TargetFolder")
        Dim lcKey() As String = Nothing
        ' Starts as an empty array; GetKey fills it in step with the identifiers, one entry per
        ' identifier recording which source produced it.
        ReDim lcKey(-1)
        MyBase.Install(stateSaver)
        Dim Ids() As String = Me.GetKey(lcKey)
        ' Example: three identifiers give three 16-digit hex hashes joined by dashes, since
        ' MACTripleDES yields 8 bytes per identifier.
        Dim lcKeyVersion As String = Me.GetVersion(SOURCE_ID, Ids)
        Ids = Split(lcKeyVersion, "-")
        If Ids Is Nothing Then
            MessageBox.Show("Cannot obtain installation information.")
            Throw New InstallException("Cannot obtain installation information. Please check if you have permissions to install applications on current PC.")
        End If
        Dim aXmlLicenseDoc As XmlDocument
        Try
            ' The dialog gets both the hashed string and the per-identifier source tags; on OK its
            ' BinaryLic holds the license as XML text.
            Dim lc As New frmInputCdKey
            lc.InitForm()
            lc.KeyVersion = lcKeyVersion
            lc.mcClearKeyVersion = lcKey
            If lc.ShowDialog() = DialogResult.OK Then
                aXmlLicenseDoc = New XmlDocument
                ' With no resolver, loading the returned XML does not fetch external DTDs or
                ' entities.
                aXmlLicenseDoc.XmlResolver = Nothing
                aXmlLicenseDoc.LoadXml(lc.BinaryLic)
            Else
                Throw New InstallException("Installation cancelled.")
            End If
        Catch ex As Exception
            ' Cancellation, a dialog error and malformed XML all surface as InstallException,
            ' which makes setup abort the install.
            Throw New InstallException(ex.Message)
        End Try
        Dim lcRet As String

        Try
            ' A non-empty return is an error message from InstallLicense and is turned into an
            ' install failure.
            lcRet = Me.InstallLicense(aXmlLicenseDoc, HKEY_LICENSE, HKEY_LICENSE_VALUE)
            If lcRet <> String.Empty Then
                Throw New InstallException(lcRet)
            End If

        Catch ex As Exception
            Throw New InstallException(ex.Message)
        End Try
        If targetPath <> String.Empty Then
            ' False overwrites an existing license file; Save, Flush and Close run before the
            ' success message so the XML is on disk when it appears.
            Dim outFile As New StreamWriter(targetPath & "\" & LIC_FILE_NAME, False)
            aXmlLicenseDoc.Save(outFile)
            outFile.Flush()
            outFile.Close()
            MessageBox.Show("Registration process completed successfully! Please check " & targetPath & "\Samples folder for examples how to use component.", ".NET txtReader for Text Files Registration", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Writes the license XML as a string value under the same subkey in HKLM and then HKCU,
    ''' creating the subkey if needed, and returns an empty string on success or a message only when
    ''' no document is given. A Nothing key from CreateSubKey is skipped, while registry exceptions
    ''' pass to Install, which wraps them.
    ''' </summary>
    Private Function InstallLicense(ByVal licenseFile As XmlDocument, ByVal subKeyName As String, ByVal valueName As String) As String
        Dim lcRegPrm As System.Security.Permissions.RegistryPermission
        Dim lcRegKey As Microsoft.Win32.RegistryKey
        Try
            If Not licenseFile Is Nothing Then
                lcRegPrm = New System.Security.Permissions.RegistryPermission(Security.Permissions.RegistryPermissionAccess.Create, subKeyName)
                lcRegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(subKeyName)
                If Not lcRegKey Is Nothing Then
                    lcRegKey.SetValue(valueName, licenseFile.OuterXml)
                    lcRegKey.Close()
                End If
                lcRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(subKeyName)
                If Not lcRegKey Is Nothing Then
                    lcRegKey.SetValue(valueName, licenseFile.OuterXml)
                    lcRegKey.Close()
                End If
            Else
                Return "Invalid license."
            End If
            Return String.Empty
        Finally
            lcRegPrm = Nothing
            lcRegKey = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds a 24-byte key from sourceId by taking each character's code as one byte, up to 24
    ''' characters, then hashes every identifier with MACTripleDES and writes each hash as uppercase
    ''' hex. Identifiers whose hash comes back empty are skipped, and the hashes are joined with
    ''' dashes in input order.
    ''' </summary>
    Private Function GetVersion(ByVal sourceId As String, ByVal id() As String) As String
        Dim retVal(23) As Byte
        Dim lcSource As String = sourceId
        Dim lcEnc As Text.ASCIIEncoding
        Dim DES As System.Security.Cryptography.MACTripleDES
        Dim lcActivationID As String
        Try
            lcEnc = New Text.ASCIIEncoding
            Dim I As Integer = 0
            Do While I <= lcSource.Length - 1 And I <= 23
                retVal(I) = Convert.ToByte(lcSource.Chars(I))
                I += 1
            Loop
            DES = New System.Security.Cryptography.MACTripleDES(retVal)

            Dim bytes() As Byte
            Dim K As Integer
            Dim RetArray() As Byte
            Dim lcFinalString As String
            ' Each identifier is ASCII-encoded; one shorter than 17 bytes is extended with zero
            ' bytes to 18, so a 12-character serial is hashed as its 12 bytes plus 6 zeros.
            For K = 0 To id.Length - 1
                bytes = lcEnc.GetBytes(id(K))
                If (Not bytes Is Nothing AndAlso bytes.Length < 17) Then
                    ReDim Preserve bytes(17)
                End If
                RetArray = DES.ComputeHash(bytes)
                If RetArray.Length = 0 Then
                    'Buffer empty
                    Continue For
                End If
                Dim lcHash1 As Integer
                lcFinalString = ""
                For I = 0 To RetArray.Length - 1
                    lcHash1 = RetArray(I)
                    ' Pads each byte to two hex digits: 10 becomes 0A and 255 becomes FF, so every
                    ' 8-byte hash gives exactly 16 characters.
                    lcFinalString = lcFinalString & New String("0"c, 2 - Hex(lcHash1).Length) & Hex(lcHash1)
                Next
                ' The first hash starts the string; each later one is appended after a dash.
                If lcActivationID <> String.Empty Then
                    lcActivationID &= "-" & lcFinalString
                Else
                    lcActivationID = lcFinalString
                End If
            Next
            Return lcActivationID
        Finally
            DES = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Collects identifiers in a fixed order: disk serial numbers from Win32_PhysicalMedia, MAC
    ''' addresses of IP-enabled adapters, then the OS serial number. Each source sits in its own
    ''' Try, so a failing query is skipped and the others still run. clearKey gets 1, 2 or 3 beside
    ''' each entry to record its source, and the registry ProductId is read only when no nonblank OS
    ''' serial number was found.
    ''' </summary>
    Private Function GetKey(ByRef clearKey() As String) As String()
        Dim lcKey() As String = Nothing
        Dim lcRead As String
        Dim lcPhysicalID As Boolean
        Try
            Dim lcMngmntObjCopy As ManagementObject
            Dim lcSearch As ManagementObjectSearcher
            Dim lcQuery As ObjectQuery

            lcQuery = New ObjectQuery("SELECT * FROM Win32_PhysicalMedia")

            lcSearch = New ManagementObjectSearcher(lcQuery)
            If Not lcSearch Is Nothing Then
                For Each lcMngmntObjCopy In lcSearch.Get()
                    If (Not lcMngmntObjCopy Is Nothing) AndAlso (Not IsDBNull(lcMngmntObjCopy.Item("SerialNumber"))) Then
                        lcRead = lcMngmntObjCopy.Item("SerialNumber").ToString
                        AddItemToArray(lcRead, lcKey, clearKey)
                        clearKey(clearKey.Length - 1) = 1
                    End If
                Next
            End If
            lcMngmntObjCopy = Nothing
            lcSearch = Nothing
            lcQuery = Nothing

        Catch
        End Try
        Try
            Dim clsClass As New ManagementClass("Win32_NetworkAdapterConfiguration")
            Dim mc As ManagementObjectCollection = clsClass.GetInstances()
            Dim obj As ManagementObject
            For Each obj In mc
                If Not obj Is Nothing Then
                    ' Adapters whose description contains Microsoft, WAN or RAS are left out;
                    ' every other IP-enabled adapter contributes its MACAddress.
                    If obj.Item("IPEnabled") = True AndAlso _
                            Not obj.Item("Description") Is Nothing AndAlso _
                            obj.Item("Description").ToString.IndexOf("Microsoft") = -1 AndAlso _
                            obj.Item("Description").ToString.IndexOf("WAN") = -1 AndAlso _
                            obj.Item("Description").ToString.IndexOf("RAS") = -1 Then
                        lcRead = obj.Item("MACAddress")
                        AddItemToArray(lcRead, lcKey, clearKey)
                        clearKey(clearKey.Length - 1) = 2
                    End If
                End If
            Next
        Catch
        End Try
        Try
            Dim lcMngmntObjCopy As ManagementObject
            Dim lcSearch As ManagementObjectSearcher
            Dim lcQuery As ObjectQuery

            lcQuery = New ObjectQuery("SELECT * FROM Win32_OperatingSystem")

            lcSearch = New ManagementObjectSearcher(lcQuery)
            If Not lcSearch Is Nothing Then
                For Each lcMngmntObjCopy In lcSearch.Get()
                    If Not lcMngmntObjCopy Is Nothing Then
                        lcRead = lcMngmntObjCopy("SerialNumber")
                        ' A nonblank OS serial number counts as a usable identifier and suppresses
                        ' the registry read below.
                        If lcRead.Trim <> String.Empty Then
                            lcPhysicalID = True
                        End If
                        AddItemToArray(lcRead, lcKey, clearKey)
                        clearKey(clearKey.Length - 1) = 3
                    End If
                Next
            End If
            lcMngmntObjCopy = Nothing
            lcSearch = Nothing
            lcQuery = Nothing
        Catch

        End Try
        Dim lcKeyVersion As String
        Try
            ' The registry path is set only when the OS major version is 5; the ProductId read
            ' from it is tagged 3 like the OS serial.
            If lcPhysicalID = False Then
                Dim lcPermit As New System.Security.Permissions.EnvironmentPermission(System.Security.Permissions.PermissionState.Unrestricted)
                Dim lcVer As Version = Environment.OSVersion.Version
                lcPermit = Nothing
                Select Case lcVer.Major
                    Case WinXP
                        lcKeyVersion = HKEY_VERSION_NT
                End Select
                GetRegItem(lcKey, lcKeyVersion, HKEY_VALUE, clearKey)
            End If
        Catch
        End Try
        Return lcKey
    End Function


    ''' <summary>
    ''' Reads one string value from an HKLM subkey and, when the key opens, appends it to result
    ''' with source tag 3; any exception is swallowed, so an unreadable key adds nothing to the
    ''' caller's list.
    ''' </summary>
    Private Function GetRegItem(ByRef result() As String, ByVal hKey As String, ByVal value As String, ByRef clearKey() As String) As String
        Try
            Dim lcPermits As New System.Security.Permissions.RegistryPermission(Security.Permissions.RegistryPermissionAccess.Read, hKey)
            Dim lcKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(hKey, False)
            Dim lcString As String
            If Not lcKey Is Nothing Then
                lcString = lcKey.GetValue(value)
                AddItemToArray(lcString, result, clearKey)
                clearKey(clearKey.Length - 1) = 3
            End If
            lcKey.Close()
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Appends a nonblank value to result and grows clearKey by one slot alongside it, keeping both
    ''' arrays the same length so the caller can tag the new last slot. A Nothing result starts both
    ''' arrays fresh at one element, discarding what clearKey held; blank values add nothing.
    ''' </summary>
    Private Sub AddItemToArray(ByVal value As String, ByRef result() As String, ByRef clearKey() As String)
        Try
            If value.Trim <> String.Empty Then
                If result Is Nothing Then
                    ReDim result(0)
                    ReDim clearKey(0)
                Else
                    ReDim Preserve result(result.GetUpperBound(0) + 1)
                    ReDim Preserve clearKey(clearKey.GetUpperBound(0) + 1)
                End If
                result(result.GetUpperBound(0)) = value
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Derives the license file location from the assemblypath parameter and deletes the file if
    ''' present. When the assembly's folder ends in Uninstall, those 9 characters are cut off, so
    ''' C:\App\Uninstall becomes C:\App\ and the file is looked for in the parent folder; otherwise
    ''' it is looked for beside the assembly.
    ''' </summary>
    Public Overloads Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        Dim exePath As String
        Dim licPath As String
        Dim info As System.IO.FileInfo
        Try
            exePath = Context.Parameters.Item("assemblypath")
            If exePath <> String.Empty Then
                info = New FileInfo(exePath)
                If info.Exists Then
                    If info.DirectoryName.EndsWith("Uninstall") Then
                        licPath = info.DirectoryName.Substring(0, info.DirectoryName.Length - 9) & LIC_FILE_NAME
                    Else
                        licPath = info.DirectoryName & "\" & LIC_FILE_NAME
                    End If
                    info = New System.IO.FileInfo(licPath)
                    If info.Exists Then
                        info.Delete()
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            info = Nothing
        End Try
    End Sub

End Class
