''' <summary>
''' Values handed from one host call to the next: the user's language, the log file, the Word
''' instance, the supplier of the call, the quotation's date, view names and code lists, and the
''' debug switches (all off).
''' </summary>
Public Module GlobalsVariables
    Public GLanguage As String = ""
    ' The plug-in's own folder, where the log file is written.
    Public GsAppPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    Public GsLogFileName As String = "ELBELIA.log"
    Public GhInstanceWord As Long = 0
    Public GsSupplierId As String = ""

    Public GsUpDate As String = ""
    Public GsNamePlan As String = ""
    Public GsNamePers1 As String = ""
    Public GsNameElev1 As String = ""
    Public GsNameElev2 As String = ""
    Public GsNameElev3 As String = ""
    Public GsNameElev4 As String = ""
    Public GsNameElev5 As String = ""
    Public GsNameElev6 As String = ""
    Public GsNameElev7 As String = ""
    Public GsNameElev8 As String = ""
    Public GsNameElev9 As String = ""
    Public GsNameElev10 As String = ""
    Public GsNameWorkTop As String = ""

    Public GsListOfCodeRef As String = ""
    Public GsListOfCodeEdi As String = ""
    Public GsListOfSymRef As String = ""

    ' Window title read by ProcessHandleFunction.EnumChild2.
    Public GsCodeNameText As New System.Text.StringBuilder(500)

    Public GbDebugObjectNb As Boolean = False
    Public GbDebugInfoCSV As Boolean = False
    Public GdDebugWriteInfoCote As Boolean = False
    Public GbDebugNameWindowsOrder As Boolean = False
End Module
