Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports Microsoft.Win32
Imports NUnit.Framework
Imports CustomAction_Installer

' Installer1, as the installer host calls it.
Public Class InstallerTests

    ''' <summary>
    ''' Invokes a private instance method on a new Installer1. Reflection writes ByRef results back
    ''' into args, so callers read them from there.
    ''' </summary>
    Private Shared Function InvokePrivate(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Installer1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New Installer1, args)
    End Function

    ''' <summary>
    ''' Reads a private Shared field by name. Constants are static fields to reflection.
    ''' </summary>
    Private Shared Function Constant(ByVal name As String) As String
        Return GetType(Installer1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    <Test> Public Sub MachineIdsReachTheActivationGroups()
        ' args(0) starts as an empty array. GetKey replaces it through its ByRef parameter with
        ' one source group per returned ID, in the same order.
        Dim args() As Object = {New String() {}}
        Dim ids() As String = InvokePrivate("GetKey", args)
        Dim sources() As String = args(0)
        ' The address files hold lower-case hex pairs joined by ":". Upper-casing them matches the
        ' X2 pairs that the Management stub reports as MACAddress.
        Dim macs = Directory.GetDirectories("/sys/class/net").Select(Function(d) File.ReadAllText(Path.Combine(d, "address")).Trim().ToUpperInvariant())
        Dim mac As Integer = Array.FindIndex(ids, Function(id) macs.Contains(id))
        ' The machine-id is what the stub returns as the Win32_OperatingSystem serial. It must
        ' carry group 3, and the adapter's MAC must carry group 2.
        Dim os As Integer = Array.IndexOf(ids, File.ReadAllText("/etc/machine-id").Trim())
        Assert.That(mac, [Is].AtLeast(0))
        Assert.AreEqual("2", sources(mac))
        Assert.AreEqual("3", sources(os))
        Assert.AreEqual(ids.Length, sources.Length)

        ' GetVersion joins one 16-digit upper-case hex group per ID with "-". Each group must
        ' equal GetVersion of that ID alone, so a group depends only on its own ID.
        Dim groups() As String = Split(InvokePrivate("GetVersion", Constant("SOURCE_ID"), ids), "-")
        Assert.AreEqual(ids.Length, groups.Length)
        For i As Integer = 0 To ids.Length - 1
            StringAssert.IsMatch("^[0-9A-F]{16}$", groups(i))
            Assert.AreEqual(groups(i), InvokePrivate("GetVersion", Constant("SOURCE_ID"), New String() {ids(i)}))
        Next
    End Sub

    ''' <summary>Installer1 with a context as the installer host builds it.</summary>
    Private Shared Function WithParameter(ByVal name As String, ByVal value As String) As Installer1
        Dim context As New InstallContext
        ' With a null name the context stays empty, which is how the test gets an Uninstall call
        ' that has no assemblypath.
        If name IsNot Nothing Then context.Parameters(name) = value
        Return New Installer1 With {.Context = context}
    End Function

    <Test> Public Sub InstallSendsTheMachineGroupsAndEndsCancelledWhenRefused()
        ' A fresh, empty temporary folder, given with a trailing "/" as the usage in Host shows.
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim installer = WithParameter("TargetFolder", dir & "/")
        Dim before As Integer = LicenseServerStandIn.Count
        Dim thrown As InstallException = Nothing
        Dim stayedOpen As Boolean
        ' Install opens the dialog itself, so the call to Install is Run's show action.
        ' Assert.Throws captures the InstallException it ends with, while the dialog action types
        ' the full key and registers.
        Dim messages = Run(Sub() thrown = Assert.Throws(Of InstallException)(Sub() installer.Install(New Hashtable)),
                           Sub(dialog)
                               dialog.txtCDKey.Text = "ABCD1234EF567890ABCD1234EF567890"
                               dialog.btnRegister.PerformClick()
                           End Sub, stayedOpen)
        CollectionAssert.AreEqual({LicenseServerStandIn.REFUSAL}, messages)
        Assert.IsTrue(stayedOpen)
        ' The pattern pins the whole request line: the full key, one or more 16-digit hex IDs
        ' joined by "-", groups from 1 to 3, and Reactivate=false at the end.
        Dim sent = Text.RegularExpressions.Regex.Match(LicenseServerStandIn.Requests(before).Single(), "CdKey=ABCD1234EF567890ABCD1234EF567890 IDs=([0-9A-F]{16}(?:-[0-9A-F]{16})*) IDs2=([123](?:-[123])*) ProductToActivate=XPORTTOOLS.TXTCLIENT Reactivate=false$")
        Assert.IsTrue(sent.Success)
        ' There is one group per ID, and the groups contain 2 followed by 3. After the refusal and
        ' Cancel, Install fails with "Installation cancelled." and writes nothing into
        ' TargetFolder.
        Assert.AreEqual(Split(sent.Groups(1).Value, "-").Length, Split(sent.Groups(2).Value, "-").Length)
        StringAssert.Contains("2-3", sent.Groups(2).Value)
        Assert.AreEqual("Installation cancelled.", thrown.Message)
        Assert.IsEmpty(Directory.GetFiles(dir))
    End Sub

    <Test> Public Sub InstallLicenseStoresTheLicenceForMachineAndUser()
        Dim licence As New XmlDocument
        licence.LoadXml("<license product=""XPORTTOOLS.TXTCLIENT"" />")
        ' Nothing gives "Invalid license.". A document gives "" and stores its OuterXml under the
        ' key in both LocalMachine and CurrentUser, which the loop checks and then deletes.
        Assert.AreEqual("Invalid license.", InvokePrivate("InstallLicense", Nothing, Constant("HKEY_LICENSE"), Constant("HKEY_LICENSE_VALUE")))
        Assert.AreEqual("", InvokePrivate("InstallLicense", licence, Constant("HKEY_LICENSE"), Constant("HKEY_LICENSE_VALUE")))
        For Each root In {Registry.LocalMachine, Registry.CurrentUser}
            Assert.AreEqual(licence.OuterXml, root.OpenSubKey(Constant("HKEY_LICENSE")).GetValue(Constant("HKEY_LICENSE_VALUE")))
            root.DeleteSubKeyTree(Constant("HKEY_LICENSE"))
        Next
    End Sub

    <Test> Public Sub UninstallDeletesTheLicenceBesideTheAssemblyOrAboveUninstall()
        ' Creates <temp>/<random>/Uninstall and keeps the random folder as the application folder.
        Dim app As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "Uninstall")).Parent.FullName
        Dim licence As String = Path.Combine(app, Constant("LIC_FILE_NAME"))
        ' The assembly sits first in the application folder and then in its Uninstall subfolder.
        ' Both cases must delete the licence file in the application folder.
        For Each assemblyPath In {Path.Combine(app, "CustomActionInstaller.dll"), Path.Combine(app, "Uninstall", "CustomActionInstaller.dll")}
            File.WriteAllText(assemblyPath, "")
            File.WriteAllText(licence, "<license />")
            WithParameter("assemblypath", assemblyPath).Uninstall(Nothing)
            Assert.IsFalse(File.Exists(licence), assemblyPath)
            ' With no licence file left, it ends without an error.
            WithParameter("assemblypath", assemblyPath).Uninstall(Nothing)
        Next
        ' An assembly path that does not exist, and a context with no assemblypath, must both end
        ' without an exception.
        WithParameter("assemblypath", Path.Combine(app, "missing.dll")).Uninstall(Nothing)
        WithParameter(Nothing, Nothing).Uninstall(Nothing)
    End Sub

End Class
