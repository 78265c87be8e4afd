Imports System.IO
Imports System.Windows.Forms
Imports ELBELIA
Imports Xunit

Public Class WordTests
    Inherits HostTestBase

    ' The log lines that the action writes, without their time.
    Private Function LogLinesOf(ByVal oAction As Action) As String()
        Dim sLog As String = GlobalsVariables.GsAppPath & "\" & GlobalsVariables.GsLogFileName
        ' Counting the lines already there lets the helper return only what the action appends; a
        ' missing log counts as zero lines.
        Dim iBefore As Integer = If(File.Exists(sLog), File.ReadAllLines(sLog).Length, 0)
        oAction()
        ' The text after the first " - " is kept, which drops each line's time.
        Return File.ReadAllLines(sLog).Skip(iBefore).Select(Function(l) l.Substring(l.IndexOf(" - ") + 3)).ToArray()
    End Function

    <Fact>
    Public Sub EveryLinkIsBrokenAndLoggedAndAMissingFileDoesNotStopTheLoop()
        ' Generating first writes the images that the linked pictures point at.
        KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersBefore")
        Dim oWord As Object = CreateObject("Word.Application")
        Try
            Dim oShapes As Object = oWord.Documents.Add().Shapes
            oShapes.AddPicture("c:\ELBELIA\Plan.png", True)
            oShapes.AddPicture("c:\ELBELIA\Missing.png", True)
            oShapes.AddPicture("c:\ELBELIA\Wtop.png", True)

            Dim sLines = LogLinesOf(Sub() Assert.True(KDSDK.Host.CallHook(Plugin, "OnFilePrintWordDocGenerated")))

            ' The expected log has the shape count, then one BreakLink line with the 1-based index
            ' of each shape that breaks, a Not Found line for the second picture without leaving
            ' the loop, and a closing separator.
            Assert.Equal({"Breaking : 3 : Image(s)", "BreakLink : 1 : Image(s)", "LinkFormat Image : 2 : Not Found",
                          "BreakLink : 3 : Image(s)", ">----- : ----- : -----<"}, sLines)
            Assert.Null(oShapes(1).LinkFormat)
            ' The failed break leaves the second picture's link in place.
            Assert.NotNull(oShapes(2).LinkFormat)
            Assert.Equal(File.ReadAllBytes(KDSDK.Host.LocalPath("c:\ELBELIA\Wtop.png")), oShapes(3).Picture)
        Finally
            oWord.Quit()
        End Try
    End Sub

    <Fact>
    Public Sub WordWithoutADocumentIsLogged()
        Dim oWord As Object = CreateObject("Word.Application")
        Try
            Dim sLines = LogLinesOf(Sub() KDSDK.Host.CallHook(Plugin, "OnFilePrintWordDocGenerated"))
            ' Word runs but has no document, so reading ActiveDocument throws; its message follows
            ' this prefix, and the log holds two lines in all.
            Assert.StartsWith("LinkFormat : Not Found : ", sLines(0))
            Assert.Equal(2, sLines.Length)
        Finally
            oWord.Quit()
        End Try
    End Sub

    <Fact>
    Public Sub WordNotRunningAsksRetryOrCancelAndTheCodeListsAreClearedAnyway()
        ' In the host's order: SetAllSymRef takes the call's supplier.
        Answer("SetAllSymRef")
        ' These calls fill the code lists that the hook is expected to clear.
        Answer("SetAllCodeRef")
        Answer("SetAllCodeEdi")
        Dim sLines As String()
        ' Retry answers the first dialog and Cancel the second, so the lookup is tried twice.
        Using AnswerDialogs(DialogResult.Retry, DialogResult.Cancel)
            sLines = LogLinesOf(Sub() KDSDK.Host.CallHook(Plugin, "OnFilePrintWordDocGenerated"))
        End Using

        ' Each failed attempt logs the error first, then the button chosen.
        Assert.Equal({"Word : Not Found : Cannot create ActiveX component.", "Retry : To find : Word",
                      "Word : Not Found : Cannot create ActiveX component.", "Cancel : To find : Word",
                      ">----- : ----- : -----<"}, sLines)
        ' Appending an empty string turns Nothing into an empty string, so a list set to Nothing
        ' or to empty passes.
        Assert.Equal({"", "", ""}, {GlobalsVariables.GsListOfSymRef & "", GlobalsVariables.GsListOfCodeRef & "", GlobalsVariables.GsListOfCodeEdi & ""})
        ' Once cleared, asking again rebuilds the reference list from the scene.
        Assert.Equal(vbNewLine & "B30" & vbNewLine & "B60" & vbNewLine & "SB80", Answer("SetAllCodeRef"))
    End Sub
End Class
