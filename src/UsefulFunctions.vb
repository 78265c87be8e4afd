' Exports images of the host's open scene into the folder held in sELBELIAPath and leaves the
' scene as it was found. Main sets the order of calls: it first snapshots the current view and
' drawing settings into module fields, then switches views and exports the plan, perspective,
' elevation and worktop images, and finally writes the snapshot back. The Gs globals carry the
' display name of each exported image and the scene's update date to other code. The same module
' also holds log-file writers and helpers for the Word process, the export folder and the supplier
' id.
Imports System.IO

Imports System.Drawing.Imaging
Imports System.Drawing

Partial Module UsefulFunctions

#Region "Declarations"
    ''' <summary>
    ''' Type of the value that SetCallParamsInfo hands back to the host.
    ''' </summary>
    Public Enum InfoType
        Type_String
    End Enum

    ''' <summary>
    ''' View mode ids for ViewSetMode; iViewBefModif keeps the host's own mode so it can be set back
    ''' afterwards.
    ''' </summary>
    Private Const VIEWMODE_TOP As Integer = 0
    Private Const VIEWMODE_VECTELEVATION As Integer = 1
    Private Const VIEWMODE_VECTREALELEVATION As Integer = 2
    Private Const VIEWMODE_VECTWIRE As Integer = 3
    Private Const VIEWMODE_VECTREAL As Integer = 4

    Private Const VIEWMODE_OGLWIRE As Integer = 11
    Private Const VIEWMODE_OGLHIDDENFACES As Integer = 10
    Private Const VIEWMODE_OGLREAL As Integer = 7
    Private Const VIEWMODE_OGLPHOTO As Integer = 8

    Private Const VIEWMODE_FINALPHOTO As Integer = 6

    ''' <summary>
    ''' Info ids for ObjectGetInfo. The answer comes back as text, so ExportViewWorkTop compares it
    ''' with CStr of an OBJTYPE value.
    ''' </summary>
    Private Const OBJINFO_CATALOGNAME As Integer = 1
    Private Const OBJINFO_SECTIONNAME As Integer = 3
    Private Const OBJINFO_NAME As Integer = 5
    Private Const OBJINFO_CODE As Integer = 6
    Private Const OBJINFO_KEYREF As Integer = 7     'integer
    Private Const OBJINFO_REF As Integer = 8
    Private Const OBJINFO_HANDING As Integer = 10
    Private Const OBJINFO_DIMX As Integer = 12

    Private Const OBJINFO_ID As Integer = 31 '16 bits  Integer
    Private Const OBJINFO_TYPE As Integer = 32

    ''' <summary>
    ''' Object type codes. They are compared as strings, so OBJTYPE_PLAN matches the text "4".
    ''' </summary>
    Private Const OBJTYPE_PLAN As Integer = 4
    Private Const OBJTYPE_PLANARTICLE As Integer = 5

    Private Const OBJTYPE_LINEARDIMENSION As Integer = 9
    Private Const OBJTYPE_ANGULARDIMENSION As Integer = 13
    Private Const OBJTYPE_RADIUSDIMENSION As Integer = 25

    Private Const OBJINFO_LAYER As Integer = 42
    Private Const OBJINFO_ISVALID As Integer = 58
    Private Const OBJINFO_ISACTIVE As Integer = 61
    Private Const OBJINFO_SUPPLIERID As Integer = 63
    Private Const OBJINFO_GENERICNAME As Integer = 184
    Private Const OBJINFO_TOBEORDERED As Integer = 187
    Private Const OBJINFO_HASEXTENSIONLINES As Integer = 239 'Boolean

    ''' <summary>
    ''' Scene info ids. SceneGetInfo returns the value as text, and SceneSetInfo takes the value
    ''' first and the id second.
    ''' </summary>
    Private Const SCNINFO_AUTO_2D_DIMENSIONS As Integer = 0
    Private Const SCNINFO_AUTO_ELEVATION_DIMENSIONS As Integer = 1

    '.....Attributes............................................................
    Private Const SCNINFO_DRAWING_SURFACE_2D As Integer = 8
    Private Const SCNINFO_DRAWING_OUTLINE_2D As Integer = 11
    Private Const SCNINFO_DRAWING_SHADOWS_2D As Integer = 14
    '.....Update date............................................................
    Private Const SCNINFO_TIME_UPDATE_YYYYMMDD As Integer = 36
    ' 3D attributes
    Private Const SCNINFO_DRAWING_OUTLINE_THICKNESS_2D As Integer = 42
    Private Const SCNINFO_DRAWING_OUTLINE_THICKNESS_ELEVATION As Integer = 43
    Private Const SCNINFO_DRAWING_OUTLINE_THICKNESS_3D As Integer = 44
    Private Const SCNINFO_MARKING_TYPE As Integer = 45

    ''' <summary>
    ''' Root of every exported image. Paths are built by plain concatenation, so the plan image is
    ''' sELBELIAPath &amp; sViewPlan &amp; sExt, which gives c:\ELBELIA\Plan.png.
    ''' </summary>
    Private sELBELIAPath As String = "c:\ELBELIA"

    ''' <summary>
    ''' Each name starts with a backslash so it can follow sELBELIAPath directly.
    ''' </summary>
    Private sViewPlan As String = "\Plan"
    Private sViewElev As String = "\Elev"
    Private sViewPers As String = "\Pers"
    Private sViewWtop As String = "\Wtop"
    Private sExt As String = ".png"

    ''' <summary>
    ''' Settings shared by every FileExportImage call here: a 900 by 900 pixel image, a background
    ''' given as "R,G,B" text, a transparency flag and a quality value that is passed whatever the
    ''' extension.
    ''' </summary>
    Private iXRes As Integer = 900
    Private iYRes As Integer = 900
    Private sBackGroungColor As String = "255,255,255"
    Private bTransparent As Boolean = True
    Private iJPEGQuality As Integer = 95

    ''' <summary>
    ''' The 2D level is used for the plan and worktop exports and the 3D level for the perspective
    ''' export.
    ''' </summary>
    Private iAntiAliasing2D As Integer = 1   'no
    Private iAntiAliasing3D As Integer = 2   'vector

    ''' <summary>
    ''' Snapshot fields. GetViewAndSelBeforeChange must run before any export changes the scene,
    ''' because RestoreViewAndSelBeforeValue writes these values back as they stand, and before the
    ''' first call they are still 0 or Nothing.
    ''' </summary>
    Private iViewBefModif As Integer
    Private sDrawValue1 As String
    Private sDrawValue2 As String

    Private sExtLinesBef(1) As String
    Private sExtLinesAft(1) As String
    Private sExtLinesIni(1) As String

    Private iGap As Integer = 20

    Private sDrawCote2D As String
    Private sDrawCoteEl As String
    Private iViewObsHA As Integer
    Private iViewObsVA As Integer
    Private iViewObsX As Integer
    Private iViewObsY As Integer
    Private iViewObsZ As Integer
    Private sSelectObjList As String
    Private iActiveObj As Integer
    Private sMark As String
    Private sDrawOLT2D As String
    Private sDrawOLTEL As String
    Private sDrawOLT3D As String

    ''' <summary>
    ''' Each host call overwrites this, so it only holds the result of the most recent call.
    ''' </summary>
    Private bOk As Boolean
    Private iWallId As Integer

    Private sListOfWall As New List(Of String)
    Private iV As Integer = 1

    Private dWidthMinimum As Double = 500

