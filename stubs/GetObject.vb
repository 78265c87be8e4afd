' Stand-in for one member of Visual Basic's runtime, Interaction.GetObject, compiled into the plug-in
' only where the build is not on Windows (see src/ELBELIA.vbproj). Mono's runtime has no running-object
' table and fails every GetObject with no path. Here a running program is the object that registered
' itself under its class name in the application domain (the Word stand-in does when it starts).
Friend Module RunningObjectTable
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName Is Nothing Then
            Dim oRunning As Object = AppDomain.CurrentDomain.GetData([Class])
            ' 429: "Cannot create ActiveX component.", as the runtime raises when none runs.
            If oRunning Is Nothing Then Err.Raise(429)
            Return oRunning
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module
