' Exports one image for each qualifying wall in the scene, using elevation views. The work runs in
' three passes over the scene objects, numbered 1 to iNbObjects. The first pass records each
' object's id and name, and the extension-line setting of every dimension. The second pass gives
' each wall at least dWidthMinimum thick its own elevation, with extension lines turned off, and
' stores up to ten view names in GlobalsVariables. The third pass puts back the extension-line
' settings from the first pass and passes the recorded ids and titles to DelNewObjInScn.
Option Strict Off
Option Explicit On

Partial Module UsefulFunctions

#Region "ExportViewElev"
    ''' <summary>
    ''' The work is done in a fixed order: record, export, restore, then clean up. sListOfWall, iV
    ''' and the sExtLines arrays are not local to this procedure and are reset or overwritten on
    ''' each call.
    ''' </summary>
    Public Sub ExportViewElev(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal iNbObjects As Integer)
        Dim bFirstLoop As Boolean
        Dim iId As Integer = 0
        ' Holds the ids of the objects present at the start, in scene order. With Option Strict
        ' Off, the integer ids are stored as strings.
        Dim sListNewObjectId As New List(Of String)
        Dim sNewObjTitle$ = ""
        ' Each log section starts with an empty entry. WriteLogFile is then given Count - 1, which
        ' is exactly the number of real entries.
        Dim sListNewElevCote As New List(Of String)

#Region "Table des variables"
        'bOk : variable contenant la valeur de retour depuis les appels à Vectorworks
        'iId : variable contenant l'Id d'un objet dans ELBELIA
        'iNbObjects : variable contenant le nombre d'objets dans le fichier .vwx ou ELBELIA
        'iSessionId : variable contenant l'Id de la session ELBELIA
        'oAppli : variable contenant l'objet d'application Vectorworks récupéré par GiveMeSessionId
        'oScene : variable contenant l'objet de scène récupéré par GiveMeSessionId
#End Region

        'Déclaration de variables
        Dim l As Integer
        Dim iObjectId As Integer
        Dim sCatalogueParent As String
        Dim sNomParent As String
        Dim sReference As String
        Dim sType As String
        Dim sCalque As String
        Dim sChapitre As String
        Dim sId2 As String
        Dim dWidth As Double
        Dim iCode As Integer
        Dim sWallThickness As String
        Dim iTempId As Integer
        Dim sObjectType As String

        ' The flag makes the CSV header get written only before the first data row of this call.
        bFirstLoop = False
        sListNewObjectId.Clear()
        ' Emptying the wall list lets every wall qualify again on this call.
        sListOfWall.Clear()
        sListNewElevCote.Clear()
        sListNewElevCote.Add("")

        ' iV numbers the elevations from 1. The GsNameElev slots are cleared so that names left
        ' over from an earlier call do not remain.
        iV = 1
        GlobalsVariables.GsNameElev1 = ""
        GlobalsVariables.GsNameElev2 = ""
        GlobalsVariables.GsNameElev3 = ""
        GlobalsVariables.GsNameElev4 = ""
        GlobalsVariables.GsNameElev5 = ""
        GlobalsVariables.GsNameElev6 = ""
        GlobalsVariables.GsNameElev7 = ""
        GlobalsVariables.GsNameElev8 = ""
        GlobalsVariables.GsNameElev9 = ""
        GlobalsVariables.GsNameElev10 = ""

        'Parcourir de 1 au nombre d'objets
        For l = 1 To iNbObjects

            'récupération de l'id de l'objet dans ELBELIA
            iId = oScene.SceneGetObjectId(iSessionId, l)
            ' The ids kept here, captured before any elevation adds new objects, are what
            ' DelNewObjInScn receives at the end.
            sListNewObjectId.Add(iId)

            sCatalogueParent = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_CATALOGNAME)
            sChapitre = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_SECTIONNAME)
            sNomParent = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_NAME)
            sReference = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_KEYREF)
            sId2 = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_ID)
            sType = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_TYPE)
            sCalque = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_LAYER)

            ' Names are joined with a trailing separator. For example, objects "A" and "B" give "A
            ' | B | ".
            sNewObjTitle = sNewObjTitle & sNomParent & " | "

            If sType = CStr(OBJTYPE_LINEARDIMENSION) Or sType = CStr(OBJTYPE_ANGULARDIMENSION) Or sType = CStr(OBJTYPE_RADIUSDIMENSION) Then
                ' sExtLinesBef is indexed by scene object id, not by loop position. The value
                ' saved here is what the third pass writes back.
                sExtLinesBef(iId) = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_HASEXTENSIONLINES)
                sListNewElevCote.Add("CoteBeforeELEV : " & sType & " : " & iId & " : " & sExtLinesBef(iId))
            End If

            If GlobalsVariables.GbDebugInfoCSV = True Then

                ' Appends to the file, so every call adds another header line. The c:\ELBELIA folder
                ' must already exist, or the StreamWriter throws.
                Using sw As New IO.StreamWriter("c:\ELBELIA\info.csv", True, System.Text.Encoding.UTF8)
                    If bFirstLoop = False Then
                        sw.WriteLine("Catalogue;Chapitre;Nom;Référence;Id;Type;Calque")
                        bFirstLoop = True
                    End If
                    sw.WriteLine(sCatalogueParent & ";" & sChapitre & ";" & sNomParent & ";" & sReference & ";" & sId2 & ";" & sType & ";" & sCalque)
                End Using

            End If

        Next l

        If GlobalsVariables.GdDebugWriteInfoCote = True Then
            ' For example, a blank entry plus three dimension lines gives Count = 4, so 3 is
            ' passed.
            WriteLogFile(GlobalsVariables.GsLogFileName, sListNewElevCote.ToArray, sListNewElevCote.Count - 1, True)
        End If

        sListNewElevCote.Clear()
        sListNewElevCote.Add("")

        'Parcourir de 1 au nombre d'objets
        For iId2 As Integer = 1 To iNbObjects

            'récupération de l'id de l'objet dans ELBELIA
            iId = oScene.SceneGetObjectId(iSessionId, iId2)

            'Récupération de l'Id du mur pour la cote mur
            iWallId = oScene.ObjectGetWallId(iSessionId, iId, iGap)
            'Si l'Id de mur est positif et s'il n'est pas déjà dans la liste des ID de mur
            If (sListOfWall.Contains(iWallId) = False) And iWallId > 0 Then

                ' OBJINFO_DIMX of the wall is read as its thickness. CDbl converts the returned
                ' string using the current culture.
                sWallThickness = oScene.ObjectGetInfo(iSessionId, iWallId, OBJINFO_DIMX)

                dWidth = CDbl(sWallThickness)
                ' A wall that is too thin is skipped before it is added to sListOfWall. It is
                ' therefore tested again each time another object reports the same wall.
                If dWidth < dWidthMinimum Then
                    Continue For
                End If

                'Si l'épaisseur du mur atteint le minimum alors...
                sListOfWall.Add(iWallId)
                ' This assignment is overwritten inside the loop below before it is ever read.
                sObjectType = oScene.ObjectGetInfo(iSessionId, iWallId, OBJINFO_TYPE)

                ' The wall is selected first, and only then is the vector elevation mode set, the
                ' view refreshed, the zoom adjusted and the marking and outline settings applied.
                iCode = oScene.ObjectSelect(iSessionId, iWallId, 0)

                bOk = oScene.ViewSetMode(iSessionId, VIEWMODE_VECTELEVATION)

                bOk = oScene.ViewRefresh(iSessionId)
                bOk = oScene.ZoomAdjusted(iSessionId)
                bOk = oScene.SceneSetInfo(iSessionId, "2", SCNINFO_MARKING_TYPE)
                bOk = oScene.SceneSetInfo(iSessionId, "4", SCNINFO_DRAWING_OUTLINE_THICKNESS_ELEVATION)
                ' Select all followed by SelectionDimension dimensions everything in the view. The
                ' loop that follows then clears extension lines on dimensions.
                bOk = oScene.EditSelectAll(iSessionId)
                bOk = oScene.SelectionDimension(iSessionId)

                ' Only positions 1 to iNbObjects are scanned here. A dimension at a higher
                ' position keeps its extension lines in this export.
                For i As Integer = 1 To iNbObjects

                    'récupération de l'id de l'objet dans ELBELIA
                    iObjectId = oScene.SceneGetObjectId(iSessionId, i)

                    sObjectType = oScene.ObjectGetInfo(iSessionId, iObjectId, OBJINFO_TYPE)

                    If sObjectType = CStr(OBJTYPE_LINEARDIMENSION) Or sObjectType = CStr(OBJTYPE_ANGULARDIMENSION) Or sObjectType = CStr(OBJTYPE_RADIUSDIMENSION) Then
                        bOk = oScene.ObjectSetInfo(iSessionId, iObjectId, "0", OBJINFO_HASEXTENSIONLINES)
                        ' The value is read back after it is set, so the log shows what the scene
                        ' actually holds rather than what was requested.
                        sExtLinesAft(iObjectId) = oScene.ObjectGetInfo(iSessionId, iObjectId, OBJINFO_HASEXTENSIONLINES)
                        sListNewElevCote.Add("CoteAfterElev : " & sObjectType & " : " & iObjectId & " : " & sExtLinesAft(iObjectId))
                    End If

                Next i

                ' The file name is built from iV. For example, iV = 2 gives sELBELIAPath & sViewElev &
                ' "2" & sExt.
                bOk = oScene.FileExportImage(iSessionId, sELBELIAPath & sViewElev & iV & sExt, iXRes, iYRes, sBackGroungColor, bTransparent, iJPEGQuality, iAntiAliasing2D)
                ' The menu item runs after the image has been written and before the view is
                ' refreshed again.
                bOk = oAppli.ExecuteMenuItem(iSessionId, 6, 6)

                bOk = oScene.ViewRefresh(iSessionId)

                Dim sNameViewUp As String = ""
                Dim sNameViewLow As String = ""

                ' Any language code not listed falls back to the English labels.
                If GlobalsVariables.GLanguage = "FRA" Then
                    sNameViewUp = "Elévation"
                    sNameViewLow = "Mur "
                ElseIf GlobalsVariables.GLanguage = "ESP" Then
                    sNameViewUp = "Alzado"
                    sNameViewLow = "Muro "
                ElseIf GlobalsVariables.GLanguage = "ENG" Then
                    sNameViewUp = "Front"
                    sNameViewLow = "Wall "
                ElseIf GlobalsVariables.GLanguage = "DEU" Then
                    sNameViewUp = "Vorderansicht"
                    sNameViewLow = "Wand "
                Else
                    sNameViewUp = "Front"
                    sNameViewLow = "Wall "
                End If

                ' For example, iV = 3 in French gives "Elévation - Mur 3". There is no Case Else,
                ' so walls after the tenth are still exported but their names are not stored.
                Select Case iV
                    Case 1
                        GlobalsVariables.GsNameElev1 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 2
                        GlobalsVariables.GsNameElev2 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 3
                        GlobalsVariables.GsNameElev3 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 4
                        GlobalsVariables.GsNameElev4 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 5
                        GlobalsVariables.GsNameElev5 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 6
                        GlobalsVariables.GsNameElev6 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 7
                        GlobalsVariables.GsNameElev7 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 8
                        GlobalsVariables.GsNameElev8 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 9
                        GlobalsVariables.GsNameElev9 = sNameViewUp & " - " & sNameViewLow & iV
                    Case 10
                        GlobalsVariables.GsNameElev10 = sNameViewUp & " - " & sNameViewLow & iV
                End Select

                ' iV goes up only after a wall has been exported, so the image numbers and name
                ' slots stay in order with no gaps.
                iV += 1
            End If

        Next iId2

        If GlobalsVariables.GdDebugWriteInfoCote = True Then
            WriteLogFile(GlobalsVariables.GsLogFileName, sListNewElevCote.ToArray, sListNewElevCote.Count - 1, True)
        End If

        sListNewElevCote.Clear()
        ' The list is reset so that this third log section holds only the restored values.
        sListNewElevCote.Add("")

        'Parcourir de 1 au nombre d'objets
        For iId3 As Integer = 1 To iNbObjects

            'récupération de l'id de l'objet dans ELBELIA
            iTempId = oScene.SceneGetObjectId(iSessionId, iId3)

            sObjectType = oScene.ObjectGetInfo(iSessionId, iTempId, OBJINFO_TYPE)

            ' Each dimension found here gets the extension-line value recorded for its id in the
            ' first pass.
            If sObjectType = CStr(OBJTYPE_LINEARDIMENSION) Or sObjectType = CStr(OBJTYPE_ANGULARDIMENSION) Or sObjectType = CStr(OBJTYPE_RADIUSDIMENSION) Then

                Try
                    bOk = oScene.ObjectSetInfo(iSessionId, iTempId, sExtLinesBef(iTempId), OBJINFO_HASEXTENSIONLINES)
                Catch ex As Exception
                    ' If writing the saved value throws, extension lines are set to "0" instead.
                    bOk = oScene.ObjectSetInfo(iSessionId, iTempId, "0", OBJINFO_HASEXTENSIONLINES)
                End Try
                ' The value is read back so the log shows what the scene ends up with.
                sExtLinesIni(iTempId) = oScene.ObjectGetInfo(iSessionId, iTempId, OBJINFO_HASEXTENSIONLINES)
                sListNewElevCote.Add("CoteInitElev : " & sObjectType & " : " & iTempId & " : " & sExtLinesIni(iTempId))

            End If

        Next iId3

        If GlobalsVariables.GdDebugWriteInfoCote = True Then
            WriteLogFile(GlobalsVariables.GsLogFileName, sListNewElevCote.ToArray, sListNewElevCote.Count - 1, True)
        End If

        ' The cleanup runs only after the settings have been restored. It receives the id list and
        ' the concatenated names gathered in the first pass.
        DelNewObjInScn(iSessionId, oAppli, oScene, sListNewObjectId, sNewObjTitle)

    End Sub
#End Region

End Module