#End Region

#Region "Main"
    ''' <summary>
    ''' The order matters. The snapshot is taken before the first export changes the view, and the
    ''' restore runs after the last one.
    ''' </summary>
    Public Sub Main(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal iNbObjects As Integer)
        RedimValueToMaxId(iSessionId, oAppli, oScene, iNbObjects)
        IsDirectoryExist()
        GetSupplierInfo(iSessionId, oAppli, oScene, iNbObjects)
        GetViewAndSelBeforeChange(iSessionId, oAppli, oScene)

        ' The worktop export comes last because it replaces the selection; the restore call that
        ' follows puts back the selection saved at the start.
        ExportViewPlan(iSessionId, oAppli, oScene, iNbObjects)
        ExportViewPers(iSessionId, oAppli, oScene)
        ExportViewElev(iSessionId, oAppli, oScene, iNbObjects)
        ExportViewWorkTop(iSessionId, oAppli, oScene, iNbObjects)
        RestoreViewAndSelBeforeValue(iSessionId, oAppli, oScene)

    End Sub
#End Region

#Region "Write log file"

    ''' <summary>
    ''' Strips the eight characters that Windows forbids in file names, so "a:b?c" becomes "abc",
    ''' then writes the file under GsAppPath. When bAddLineData is True the lines are appended, and
    ''' when it is False the file is overwritten.
    ''' </summary>
    Public Sub WriteLogFile(ByVal sFileName As String, ByVal Write() As String, ByVal Lines As Integer, ByVal bAddLineData As Boolean)
        If sFileName.Contains("/") = True Then sFileName = Replace(sFileName, "/", "")
        If sFileName.Contains(":") = True Then sFileName = Replace(sFileName, ":", "")
        If sFileName.Contains("*") = True Then sFileName = Replace(sFileName, "*", "")
        If sFileName.Contains("?") = True Then sFileName = Replace(sFileName, "?", "")
        If sFileName.Contains("""") = True Then sFileName = Replace(sFileName, """", "")
        If sFileName.Contains("<") = True Then sFileName = Replace(sFileName, "<", "")
        If sFileName.Contains(">") = True Then sFileName = Replace(sFileName, ">", "")
        If sFileName.Contains("|") = True Then sFileName = Replace(sFileName, "|", "")
        Using sw As StreamWriter = New StreamWriter(GsAppPath & "\" & sFileName, bAddLineData, System.Text.Encoding.Default)
            ' The bound is inclusive, so Lines = 2 writes Write(0), Write(1) and Write(2). Callers
            ' therefore pass the last index, not the count.
            For iLine As Integer = 0 To Lines
                Try
                    sw.WriteLine(Write(iLine))
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return
                End Try
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes one line in the form "now - sTemp1 : sTemp2 : sTemp3". The date is formatted by the
    ''' current culture, and the same file-name cleaning is used as in WriteLogFile.
    ''' </summary>
    Public Sub WriteInfoLogFile(ByVal sFileName As String, ByVal sTemp1 As String, ByVal sTemp2 As String, ByVal sTemp3 As String, ByVal bAddLineData As Boolean)
        If sFileName.Contains("/") = True Then sFileName = Replace(sFileName, "/", "")
        If sFileName.Contains(":") = True Then sFileName = Replace(sFileName, ":", "")
        If sFileName.Contains("*") = True Then sFileName = Replace(sFileName, "*", "")
        If sFileName.Contains("?") = True Then sFileName = Replace(sFileName, "?", "")
        If sFileName.Contains("""") = True Then sFileName = Replace(sFileName, """", "")
        If sFileName.Contains("<") = True Then sFileName = Replace(sFileName, "<", "")
        If sFileName.Contains(">") = True Then sFileName = Replace(sFileName, ">", "")
        If sFileName.Contains("|") = True Then sFileName = Replace(sFileName, "|", "")

        Using sw As StreamWriter = New StreamWriter(GsAppPath & "\" & sFileName, bAddLineData, System.Text.Encoding.Default)
            sw.WriteLine(DateTime.Now &
                             " - " & sTemp1 &
                             " : " & sTemp2 &
                             " : " & sTemp3)
            sw.Flush()
            sw.Close()
        End Using
    End Sub
#End Region

#Region "IsDirectoryExist"
    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders, so this single check is enough
    ''' before the exports write into the folder.
    ''' </summary>
    Public Sub IsDirectoryExist()
        If System.IO.Directory.Exists(sELBELIAPath) = False Then
            System.IO.Directory.CreateDirectory(sELBELIAPath)
        End If
    End Sub
#End Region

#Region "Get Time of Last Update"
    ''' <summary>
    ''' Empties GsSupplierId, so only a later GetSupplierIdent call fills it again. Then it reorders
    ''' the scene's eight-character update stamp into day/month/year: "AAAABBCC" becomes
    ''' "CC/BB/AAAA". A shorter string yields shorter parts rather than an error.
    ''' </summary>
    Public Sub GetSupplierInfo(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal iNbObjects As Integer)

        Dim sYear As String
        Dim sMonth As String
        Dim sDay As String

        GsSupplierId = ""

        GsUpDate = oScene.SceneGetInfo(iSessionId, SCNINFO_TIME_UPDATE_YYYYMMDD)
        sYear = Microsoft.VisualBasic.Left(GsUpDate, 4)
        sMonth = Microsoft.VisualBasic.Mid(GsUpDate, 5, 2)
        sDay = Microsoft.VisualBasic.Right(GsUpDate, 2)
        GsUpDate = sDay & "/" & sMonth & "/" & sYear

    End Sub
