Imports System
Imports System.Globalization


''' <summary>
''' Entry points called by the host. Each one opens a KDSDK session from the call-params block, does
''' its work, and ends the session before releasing the COM objects.
''' </summary>
Public Class Plugin
    Dim bOk As Boolean

    Friend Const APPCALLPARAM_SUPPLIERID = 6
    Const OBJLIST_ALLHEADINGS = 0       'Objects with their subheadings will be listed in the list
    Const FACTORIZED = 0
    Const OBJINFO_SUPPLIERID = 63
    Const OBJINFO_TOBEORDERED = 187

    ''' <summary>
    ''' Startup hook. It fixes GlobalsVariables.GLanguage as a three-letter Windows language name,
    ''' e.g. "FRA" for a French (France) culture.
    ''' </summary>
    Public Function OnAppStartAfter(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer

        ' TOOLS 
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) START A SESSION
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)


        'GET THE LANGUAGE


        'Default value is current OS language
        GlobalsVariables.GLanguage = CultureInfo.CurrentCulture.ThreeLetterWindowsLanguageName

        'GET THE USER SELECTED LANGUAGE (3 letters)
        If nSession <> 0 Then
            ' The user-selected language replaces the OS default only when a session was started;
            ' if nSession is 0, the culture value stays.
            GlobalsVariables.GLanguage = Appli.GetLanguage(nSession)
        End If

        '99-9999
        bOk = Appli.EndSession(nSession)
        Appli = Nothing

        '99-9999
        Scene = Nothing
        ' Always reports success to the host, whatever the session outcome.
        OnAppStartAfter = True
    End Function


    ''' <summary>
    ''' Host hook that runs before orders are generated. It counts the scene's groups and any
    ''' objects not inside a group, then passes that count to Main as iNbObjects.
    ''' </summary>
    Public Function OnFileGenerateOrdersBefore(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim iNbObjects As Integer


        ' TOOLS 
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) START A SESSION
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        If nSession <> 0 Then

            'Return the number of groups and objects non contained into a group in the scene.

            iNbObjects = Scene.SceneGetObjectsNb(nSession)

            'get informations about kitchen layout
            '99-9999
            If GlobalsVariables.GbDebugObjectNb = True Then
                ' Shown only when GbDebugObjectNb is True, so normal runs are not interrupted.
                MsgBox("Nombre d’objets dans la scène : " & iNbObjects)
            End If


            ' The global Word instance handle is reset before each generation, so a value left by
            ' an earlier run is not carried into Main.
            GlobalsVariables.GhInstanceWord = 0

            ' Main runs only when OnlyOneWordIsOpen returns True; otherwise generation goes on
            ' without it, and the session is still ended.
            If UsefulFunctions.OnlyOneWordIsOpen = True Then

                ' iNbObjects is the top-level count from SceneGetObjectsNb, so objects inside groups
                ' are not counted on their own.
                UsefulFunctions.Main(nSession, Appli, Scene, iNbObjects)

            End If

            ''END SESSION ''''''''''''''''''''''''''''''
            'to finish, we've to end the session
            bOk = Appli.EndSession(nSession)

        End If

        Appli = Nothing
        Scene = Nothing

        ' Returns True even when the session could not be started.
        Return True
    End Function


    ''' <summary>
    ''' Host hook that runs after orders are generated. The temporary folder is deleted only when a
    ''' session was started; a zero session leaves it in place.
    ''' </summary>
    Public Function OnFileGenerateOrdersAfter(ByVal iCallParamsBlock As Integer) As Boolean
        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer


        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        ' 1) START A SESSION
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)
        'VALUES
        If nSession <> 0 Then

            ' This runs after generation is finished, so anything written to the folder during
            ' generation is removed here.
            UsefulFunctions.DelDirectoryELBELIA()

            ' 9) END SESSION
            ' 9-1) to finish, we've to end the session
            '99-9999
            bOk = Appli.EndSession(nSession)

        End If

        Appli = Nothing
        Scene = Nothing

        OnFileGenerateOrdersAfter = True
    End Function

    ''' <summary>
    ''' Runs after the host has produced the Word quotation. It breaks every shape link in the
    ''' active document, so the pictures no longer depend on their source files.
    ''' </summary>
    Public Function OnFilePrintWordDocGenerated(ByVal iCallParamsBlock As Integer) As Boolean


        ' whether the Word is open
        Dim Word As Object = Nothing

        Dim nbFigure As Integer = 0

        '' If the Word is open
