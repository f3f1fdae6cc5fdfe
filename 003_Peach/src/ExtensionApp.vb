' Hooks into AutoCAD's extension load and unload: loading sets the window icon through
' PluginEvents, and unloading calls sInstall.Install.Save.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices

Public Class ExtensionApp
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        PluginEvents.SetWindowIcon()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Call sInstall.Install.Save()
    End Sub
End Class
