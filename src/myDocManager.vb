' Watches AutoCAD's document collection through a WithEvents field and shows a message box twice
' as each document closes, once before and once after it is destroyed. The constructor binds the
' field, and myFinalize clears it, which detaches both handlers.
Imports System
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Friend Class myDocManager

    Private WithEvents pAcadDocColl As DocumentCollection

    Friend Sub New()
        Try
            pAcadDocColl = Application.DocumentManager
            ' With no active document this line throws, so the error box appears even though the
            ' field above is already bound.
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbCrLf & "clsMain.myDocManager initialized")
        Catch ex As System.Exception
            MsgBox("Fehler beim Zugriff auf AutoCAD")
        End Try
    End Sub

    Friend Sub myFinalize()
        If pAcadDocColl IsNot Nothing Then
            pAcadDocColl = Nothing
        End If
    End Sub

    Private Sub pAcadDocColl_DocumentDestroyed(ByVal sender As Object, _
    ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentDestroyedEventArgs) Handles pAcadDocColl.DocumentDestroyed
        MsgBox("Document " & e.FileName & " destroyed")
    End Sub

    Private Sub pAcadDocColl_DocumentToBeDestroyed(ByVal sender As Object, _
    ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs) Handles pAcadDocColl.DocumentToBeDestroyed
        MsgBox("Document " & e.Document.Database.Filename & " will be destroyed")
    End Sub

End Class
