Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports ELBELIA
Imports Xunit

''' <summary>
''' Each test starts from the base class's freshly loaded scene and calls the plug-in through the
''' host's hooks, then checks the exported images, the hook answers or the code lists.
''' </summary>
Public Class OrdersTests
    Inherits HostTestBase

    <Fact>
    Public Sub LanguageIsTheHostsInASessionElseTheOsCulture()
        ' The host language is set before OnAppStartAfter, so the test can see that value copied
        ' into GLanguage.
        KDSDK.Host.Language = "DEU"
        KDSDK.Host.CallHook(Plugin, "OnAppStartAfter")
        Assert.Equal("DEU", GlobalsVariables.GLanguage)

        ' 999 is no open call-params block: no session.
        Assert.True(Plugin.OnAppStartAfter(999))
        ' The direct call with no session must replace the DEU set just before with the current
        ' culture's three-letter Windows language name.
        Assert.Equal(CultureInfo.CurrentCulture.ThreeLetterWindowsLanguageName, GlobalsVariables.GLanguage)
    End Sub

    <Fact>
    Public Sub GenerationExportsEveryViewAndPutsTheSceneBack()
        ' The ids are copied with ToArray and the dictionaries with New, so later changes to the
        ' host's collections cannot alter these snapshots; comparing them afterwards proves the
        ' generation puts the scene back.
        Dim sIdsBefore = KDSDK.Host.Objects.Select(Function(o) o.Id).ToArray()
        Dim oInfosBefore As New Dictionary(Of Integer, String)(KDSDK.Host.SceneInfos)
        Dim oStateBefore As New Dictionary(Of String, String)(KDSDK.Host.View)

        KDSDK.Host.CallHook(Plugin, "OnAppStartAfter")
        Assert.True(KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersBefore"))

        ' The third wall is under 500 long: no Elev3.
        Assert.Equal({"Elev1.png", "Elev2.png", "Pers1.png", "Plan.png", "Wtop.png"}, Images())
        Assert.Equal(sIdsBefore, KDSDK.Host.Objects.Select(Function(o) o.Id).ToArray())
        Assert.Equal(oInfosBefore, KDSDK.Host.SceneInfos)
        Assert.Equal(oStateBefore, KDSDK.Host.View)
        ' Besides the restored scene, info 239 of object 30 must read 1 once generation ends.
        Assert.Equal("1", KDSDK.Host.Objects.Single(Function(o) o.Id = 30).Infos(239))
    End Sub

    <Fact>
    Public Sub FieldsAnswerTheDateAndTheViewNamesInTheUsersLanguage()
        KDSDK.Host.CallHook(Plugin, "OnAppStartAfter")
        KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersBefore")
        Assert.Equal("30/11/2026", Answer("SetInfosUpDate"))
        ' Each name is read through its own hook; the elevation names carry the wall number in the
        ' session language, and the missing third elevation answers an empty name.
        Assert.Equal({"Plan", "Perspective", "Elévation - Mur 1", "Elévation - Mur 2", "", "Plan de travail"},
                     {Answer("SetNamePlan"), Answer("SetNamePers1"), Answer("SetNameElev1"), Answer("SetNameElev2"), Answer("SetNameElev3"), Answer("SetNameWtop")})

        ' An unknown language gets English; a scene without worktop gets no worktop view.
        KDSDK.Host.Language = "ITA"
        ' Removing the objects whose info 32 is 4 leaves the scene with no worktop for the second
        ' run.
        KDSDK.Host.Objects.RemoveAll(Function(o) o.Infos(32) = "4")
        ' The first run's folder is deleted so that Images shows only what the second generation
        ' writes.
        Directory.Delete(ImageFolder, True)
        KDSDK.Host.CallHook(Plugin, "OnAppStartAfter")
        KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersBefore")
        Assert.Equal({"Plan", "Perspective", "Front - Wall 1", ""},
                     {Answer("SetNamePlan"), Answer("SetNamePers1"), Answer("SetNameElev1"), Answer("SetNameWtop")})
        Assert.DoesNotContain("Wtop.png", Images())
    End Sub

    <Fact>
    Public Sub AfterGenerationTheImageFolderIsDeleted()
        KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersBefore")
        Assert.True(Directory.Exists(ImageFolder))
        ' The After hook must remove the folder that the Before hook created.
        Assert.True(KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersAfter"))
        Assert.False(Directory.Exists(ImageFolder))
    End Sub

    <Fact>
    Public Sub WithoutASessionNothingIsExported()
        ' With no session the hook still returns True, but no image folder is created.
        Assert.True(Plugin.OnFileGenerateOrdersBefore(999))
        Assert.False(Directory.Exists(ImageFolder))
    End Sub

    <Fact>
    Public Sub MoreThanOneWordRunningStopsTheExport()
        Dim sWord As String = Path.Combine(Path.GetTempPath(), "WINWORD")
        ' Copying a program under the name WINWORD gives two processes with that name, each
        ' running 30 seconds, while the hook runs.
        File.Copy("/bin/sleep", sWord, True)
        Dim oWords = {Process.Start(sWord, "30"), Process.Start(sWord, "30")}
        Try
            ' The single OK answers the one dialog the export is expected to open; ending the
            ' Using block disposes the timer so it answers no later form.
            Using AnswerDialogs(DialogResult.OK)
                Assert.True(KDSDK.Host.CallHook(Plugin, "OnFileGenerateOrdersBefore"))
            End Using
            Assert.False(Directory.Exists(ImageFolder))
        Finally
            For Each oWord In oWords
                ' Killing both processes in Finally keeps them from outliving a failed assertion.
                oWord.Kill()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub ColumnLabelsAreFixed()
        ' No OnAppStartAfter call comes first, so these labels cannot depend on the session
        ' language.
        Assert.Equal("Réf.", Answer("SetNameRef"))
        Assert.Equal("Abr.", Answer("SetNameEdi"))
    End Sub

    <Fact>
    Public Sub CodeListsHoldTheCallsSupplierObjectsToBeOrderedWithACatalogueReference()
        ' Left out: another supplier (13), not to be ordered (14), no catalogue reference (15).
        ' Object 12 has no handing: a blank line.
        Assert.Equal(vbNewLine & "D" & vbNewLine & "G" & vbNewLine & " ", Answer("SetAllSymRef"))
        ' The "Réf." list holds the catalogue references, the "Abr." list the codes.
        Assert.Equal(vbNewLine & "B30" & vbNewLine & "B60" & vbNewLine & "SB80", Answer("SetAllCodeRef"))
        ' All three lists start with a newline and hold one line for each kept object in the same
        ' order, so the lists line up entry by entry.
        Assert.Equal(vbNewLine & "C30D" & vbNewLine & "C60G" & vbNewLine & "EV80", Answer("SetAllCodeEdi"))
    End Sub
End Class
