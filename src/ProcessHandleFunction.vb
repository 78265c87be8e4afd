''' <summary>
''' Handles one child window per call: records its handle and a running count, reads its title into
''' the shared GsCodeNameText buffer, and returns False at the first title beginning with "COM".
''' </summary>
Friend Module ProcessHandleFunction
    Dim iChildNb As Integer
    Dim sChildHandle As String
    Private Declare Auto Function GetWindowText Lib "user32" (ByVal hWnd As Integer, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    Public Function EnumChild2(ByVal hWnd As Integer, ByVal lParam As Integer) As Boolean
        'Takes the handle of a child window
        sChildHandle = hWnd.ToString
        ' Nothing here resets the count, so it keeps rising across later enumerations.
        iChildNb += 1      'Increments for reference
        ' The call copies at most 499 characters plus a terminator and returns the copied length.
        Dim NbCar As Integer = GetWindowText(hWnd, GsCodeNameText, 500)
        If GbDebugNameWindowsOrder = True Then
            MsgBox(iChildNb & " : " & sChildHandle & vbCrLf & "GsCodeNameText(Capacity) : " & GsCodeNameText.Capacity & vbCrLf & "GsCodeNameText(Max) : " & GsCodeNameText.MaxCapacity & vbCrLf & "NbCar : " & NbCar.ToString & vbCrLf & "Nom : " & GsCodeNameText.ToString)
        End If
        ' The match ignores case, so a title like "com3 Port" matches.
        If Left(GsCodeNameText.ToString.ToUpper, 3) = "COM" Then
            MsgBox("OK")
            Return False
        End If
        Return True
    End Function
End Module
