Imports System.IO
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from the sample scene, no image folder and empty code lists, and calls the
''' plug-in as the host does. Run from a scratch working directory: the image folder lands there.
''' </summary>
Public MustInherit Class HostTestBase
    Protected Const ImageFolder As String = "c:\ELBELIA"
    Protected ReadOnly Plugin As Object = CreateObject("ELBELIA.Plugin")

    Protected Sub New()
        KDSDK.Host.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.scene"))
        If Directory.Exists(ImageFolder) Then Directory.Delete(ImageFolder, True)
        ELBELIA.GlobalsVariables.GsListOfCodeRef = ""
        ELBELIA.GlobalsVariables.GsListOfCodeEdi = ""
        ELBELIA.GlobalsVariables.GsListOfSymRef = ""
    End Sub

    ' The answer that the hook set in its call-params block.
    Protected Function Answer(ByVal sHook As String) As String
        Dim oAnswer As Object = Nothing
        Assert.True(KDSDK.Host.CallHook(Plugin, sHook, oAnswer))
        Return CStr(oAnswer)
    End Function

    Protected Function Images() As String()
        Return Directory.GetFiles(ImageFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    ' Answers the dialogs that the next call opens, one answer a dialog, in order.
    Protected Function AnswerDialogs(ParamArray answers() As DialogResult) As Timer
        Dim oPending As New Queue(Of DialogResult)(answers)
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    If Application.OpenForms.Count = 0 OrElse oPending.Count = 0 Then Return
                                    Application.OpenForms(0).DialogResult = oPending.Dequeue()
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function
End Class
