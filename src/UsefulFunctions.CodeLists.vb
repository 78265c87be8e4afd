Partial Module UsefulFunctions
#Region "Define useful constants"

#Region "Ext Lines"
#End Region

#End Region


#Region "Functions to list relevant EDI references"
    '----------------------------------------------------------------------------------------
    '------------------------------ SetListEdiRef
    'Purpose : sets the module level red and blue lists
    '---------------------------------------------------------------------------------------- 
    Public Sub SetListEdiRefSym(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal sList As String)
        Dim iNbObjects As Integer           'Number of objects in the tech drawing
        Dim iIdObject As Integer            'Object Id
        Dim iLoopIndex As Integer           'Number of current loop
        Dim sSupplyerId As String           's supplyer code
        Dim sTobeOrdered As String          's 1= to be ordered to supplyer

        Dim sCodeRef As String              's value of Cincom Variable
        Dim sCodeEdi As String              's value of ediref code
        Dim sCodeObj As String

        iNbObjects = oScene.SceneGetObjectsNb(iSessionId)
        'Verify objects
        For iLoopIndex = 1 To iNbObjects
            iIdObject = oScene.SceneGetObjectId(iSessionId, iLoopIndex)
            sSupplyerId = oScene.ObjectGetInfo(iSessionId, iIdObject, OBJINFO_SUPPLIERID)
            sTobeOrdered = oScene.ObjectGetInfo(iSessionId, iIdObject, OBJINFO_TOBEORDERED)
            'check of fournisseur by object
            If sSupplyerId = GsSupplierId And sTobeOrdered = "1" Then
                sCodeRef = oScene.ObjectGetKeywordInfo(iSessionId, iIdObject, "@Objet.RéférenceCatalogue()")
                sCodeEdi = oScene.ObjectGetKeywordInfo(iSessionId, iIdObject, "@Objet.Code()")
                sCodeObj = oScene.ObjectGetKeywordInfo(iSessionId, iIdObject, "@Objet.Sens(G, D)")
                ' Objects without a catalogue reference add nothing to any list, including the Sym
                ' list.
                If sCodeRef <> "" Then
                    '-------------------------- filling of module level variables
                    Select Case sList
                        Case "Ref"
                            GsListOfCodeRef = GsListOfCodeRef & vbNewLine & sCodeRef                '------------------------- writes to red list
                        Case "Edi"
                            GsListOfCodeEdi = GsListOfCodeEdi & vbNewLine & sCodeEdi                '--------------------------Writes to blue list
                        Case "Sym"
                            ' A space keeps the entry from being a blank line.
                            If sCodeObj = "" Then
                                sCodeObj = " "
                            End If
                            GsListOfSymRef = GsListOfSymRef & vbNewLine & sCodeObj
                    End Select
                End If
            End If
        Next
    End Sub
    '----------------------------------------------------------------------------------------
    '------------------------------ RedimValueToMaxId
    'Purpose : sets the ext lines arrays limits to the maximum objects ids numbers
    '----------------------------------------------------------------------------------------
    Public Sub RedimValueToMaxId(ByVal iSessionId As Integer, ByVal oAppli As Object, ByVal oScene As Object, ByVal iNbObjects As Integer)
        Dim iObjectId As Integer = 0
        ' With zero objects iMaxId stays -1 and each array gets the single index 0.
        Dim iMaxId As Integer = -1
        For iLoop As Integer = 1 To iNbObjects
            iObjectId = oScene.SceneGetObjectId(iSessionId, iLoop)
            If iObjectId > iMaxId Then iMaxId = iObjectId
        Next

        ' ReDim without Preserve clears earlier contents. Max id 7 gives indices 0 to 8, so an
        ' object id can be used directly as an index.
        ReDim sExtLinesBef(iMaxId + 1)
        ReDim sExtLinesAft(iMaxId + 1)
        ReDim sExtLinesIni(iMaxId + 1)
    End Sub


#End Region

End Module