#End Region

#Region "GetViewAndSelBeforeChange"
    ''' <summary>
    ''' Reads every value that the export methods change: the view mode, the 2D surface and outline
    ''' flags, the observer angles and position, the selection, the active object, the marking type
    ''' and the three outline thicknesses. RestoreViewAndSelBeforeValue reads all of them back.
    ''' </summary>
    Public Sub GetViewAndSelBeforeChange(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object)
        iViewBefModif = oScene.ViewGetMode(iSessionId)

        sDrawValue1 = oScene.SceneGetInfo(iSessionId, SCNINFO_DRAWING_SURFACE_2D)
        sDrawValue2 = oScene.SceneGetInfo(iSessionId, SCNINFO_DRAWING_OUTLINE_2D)

        iViewObsHA = oScene.ViewGetObserverHAngle(iSessionId)
        iViewObsVA = oScene.ViewGetObserverVAngle(iSessionId)
        iViewObsX = oScene.ViewGetObserverX(iSessionId)
        iViewObsY = oScene.ViewGetObserverY(iSessionId)
        iViewObsZ = oScene.ViewGetObserverZ(iSessionId)
        sSelectObjList = oScene.SelectionGetList(iSessionId)
        iActiveObj = oScene.SceneGetActiveObjectId(iSessionId)

        sMark = oScene.SceneGetInfo(iSessionId, SCNINFO_MARKING_TYPE)
        sDrawOLT2D = oScene.SceneGetInfo(iSessionId, SCNINFO_DRAWING_OUTLINE_THICKNESS_2D)
        sDrawOLTEL = oScene.SceneGetInfo(iSessionId, SCNINFO_DRAWING_OUTLINE_THICKNESS_ELEVATION)
        sDrawOLT3D = oScene.SceneGetInfo(iSessionId, SCNINFO_DRAWING_OUTLINE_THICKNESS_3D)
    End Sub
#End Region

#Region "RestoreViewAndSelBeforeValue"
    ''' <summary>
    ''' Puts back what GetViewAndSelBeforeChange saved, once the last export is done.
    ''' </summary>
    Public Sub RestoreViewAndSelBeforeValue(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object)
        ' The view mode is set back first so that the settings that follow apply to the user's own
        ' view. The observer position, selection and active object are restored after it.
        bOk = oScene.ViewSetMode(iSessionId, iViewBefModif)

        bOk = oScene.SceneSetInfo(iSessionId, sDrawValue1, SCNINFO_DRAWING_SURFACE_2D)
        bOk = oScene.SceneSetInfo(iSessionId, sDrawValue2, SCNINFO_DRAWING_OUTLINE_2D)

        bOk = oScene.ViewSetObserverHAngle(iSessionId, iViewObsHA)
        bOk = oScene.ViewSetObserverVAngle(iSessionId, iViewObsVA)
        bOk = oScene.ViewSetObserverX(iSessionId, iViewObsX)
        bOk = oScene.ViewSetObserverY(iSessionId, iViewObsY)
        bOk = oScene.ViewSetObserverZ(iSessionId, iViewObsZ)
        bOk = oScene.SelectionSetList(iSessionId, sSelectObjList)
        bOk = oScene.SceneSetActiveObjectId(iSessionId, iActiveObj)

        bOk = oScene.SceneSetInfo(iSessionId, sMark, SCNINFO_MARKING_TYPE)
        bOk = oScene.SceneSetInfo(iSessionId, sDrawOLT2D, SCNINFO_DRAWING_OUTLINE_THICKNESS_2D)
        bOk = oScene.SceneSetInfo(iSessionId, sDrawOLTEL, SCNINFO_DRAWING_OUTLINE_THICKNESS_ELEVATION)
        bOk = oScene.SceneSetInfo(iSessionId, sDrawOLT3D, SCNINFO_DRAWING_OUTLINE_THICKNESS_3D)

        ' Refreshes the view last, so the screen shows all of the values written back above.
        bOk = oScene.ViewRefresh(iSessionId)
    End Sub
