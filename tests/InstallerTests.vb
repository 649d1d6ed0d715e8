Imports System.IO
Imports System.Reflection
Imports NUnit.Framework
Imports CustomAction_Installer

' Jobs 1 and 2: Installer1, as the installer host calls it.
Public Class InstallerTests

    Private Shared Function InvokePrivate(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Installer1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New Installer1, args)
    End Function

    Private Shared Function Constant(ByVal name As String) As String
        Return GetType(Installer1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    <Test> Public Sub MachineIdsReachTheActivationGroups()
        Dim args() As Object = {New String() {}}
        Dim ids() As String = InvokePrivate("GetKey", args)
        Dim sources() As String = args(0)
        Dim macs = Directory.GetDirectories("/sys/class/net").Select(Function(d) File.ReadAllText(Path.Combine(d, "address")).Trim().ToUpperInvariant())
        Dim mac As Integer = Array.FindIndex(ids, Function(id) macs.Contains(id))
        Dim os As Integer = Array.IndexOf(ids, File.ReadAllText("/etc/machine-id").Trim())
        Assert.That(mac, [Is].AtLeast(0))
        Assert.AreEqual("2", sources(mac))
        Assert.AreEqual("3", sources(os))
        Assert.AreEqual(ids.Length, sources.Length)

        Dim groups() As String = Split(InvokePrivate("GetVersion", Constant("SOURCE_ID"), ids), "-")
        Assert.AreEqual(ids.Length, groups.Length)
        For i As Integer = 0 To ids.Length - 1
            StringAssert.IsMatch("^[0-9A-F]{16}$", groups(i))
            Assert.AreEqual(groups(i), InvokePrivate("GetVersion", Constant("SOURCE_ID"), New String() {ids(i)}))
        Next
    End Sub

End Class
