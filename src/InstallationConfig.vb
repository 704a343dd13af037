Imports System.Configuration.Install
Imports System.ComponentModel

''' <summary>
''' RunInstaller(True) lets installer tools find this class and call its Install and Uninstall.
''' </summary>
<RunInstaller(True)> Public Class InstallationConfig
    Inherits System.Configuration.Install.Installer

#Region "Windows Form Designer generated code"

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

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
    'Do not modify the following code
    'It can be modified using the Component Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        Try
            MyBase.Install(stateSaver)

            'Register for COM
            Dim comRegistration As New System.Runtime.InteropServices.RegistrationServices
            ' SetCodeBase records this assembly's file path in the COM registration, so COM
            ' clients can load it from the install folder without the GAC.
            If Not comRegistration.RegisterAssembly(MyBase.GetType().Assembly, System.Runtime.InteropServices.AssemblyRegistrationFlags.SetCodeBase) Then

                Throw New InstallException("Failed To Register for COM")
            End If
            'Move the ArcMap.exe.config file
            Dim ArcMapInstallationDir As String
            ' InstallDir under this key gives the ArcGIS folder; the config belongs in its bin
            ' subfolder.
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\ESRI\\ArcGIS", True)
            If Not key Is Nothing Then
                ArcMapInstallationDir = key.GetValue("InstallDir")
                key.Close()
            Else
                Throw New System.Configuration.Install.InstallException("Failed to find location of ArcMap.exe!")
            End If

            ' The shipped config is looked for next to this assembly's own file.
            Dim installDir As System.IO.FileInfo = New System.IO.FileInfo(MyBase.GetType().Assembly.Location)
            Dim configFile As New System.IO.FileInfo(installDir.DirectoryName & "\ArcMap.exe.config")
            Dim configNew As New System.IO.FileInfo(ArcMapInstallationDir & "\bin\ArcMap.exe.config")
            'if config file is not in correct location 
            'move it from the installation directory
            If Not configNew.Exists Then
                ' Reached only when bin has no config: an existing one there is left as it is, and
                ' only then is the shipped copy required.
                If Not configFile.Exists Then 'if config file does not exist in installation directory
                    Throw New InstallException("Missing config file!")
                Else
                    ' The shipped copy is moved, not copied, so it no longer sits in the install
                    ' folder afterwards.
                    configFile.MoveTo(ArcMapInstallationDir & "\bin\ArcMap.exe.config")
                    ' Uninstall deletes only a config that this install put there.
                    stateSaver("ConfigMoved") = True
                End If
            End If
        Catch excp As Exception
            ' Every error ends here, is shown in a message box and is passed on, so the setup run
            ' fails and is rolled back.
            MsgBox(excp.Message, MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Error during installation")
            Throw
        End Try
    End Sub


    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        Try
            MyBase.Uninstall(savedState)

            'Unregister for COM
            Dim comRegistration As New System.Runtime.InteropServices.RegistrationServices
            If Not comRegistration.UnregisterAssembly(MyBase.GetType().Assembly) Then
                Throw New InstallException("Failed To Unregister for COM")
            End If
            'delete the arcmap.exe.config file
            Dim ArcMapInstallationDir As String
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\ESRI\\ArcGIS", True)
            If Not key Is Nothing Then
                ArcMapInstallationDir = key.GetValue("InstallDir")
                key.Close()
            Else
                Throw New System.Configuration.Install.InstallException("Failed to find location of ArcMap.exe!")
            End If

            Dim configNew As New System.IO.FileInfo(ArcMapInstallationDir & "\bin\ArcMap.exe.config")
            ' A missing config is not an error on uninstall, and one that was there before the
            ' install is left in place.
            If configNew.Exists And CBool(savedState("ConfigMoved")) Then
                configNew.Delete()
            End If
        Catch excp As Exception
            ' Unlike Install, errors are only shown and never passed on to the setup run.
            MsgBox(excp.Message, MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "Error during unistallation")
        End Try
    End Sub
End Class