#End Region

#Region "Export views"
    ''' <summary>
    ''' Switches to the top view, turns on the 2D surface and outline drawing, fits the zoom and
    ''' exports Plan.png. These settings stay changed until the restore call. GsNamePlan is set
    ''' whatever FileExportImage returned.
    ''' </summary>
    Public Sub ExportViewPlan(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal iNbObjects As Integer)
        bOk = oScene.ViewSetMode(iSessionId, VIEWMODE_TOP)
        bOk = oScene.SceneSetInfo(iSessionId, "1", SCNINFO_DRAWING_SURFACE_2D)
        bOk = oScene.SceneSetInfo(iSessionId, "1", SCNINFO_DRAWING_OUTLINE_2D)
        bOk = oScene.ZoomAdjusted(iSessionId)
        bOk = oScene.FileExportImage(iSessionId, sELBELIAPath & sViewPlan & sExt, iXRes, iYRes, sBackGroungColor, bTransparent, iJPEGQuality, iAntiAliasing2D)

        GsNamePlan = NameInUserLanguage("Plan", "Planta", "Plan", "Grundriss")
    End Sub

    ''' <summary>
    ''' Uses the real-rendered vector mode with the 3D anti-aliasing level. The file is Pers1.png,
    ''' and its label goes to GsNamePers1.
    ''' </summary>
    Public Sub ExportViewPers(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object)
        bOk = oScene.ViewSetMode(iSessionId, VIEWMODE_VECTREAL)
        bOk = oScene.ZoomAdjusted(iSessionId)
        bOk = oScene.FileExportImage(iSessionId, sELBELIAPath & sViewPers & "1" & sExt, iXRes, iYRes, sBackGroungColor, bTransparent, iJPEGQuality, iAntiAliasing3D)

        GsNamePers1 = NameInUserLanguage("Perspective", "Perspectiva", "Perspective", "Perspektive")
    End Sub

    ''' <summary>
    ''' Selects the worktops alone and exports them from the top; a scene without worktops gets no
    ''' image and no name.
    ''' </summary>
    Public Sub ExportViewWorkTop(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal iNbObjects As Integer)
        Dim iId As Integer
        Dim sType As String
        Dim iNbWorkTops As Integer = 0

        GsNameWorkTop = ""

        ' The host numbers objects from 1 to iNbObjects. SceneGetObjectId turns each position into
        ' the id that the other object calls take.
        For iLoop As Integer = 1 To iNbObjects
            iId = oScene.SceneGetObjectId(iSessionId, iLoop)
            sType = oScene.ObjectGetInfo(iSessionId, iId, OBJINFO_TYPE)
            If sType = CStr(OBJTYPE_PLAN) Or sType = CStr(OBJTYPE_PLANARTICLE) Then
                ' 0 replaces the selection with the first worktop, 1 adds the next ones to it.
                oScene.ObjectSelect(iSessionId, iId, If(iNbWorkTops = 0, 0, 1))
                iNbWorkTops += 1
            End If
        Next

        ' With no worktop the method returns before touching the view. GsNameWorkTop stays empty
        ' and no Wtop.png is written.
        If iNbWorkTops = 0 Then Exit Sub

        ' The selection made above is still active when the top view is zoomed and exported.
        bOk = oScene.ViewSetMode(iSessionId, VIEWMODE_TOP)
        bOk = oScene.ZoomAdjusted(iSessionId)
        bOk = oScene.FileExportImage(iSessionId, sELBELIAPath & sViewWtop & sExt, iXRes, iYRes, sBackGroungColor, bTransparent, iJPEGQuality, iAntiAliasing2D)

        GsNameWorkTop = NameInUserLanguage("Plan de travail", "Encimera", "Worktop", "Arbeitsplatte")
    End Sub

    ''' <summary>
    ''' Picks the name for GLanguage as ExportViewElev does; an unknown language gets English.
    ''' </summary>
    Private Function NameInUserLanguage(ByVal sFRA As String, ByVal sESP As String, ByVal sENG As String, ByVal sDEU As String) As String
        ' Only the exact codes "FRA", "ESP" and "DEU" pick their own argument. Every other value
        ' of GLanguage, including an empty one, returns the English text.
        Select Case GLanguage
            Case "FRA"
                Return sFRA
            Case "ESP"
                Return sESP
            Case "DEU"
                Return sDEU
            Case Else
                Return sENG
        End Select
    End Function

    ''' <summary>
    ''' Deletes every object whose id was not in the scene before the exports: the dimensions
    ''' that SelectionDimension added.
    ''' </summary>
    Public Sub DelNewObjInScn(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal sListObjectId As List(Of String), ByVal sObjTitle As String)
        ' Ids are collected first and deleted afterwards. The For bound is read once, so deleting
        ' inside the first loop would shift the positions that SceneGetObjectId reads and leave
        ' positions past the new end.
        Dim iNewIds As New List(Of Integer)
        Dim iId As Integer

        For iLoop As Integer = 1 To oScene.SceneGetObjectsNb(iSessionId)
            iId = oScene.SceneGetObjectId(iSessionId, iLoop)
            ' sListObjectId holds ids as text, hence CStr. An empty list marks every object in the
            ' scene as new, so all of them are deleted.
            If sListObjectId.Contains(CStr(iId)) = False Then iNewIds.Add(iId)
        Next

        For Each iId In iNewIds
            bOk = oScene.ObjectDelete(iSessionId, iId)
        Next
    End Sub
