' AutoCAD calls the nested myInitialize on load and unload: Initialize creates one myDocManager,
' which listens for document events, and Terminate calls its myFinalize before dropping it. The
' myCommands class is empty.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Public Class clsMain

    Public Class myInitialize
        Implements IExtensionApplication

        Private pDocManager As myDocManager = Nothing

        Sub Initialize() Implements IExtensionApplication.Initialize
            ' The Nothing check stops a repeated Initialize from creating a second manager with
            ' its own handlers.
            If pDocManager Is Nothing Then
                pDocManager = New myDocManager()
            End If
        End Sub

        Sub Terminate() Implements IExtensionApplication.Terminate
            If pDocManager IsNot Nothing Then
                pDocManager.myFinalize()
                pDocManager = Nothing
            End If
        End Sub
    End Class

    Public Class myCommands

    End Class

End Class