Retry:
        ' Retry loop: when Word cannot be reached, the user can choose Retry to jump back here,
        ' any number of times; Cancel leaves Word as Nothing and falls through to the cleanup
        ' below.
        Try

            ' With Nothing as the path, GetObject attaches to a Word instance that is already
            ' running and throws if there is none, which sends control to the outer Catch.
            Word = GetObject(Nothing, "Word.Application")

            ' display the application and make the document visible
            '99-9999
            Word.Application.Visible = True

            'Link vers L'Image
            '99-9999
            Try
                ' Reading ActiveDocument throws when Word has no open document; the middle Catch
                ' logs that and moves on to the cleanup.
                nbFigure = Word.ActiveDocument.Shapes.Count

                UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "Breaking", CStr(nbFigure), "Image(s)", True)

                ' Word's Shapes collection is 1-based, so this runs from 1 to Count; with no
                ' shapes the loop body never runs. For example, 3 shapes give BreakLink calls on
                ' 1, 2 and 3.
                For i = 1 To nbFigure
                    ' Each shape has its own Try, so a shape whose link cannot be broken is logged
                    ' with its index and skipped without stopping the loop.
                    Try
                        Word.ActiveDocument.Shapes(i).LinkFormat.BreakLink()
                        UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "BreakLink", CStr(i), "Image(s)", True)
                    Catch ex As Exception
                        UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "LinkFormat Image", CStr(i), "Not Found", True)
                    End Try
                Next

            Catch ex As Exception
                UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "LinkFormat", "Not Found", ex.Message, True)
            End Try
        Catch ex As Exception
            UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "Word", "Not Found", ex.Message, True)
            ' Only Retry and Cancel can come back from this dialog, so the two branches cover
            ' every answer.
            Dim dialogAnswer As DialogResult = MessageBox.Show("Word non trouvé", "Information", MessageBoxButtons.RetryCancel, MessageBoxIcon.Information)
            If dialogAnswer = DialogResult.Retry Then
                UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "Retry", "To find", "Word", True)
                GoTo Retry
            ElseIf dialogAnswer = DialogResult.Cancel Then

                UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, "Cancel", "To find", "Word", True)
            End If
        End Try


        ' Separator line marking the end of one document's entries in the log.
        UsefulFunctions.WriteInfoLogFile(GlobalsVariables.GsLogFileName, ">-----", "-----", "-----<", True)

        ' The three code lists are cleared once the document has been handled, whether or not Word
        ' was found, so this quotation's values are not handed back later. The SetAll* methods
        ' rebuild them through SetListEdiRefSym before returning them.
        GlobalsVariables.GsListOfCodeRef = Nothing
        GlobalsVariables.GsListOfCodeEdi = Nothing
        GlobalsVariables.GsListOfSymRef = Nothing

        Word = Nothing
        ' Always returns True, even when Word was never found or the user cancelled.
        Return True
    End Function
#Region "Property object"

    ''' <summary>
    ''' The methods in this region return a single string to the host through SetCallParamsInfo as
    ''' Type_String. None of them checks nSession before writing.
    ''' </summary>
    Public Function SetInfosUpDate(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean

        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsUpDate, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns GsNamePlan as it currently stands; this method does not build or change the value.
    ''' </summary>
    Public Function SetNamePlan(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Tools
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")


        '1) Start a session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Write
        '99-9999
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNamePlan, UsefulFunctions.InfoType.Type_String)

        ' 9) End Session
        ' 9-1) to desallocation  memory when end session
        bOk = Appli.EndSession(nSession)
        Appli = Nothing
        Scene = Nothing


        Return True

    End Function
    Public Function SetNamePers1(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNamePers1, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    ''' <summary>
    ''' SetNameElev1 to SetNameElev10 share one body and differ only in which GsNameElev global they
    ''' return.
    ''' </summary>
    Public Function SetNameElev1(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev1, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev2(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev2, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev3(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev3, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev4(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev4, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev5(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev5, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev6(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev6, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev7(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev7, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev8(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev8, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev9(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev9, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetNameElev10(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameElev10, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns GsNameWorkTop for the worktop text.
    ''' </summary>
    Public Function SetNameWtop(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsNameWorkTop, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns the fixed label "Réf." and not a global, so its text does not depend on GLanguage.
    ''' </summary>
    Public Function SetNameRef(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, "Réf.", UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetAllCodeRef(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean

        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)


        ' SetListEdiRefSym has to run before SetCallParamsInfo, because the value returned to the
        ' host is the global it fills. "Ref" selects GsListOfCodeRef.
        UsefulFunctions.SetListEdiRefSym(nSession, Appli, Scene, "Ref")

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsListOfCodeRef, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Returns the fixed label "Abr.", in the same way as SetNameRef.
    ''' </summary>
    Public Function SetNameEdi(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean


        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")


        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, "Abr.", UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

    Public Function SetAllCodeEdi(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean

        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)


        ' "Edi" selects GsListOfCodeEdi; the same order applies as in SetAllCodeRef.
        UsefulFunctions.SetListEdiRefSym(nSession, Appli, Scene, "Edi")

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsListOfCodeEdi, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function
    Public Function SetAllSymRef(ByVal iCallParamsBlock As Integer) As Boolean

        Dim Appli As Object
        Dim Scene As Object
        Dim nSession As Integer
        Dim bOk As Boolean

        'Outils
        Appli = CreateObject("KDSDK.Appli")
        Scene = CreateObject("KDSDK.Scene")

        '1) Demarrage de la session
        nSession = Appli.StartSessionFromCallParams(iCallParamsBlock)

        ' Only the Sym path calls GetSupplierIdent, and it runs before SetListEdiRefSym; keep this
        ' order if the list depends on the supplier data it gathers.
        UsefulFunctions.GetSupplierIdent(nSession, Appli, Scene)
        UsefulFunctions.SetListEdiRefSym(nSession, Appli, Scene, "Sym")

        '2) Ecriture
        bOk = Appli.SetCallParamsInfo(nSession, GlobalsVariables.GsListOfSymRef, UsefulFunctions.InfoType.Type_String) '99-9999

        ' 9) Finir la session
        ' 9-1) Pour désallouer la mémoire en fin de session
        bOk = Appli.EndSession(nSession)

        Appli = Nothing
        Scene = Nothing

        Return True

    End Function

#End Region

End Class
