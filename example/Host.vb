' The short example that plays the installer host: it gives Installer1 a context built from its own
' arguments, as InstallUtil does, and calls Install, or Uninstall for /u.
' Usage: mono Host.exe /TargetFolder=DIR/         install
'        mono Host.exe /u [/assemblypath=FILE]    uninstall (by default the installer assembly's path)
Imports System.Collections
Imports System.Configuration.Install
Imports CustomAction_Installer

Module Host

    Function Main(ByVal args() As String) As Integer
        ' InstallUtil's options: /name=value, or /name alone for a switch. Mono's own parser would keep
        ' the "/" in the name and lower-case the value, a path among them.
        Dim context As New InstallContext
        For Each arg As String In args
            Dim parts() As String = arg.TrimStart("/"c, "-"c).Split(New Char() {"="c}, 2)
            context.Parameters(parts(0)) = If(parts.Length > 1, parts(1), "true")
        Next
        If Not context.Parameters.ContainsKey("assemblypath") Then
            context.Parameters("assemblypath") = GetType(Installer1).Assembly.Location
        End If
        Dim installer As New Installer1 With {.Context = context}
        Try
            If context.IsParameterTrue("u") Then
                installer.Uninstall(Nothing)
            Else
                installer.Install(New Hashtable)
            End If
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.GetType().Name & ": " & ex.Message)
            Return 1
        End Try
    End Function

End Module
