' Stand-in for the kitchen-design host program's SDK objects KDSDK.Appli and KDSDK.Scene. The host is
' a whole CAD program and is not rebuilt: these classes hold only the members that the plug-in calls,
' over one shared in-memory document loaded from a plain-text scene file (format in README.md). They
' render nothing: FileExportImage writes a blank PNG of the asked size and background colour.
Imports System.Drawing
Imports System.IO

Namespace KDSDK

    Public Class SceneObject
        Public Id As Integer
        Public WallId As Integer
        Public Infos As New Dictionary(Of Integer, String)
        Public Keywords As New Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' The host's side: the loaded document and the call-params blocks of the hook calls.
    ''' </summary>
    Public Module Host
        Public Language As String = ""
        Public Supplier As String = ""
        Public SceneInfos As New Dictionary(Of Integer, String)
        ' mode, hangle, vangle, x, y, z, selection (ids joined by ","), active
        Public View As New Dictionary(Of String, String)
        Public Objects As New List(Of SceneObject)
        ' Pictures of the Word quotation, linked to these host paths.
        Public Pictures As New List(Of String)

        ' Open call-params blocks: block number, the supplier passed and the answer set by the call.
        Private ReadOnly oBlockSuppliers As New Dictionary(Of Integer, String)
        Private ReadOnly oBlockAnswers As New Dictionary(Of Integer, Object)
        Private iLastBlock As Integer = 0

        Public Sub Load(ByVal sSceneFile As String)
            Language = "" : Supplier = ""
            SceneInfos.Clear() : View.Clear() : Objects.Clear() : Pictures.Clear()
            For Each sLine As String In File.ReadAllLines(sSceneFile)
                sLine = sLine.Trim()
                If sLine = "" OrElse sLine.StartsWith("#") Then Continue For
                Dim sKind As String = sLine.Split(" "c)(0)
                Dim sRest As String = sLine.Substring(sKind.Length).Trim()
                Dim sFields() As String = sRest.Split("|"c)
                Select Case sKind
                    Case "language" : Language = sRest
                    Case "supplier" : Supplier = sRest
                    Case "picture" : Pictures.Add(sRest)
                    Case "scene"
                        For Each sField In sFields
                            SceneInfos(CInt(KeyOf(sField))) = ValueOf(sField)
                        Next
                    Case "view"
                        For Each sField In sFields
                            View(KeyOf(sField)) = ValueOf(sField)
                        Next
                    Case "object"
                        Dim oObject As New SceneObject With {.Id = CInt(sFields(0))}
                        For Each sField In sFields.Skip(1)
                            If KeyOf(sField) = "wall" Then
                                oObject.WallId = CInt(ValueOf(sField))
                            ElseIf KeyOf(sField).StartsWith("@") Then
                                oObject.Keywords(KeyOf(sField)) = ValueOf(sField)
                            Else
                                oObject.Infos(CInt(KeyOf(sField))) = ValueOf(sField)
                            End If
                        Next
                        Objects.Add(oObject)
                    Case Else
                        Throw New InvalidDataException("Unknown line in " & sSceneFile & ": " & sLine)
                End Select
            Next
        End Sub

        Private Function KeyOf(ByVal sField As String) As String
            Return sField.Substring(0, sField.IndexOf("="c)).Trim()
        End Function

        Private Function ValueOf(ByVal sField As String) As String
            Return sField.Substring(sField.IndexOf("="c) + 1).Trim()
        End Function

        ''' <summary>
        ''' Calls one hook of the plug-in as the host does: with a fresh call-params block that
        ''' carries the scene's supplier, closed after the call. Gives the hook's return value.
        ''' </summary>
        Public Function CallHook(ByVal oPlugin As Object, ByVal sHook As String, Optional ByRef oAnswer As Object = Nothing) As Object
            iLastBlock += 1
            Dim iBlock As Integer = iLastBlock
            oBlockSuppliers(iBlock) = Supplier
            Try
                Return CallByName(oPlugin, sHook, CallType.Method, iBlock)
            Finally
                oBlockAnswers.TryGetValue(iBlock, oAnswer)
                oBlockSuppliers.Remove(iBlock)
                oBlockAnswers.Remove(iBlock)
            End Try
        End Function

        Friend Function IsOpen(ByVal iBlock As Integer) As Boolean
            Return oBlockSuppliers.ContainsKey(iBlock)
        End Function

        Friend Function BlockSupplier(ByVal iBlock As Integer) As String
            Return oBlockSuppliers(iBlock)
        End Function

        Friend Sub SetAnswer(ByVal iBlock As Integer, ByVal oValue As Object)
            oBlockAnswers(iBlock) = oValue
        End Sub

        ''' <summary>
        ''' Maps a Windows path as the plug-in hands it: the part after the last backslash is the file
        ''' name, the part before it the folder, named exactly as the plug-in made it.
        ''' </summary>
        Public Function LocalPath(ByVal sWindowsPath As String) As String
            Dim iLast As Integer = sWindowsPath.LastIndexOf("\"c)
            Return Path.Combine(sWindowsPath.Substring(0, iLast), sWindowsPath.Substring(iLast + 1))
        End Function

        Friend Function FindObject(ByVal iId As Integer) As SceneObject
            Return Objects.Find(Function(o) o.Id = iId)
        End Function
    End Module

    Public Class Appli
        ' A session is the number of the call-params block it was opened from; 0 is none.
        Public Function StartSessionFromCallParams(ByVal iCallParamsBlock As Integer) As Integer
            Return If(IsOpen(iCallParamsBlock), iCallParamsBlock, 0)
        End Function

        Public Function EndSession(ByVal iSession As Integer) As Boolean
            Return IsOpen(iSession)
        End Function

        Public Function GetLanguage(ByVal iSession As Integer) As String
            Return Language
        End Function

        ' Only the supplier id (6) is handed in a block.
        Public Function GetCallParamsInfo(ByVal iSession As Integer, ByVal iInfo As Integer) As String
            Return If(IsOpen(iSession) AndAlso iInfo = 6, BlockSupplier(iSession), "")
        End Function

        Public Function SetCallParamsInfo(ByVal iSession As Integer, ByVal oValue As Object, ByVal iType As Integer) As Boolean
            If Not IsOpen(iSession) Then Return False
            SetAnswer(iSession, oValue)
            Return True
        End Function

        Public Function ExecuteMenuItem(ByVal iSession As Integer, ByVal iMenu As Integer, ByVal iItem As Integer) As Boolean
            Return True
        End Function
    End Class

    Public Class Scene
        Public Function SceneGetObjectsNb(ByVal iSession As Integer) As Integer
            Return Objects.Count
        End Function

        ' iIndex runs from 1 in scene order.
        Public Function SceneGetObjectId(ByVal iSession As Integer, ByVal iIndex As Integer) As Integer
            Return Objects(iIndex - 1).Id
        End Function

        Public Function ObjectGetInfo(ByVal iSession As Integer, ByVal iId As Integer, ByVal iInfo As Integer) As String
            Dim sValue As String = ""
            FindObject(iId)?.Infos.TryGetValue(iInfo, sValue)
            Return If(sValue, "")
        End Function

        Public Function ObjectSetInfo(ByVal iSession As Integer, ByVal iId As Integer, ByVal sValue As String, ByVal iInfo As Integer) As Boolean
            Dim oObject As SceneObject = FindObject(iId)
            If oObject Is Nothing Then Return False
            oObject.Infos(iInfo) = sValue
            Return True
        End Function

        Public Function ObjectGetKeywordInfo(ByVal iSession As Integer, ByVal iId As Integer, ByVal sKeyword As String) As String
            Dim sValue As String = ""
            FindObject(iId)?.Keywords.TryGetValue(sKeyword, sValue)
            Return If(sValue, "")
        End Function

        ' The wall that the object stands against, 0 for none.
        Public Function ObjectGetWallId(ByVal iSession As Integer, ByVal iId As Integer, ByVal iGap As Integer) As Integer
            Return If(FindObject(iId)?.WallId, 0)
        End Function

        ' Mode 0 makes the object the whole selection; any other mode adds it.
        Public Function ObjectSelect(ByVal iSession As Integer, ByVal iId As Integer, ByVal iMode As Integer) As Integer
            Dim sSelection As String = SelectionGetList(iSession)
            View("selection") = If(iMode = 0 OrElse sSelection = "", CStr(iId), sSelection & "," & iId)
            Return 0
        End Function

        Public Function ObjectDelete(ByVal iSession As Integer, ByVal iId As Integer) As Boolean
            Return Objects.Remove(FindObject(iId))
        End Function

        Public Function SceneGetInfo(ByVal iSession As Integer, ByVal iInfo As Integer) As String
            Dim sValue As String = ""
            Return If(SceneInfos.TryGetValue(iInfo, sValue), sValue, "")
        End Function

        Public Function SceneSetInfo(ByVal iSession As Integer, ByVal sValue As String, ByVal iInfo As Integer) As Boolean
            SceneInfos(iInfo) = sValue
            Return True
        End Function

        Public Function ViewGetMode(ByVal iSession As Integer) As Integer
            Return CInt(ViewValue("mode"))
        End Function

        Public Function ViewSetMode(ByVal iSession As Integer, ByVal iMode As Integer) As Boolean
            Return SetView("mode", iMode)
        End Function

        Public Function ViewGetObserverHAngle(ByVal iSession As Integer) As Double
            Return CDbl(ViewValue("hangle"))
        End Function

        Public Function ViewGetObserverVAngle(ByVal iSession As Integer) As Double
            Return CDbl(ViewValue("vangle"))
        End Function

        Public Function ViewGetObserverX(ByVal iSession As Integer) As Double
            Return CDbl(ViewValue("x"))
        End Function

        Public Function ViewGetObserverY(ByVal iSession As Integer) As Double
            Return CDbl(ViewValue("y"))
        End Function

        Public Function ViewGetObserverZ(ByVal iSession As Integer) As Double
            Return CDbl(ViewValue("z"))
        End Function

        Public Function ViewSetObserverHAngle(ByVal iSession As Integer, ByVal dValue As Double) As Boolean
            Return SetView("hangle", dValue)
        End Function

        Public Function ViewSetObserverVAngle(ByVal iSession As Integer, ByVal dValue As Double) As Boolean
            Return SetView("vangle", dValue)
        End Function

        Public Function ViewSetObserverX(ByVal iSession As Integer, ByVal dValue As Double) As Boolean
            Return SetView("x", dValue)
        End Function

        Public Function ViewSetObserverY(ByVal iSession As Integer, ByVal dValue As Double) As Boolean
            Return SetView("y", dValue)
        End Function

        Public Function ViewSetObserverZ(ByVal iSession As Integer, ByVal dValue As Double) As Boolean
            Return SetView("z", dValue)
        End Function

        Private Function SetView(ByVal sName As String, ByVal oValue As Object) As Boolean
            View(sName) = CStr(oValue)
            Return True
        End Function

        Private Function ViewValue(ByVal sName As String) As String
            Dim sValue As String = ""
            Return If(View.TryGetValue(sName, sValue) AndAlso sValue <> "", sValue, "0")
        End Function

        ' The selected object ids, joined by ",".
        Public Function SelectionGetList(ByVal iSession As Integer) As String
            Dim sValue As String = ""
            Return If(View.TryGetValue("selection", sValue), sValue, "")
        End Function

        Public Function SelectionSetList(ByVal iSession As Integer, ByVal sList As String) As Boolean
            Return SetView("selection", sList)
        End Function

        Public Function EditSelectAll(ByVal iSession As Integer) As Boolean
            Return SetView("selection", String.Join(",", Objects.Select(Function(o) o.Id)))
        End Function

        Public Function SceneGetActiveObjectId(ByVal iSession As Integer) As Integer
            Return CInt(ViewValue("active"))
        End Function

        Public Function SceneSetActiveObjectId(ByVal iSession As Integer, ByVal iId As Integer) As Boolean
            Return SetView("active", iId)
        End Function

        ' Adds one new linear dimension object (type 9) at the end of the scene.
        Public Function SelectionDimension(ByVal iSession As Integer) As Boolean
            Dim oDimension As New SceneObject With {.Id = Objects.Max(Function(o) o.Id) + 1}
            oDimension.Infos(32) = "9"
            Objects.Add(oDimension)
            Return True
        End Function

        Public Function ViewRefresh(ByVal iSession As Integer) As Boolean
            Return True
        End Function

        Public Function ZoomAdjusted(ByVal iSession As Integer) As Boolean
            Return True
        End Function

        ' Writes a blank PNG of the asked size in the background colour "R,G,B"; False when the
        ' folder of the path does not exist.
        Public Function FileExportImage(ByVal iSession As Integer, ByVal sPath As String, ByVal iXRes As Integer, ByVal iYRes As Integer, ByVal sBackgroundColor As String, ByVal bTransparent As Boolean, ByVal iQuality As Integer, ByVal iAntiAliasing As Integer) As Boolean
            Dim sFile As String = LocalPath(sPath)
            If Not Directory.Exists(Path.GetDirectoryName(sFile)) Then Return False
            Dim iRgb() As Integer = sBackgroundColor.Split(","c).Select(Function(s) CInt(s)).ToArray()
            Using oImage As New Bitmap(iXRes, iYRes), oGraphics As Graphics = Graphics.FromImage(oImage)
                oGraphics.Clear(Color.FromArgb(iRgb(0), iRgb(1), iRgb(2)))
                oImage.Save(sFile, Imaging.ImageFormat.Png)
            End Using
            Return True
        End Function
    End Class

End Namespace
