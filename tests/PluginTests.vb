Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Xunit

' Drives the plug-in as AutoCAD does; the drawing manager is shared, so each test closes what it opens.
Public Class PluginTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new PluginTests, and so a new plugin, for each test, but manager is the same
    ''' static collection in all of them.
    ''' </summary>
    Private ReadOnly manager As DocumentCollection = Application.DocumentManager
    Private ReadOnly plugin As New clsMain.myInitialize

    ''' <summary>
    ''' Terminate runs after every test, so handlers attached by one test's plugin are detached
    ''' before the next test closes drawings and counts boxes.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        plugin.Terminate()
    End Sub

    ' Runs the action, closing each message box it shows, and returns their messages in order.
    Private Shared Function Boxes(action As Action) As List(Of String)
        Dim shown As New List(Of String)
        ' A Forms timer ticks only while a message loop runs, and the modal message box runs one,
        ' so the boxes are found while the action is blocked on them.
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                    ' A form type without that field makes GetField return Nothing, and the
                    ' GetValue call then throws.
                    shown.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                    box.Close()
                Next
            End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return shown
    End Function

    <Fact>
    Public Sub LoadWritesOnTheCommandLine()
        Dim drawing = manager.Open("a.dwg")
        Dim commandLine As New StringWriter
        Console.SetOut(commandLine)
        plugin.Initialize()
        ' The expected text begins with vbCrLf because that is exactly what Initialize wrote
        ' through WriteMessage to the redirected console.
        Assert.Equal(vbCrLf & "clsMain.myDocManager initialized", commandLine.ToString())
        ' Closing here leaves the shared manager empty, and Boxes dismisses the messages the
        ' handlers show.
        Boxes(Sub() manager.Close(drawing))
    End Sub

    <Fact>
    Public Sub ClosingDrawingsShowsBoxesInOrder()
        Dim first = manager.Open("first.dwg"), second = manager.Open("second.dwg")
        plugin.Initialize()
        Assert.Equal({"Document first.dwg will be destroyed", "Document first.dwg destroyed",
                      "Document second.dwg will be destroyed", "Document second.dwg destroyed"},
                     Boxes(Sub()
                               manager.Close(first)
                               manager.Close(second)
                           End Sub))
    End Sub

    <Fact>
    Public Sub TerminateDetachesTheHandlers()
        Dim drawing = manager.Open("a.dwg")
        plugin.Initialize()
        plugin.Terminate()
        Assert.Empty(Boxes(Sub() manager.Close(drawing)))
    End Sub

    <Fact>
    Public Sub SecondInitializeMakesNoSecondManager()
        Dim drawing = manager.Open("a.dwg")
        plugin.Initialize()
        plugin.Initialize()
        ' Exactly two messages for one close show that the second Initialize attached no further
        ' handlers.
        Assert.Equal({"Document a.dwg will be destroyed", "Document a.dwg destroyed"}, Boxes(Sub() manager.Close(drawing)))
    End Sub

    <Fact>
    Public Sub LoadWithNoDrawingShowsErrorAndStaysAttached()
        ' With no active drawing open, Initialize shows this one error box.
        Assert.Equal({"Fehler beim Zugriff auf AutoCAD"}, Boxes(AddressOf plugin.Initialize))
        Dim drawing = manager.Open("a.dwg")
        ' Two boxes, one for each close event, show that the handlers were attached despite the
        ' error.
        Assert.Equal(2, Boxes(Sub() manager.Close(drawing)).Count)
    End Sub
End Class
