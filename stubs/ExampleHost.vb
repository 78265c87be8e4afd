' Example host program: does the kitchen-design host's part (that program is not rebuilt). It loads a
' scene file, makes the plug-in by name, calls its hooks in the host's order, each with a fresh
' call-params block, and prints what each answered.
Imports System.IO

Module ExampleHost
    ' The plug-in's image folder, a Windows path as the host gets it.
    Const ImageFolder As String = "c:\ELBELIA"

    Function Main(ByVal args() As String) As Integer
        If args.Length <> 1 Then
            Console.Error.WriteLine("usage: mono ExampleHost.exe SCENE-FILE")
            Return 2
        End If
        KDSDK.Host.Load(args(0))
        Dim iLoaded As Integer = KDSDK.Host.Objects.Count
        Dim oPlugin As Object = CreateObject("ELBELIA.Plugin")

        Hook(oPlugin, "OnAppStartAfter")
        Hook(oPlugin, "OnFileGenerateOrdersBefore")
        Dim sFolder As String = KDSDK.Host.LocalPath(ImageFolder & "\")
        If Directory.Exists(sFolder) Then
            Console.WriteLine("  images in " & ImageFolder & ": " & String.Join(", ", Directory.GetFiles(sFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f)))
        Else
            Console.WriteLine("  no image folder " & ImageFolder)
        End If

        For Each sField In {"SetInfosUpDate", "SetNamePlan", "SetNamePers1", "SetNameElev1", "SetNameElev2", "SetNameElev3",
                            "SetNameElev4", "SetNameElev5", "SetNameElev6", "SetNameElev7", "SetNameElev8", "SetNameElev9",
                            "SetNameElev10", "SetNameWtop", "SetNameRef", "SetNameEdi", "SetAllSymRef", "SetAllCodeRef", "SetAllCodeEdi"}
            Hook(oPlugin, sField)
        Next

        ' The quotation in Word, its pictures linked to the scene file's pictures.
        Dim oWord As Object = CreateObject("Word.Application")
        Dim oShapes As Object = oWord.Documents.Add().Shapes
        For Each sPicture In KDSDK.Host.Pictures
            oShapes.AddPicture(sPicture, True)
        Next
        Dim sLog As String = ELBELIA.GlobalsVariables.GsAppPath & "\" & ELBELIA.GlobalsVariables.GsLogFileName
        Dim iLogLines As Integer = If(File.Exists(sLog), File.ReadAllLines(sLog).Length, 0)
        Hook(oPlugin, "OnFilePrintWordDocGenerated")
        For i As Integer = 1 To oShapes.Count
            Console.WriteLine("  picture " & i & " (" & KDSDK.Host.Pictures(i - 1) & "): " & If(oShapes(i).LinkFormat Is Nothing, "not linked", "still linked"))
        Next
        For Each sLine In File.ReadAllLines(sLog).Skip(iLogLines)
            Console.WriteLine("  log: " & sLine)
        Next
        oWord.Quit()

        Hook(oPlugin, "OnFileGenerateOrdersAfter")
        Console.WriteLine("  image folder " & If(Directory.Exists(sFolder), "still there", "gone"))
        Console.WriteLine("  objects in the scene: " & KDSDK.Host.Objects.Count & " (" & iLoaded & " loaded)")
        Return 0
    End Function

    Private Sub Hook(ByVal oPlugin As Object, ByVal sHook As String)
        Dim oAnswer As Object = Nothing
        Dim oReturned As Object = KDSDK.Host.CallHook(oPlugin, sHook, oAnswer)
        Console.WriteLine(sHook & " -> " & CStr(oReturned) & If(oAnswer Is Nothing, "", " : """ & CStr(oAnswer).Replace(vbNewLine, "\n") & """"))
    End Sub
End Module