#End Region

#Region "Word, folder and supplier"
    ''' <summary>
    ''' True when no more than one Word runs; with one, GhInstanceWord takes its main window.
    ''' </summary>
    Public Function OnlyOneWordIsOpen() As Boolean
        ' GetProcessesByName takes the process name without ".exe".
        Dim oWords() As Process = Process.GetProcessesByName("WINWORD")

        ' Two or more running Word processes stop the generation with a message, and
        ' GhInstanceWord is left unchanged.
        If oWords.Length > 1 Then
            MsgBox("Un seul Word doit être ouvert pour générer les images de la commande." & vbCrLf & "Fermez les autres Word et recommencez.", MsgBoxStyle.Exclamation, "Information")
            Return False
        End If

        ' With no Word running the function still returns True and GhInstanceWord keeps its
        ' previous value. A process without a main window gives a handle of 0.
        If oWords.Length = 1 Then GhInstanceWord = oWords(0).MainWindowHandle.ToInt64
        Return True
    End Function

    ''' <summary>
    ''' Deletes the export folder with everything in it, including images from earlier runs.
    ''' Directory.Delete throws if a file in it is still open.
    ''' </summary>
    Public Sub DelDirectoryELBELIA()
        If System.IO.Directory.Exists(sELBELIAPath) = True Then
            System.IO.Directory.Delete(sELBELIAPath, True)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the supplier that the host hands this call, for SetListEdiRefSym.
    ''' </summary>
    Public Sub GetSupplierIdent(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object)
        ' Reads the supplier id from the parameters of the host's current call. Run it after
        ' GetSupplierInfo, which empties GsSupplierId.
        GsSupplierId = oAppli.GetCallParamsInfo(iSessionId, Plugin.APPCALLPARAM_SUPPLIERID)
    End Sub
#End Region

End Module
