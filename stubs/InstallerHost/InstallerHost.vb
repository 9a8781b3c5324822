' Stand-in for Windows Installer's part in running this custom action, and no more: it loads the
' assembly, creates each public Installer class marked RunInstaller(True), puts the KEY=value
' pairs into its Context.Parameters as given, then calls Install and Commit with one state
' dictionary, or Uninstall.
'
' InstallerHost install|uninstall <path of PredatorCA.dll> [KEY=value ...]

Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Module InstallerHost

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 OrElse (args(0) <> "install" AndAlso args(0) <> "uninstall") Then
            Console.Error.WriteLine("usage: InstallerHost install|uninstall <path of PredatorCA.dll> [KEY=value ...]")
            Return 2
        End If

        For Each type_obj As Type In Assembly.LoadFrom(args(1)).GetExportedTypes()
            Dim run_obj As RunInstallerAttribute = Attribute.GetCustomAttribute(type_obj, GetType(RunInstallerAttribute))
            If Not GetType(Installer).IsAssignableFrom(type_obj) OrElse run_obj Is Nothing OrElse Not run_obj.RunInstaller Then
                Continue For
            End If

            Dim installer_obj As Installer = Activator.CreateInstance(type_obj)
            installer_obj.Context = New InstallContext()
            For Each pair_str As String In args.Skip(2)
                Dim at_int As Integer = pair_str.IndexOf("="c)
                installer_obj.Context.Parameters(pair_str.Substring(0, at_int)) = pair_str.Substring(at_int + 1)
            Next

            Dim state_obj As New Hashtable
            If args(0) = "install" Then
                installer_obj.Install(state_obj)
                installer_obj.Commit(state_obj)
            Else
                installer_obj.Uninstall(state_obj)
            End If
        Next
        Return 0
    End Function

End Module
