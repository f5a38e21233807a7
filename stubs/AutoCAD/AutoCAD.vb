' Stand-in for AutoCAD, the CAD host program, which is not to be had here:
' only the members the plug-in calls, and the host's start.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.Runtime
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Class Database
        Public Filename As String
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    ''' <summary>
    ''' Only the single-string WriteMessage exists in this stub, while AutoCAD's Editor also has an
    ''' overload that takes format arguments.
    ''' </summary>
    Public Class Editor
        ' The console is the command line.
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class

    Public Class Document
        Public ReadOnly Database As New Database
        Public ReadOnly Editor As New Editor
    End Class

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs
        Public ReadOnly Document As Document
        Public Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

    Public Class DocumentDestroyedEventArgs
        Inherits EventArgs
        Public ReadOnly FileName As String
        Public Sub New(fileName As String)
            Me.FileName = fileName
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)
    Public Delegate Sub DocumentDestroyedEventHandler(sender As Object, e As DocumentDestroyedEventArgs)

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
        Public Event DocumentToBeDestroyed As DocumentCollectionEventHandler
        Public Event DocumentDestroyed As DocumentDestroyedEventHandler

        ''' <summary>
        ''' Nothing is read from disk in this stub: Open makes an empty Document, stores the name in
        ''' its Database.Filename and makes it active, whereas AutoCAD loads the drawing file.
        ''' </summary>
        Public Function Open(fileName As String) As Document
            MdiActiveDocument = New Document
            MdiActiveDocument.Database.Filename = fileName
            Return MdiActiveDocument
        End Function

        Public Sub Close(document As Document)
            RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(document))
            If document Is MdiActiveDocument Then MdiActiveDocument = Nothing
            RaiseEvent DocumentDestroyed(Me, New DocumentDestroyedEventArgs(document.Database.Filename))
        End Sub
    End Class
End Namespace

Module Host
    ' AutoCAD.exe PLUGIN.dll [DRAWING...]: opens the drawings, loads the plug-in as NETLOAD does,
    ' closes the drawings one by one, then quits.
    Sub Main(args As String())
        Dim manager = Application.DocumentManager
        Dim drawings = args.Skip(1).Select(Function(f) manager.Open(f)).ToList()
        Dim apps = Assembly.LoadFrom(args(0)).GetTypes().
            Where(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t)).
            Select(Function(t) CType(Activator.CreateInstance(t), IExtensionApplication)).ToList()
        apps.ForEach(Sub(a) a.Initialize())
        drawings.ForEach(Sub(d) manager.Close(d))
        apps.ForEach(Sub(a) a.Terminate())
    End Sub
End Module
