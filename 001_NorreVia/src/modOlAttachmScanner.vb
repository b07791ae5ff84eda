''' <summary>
''' Holds the shared settings of an Outlook attachment scanner add-in: application and section
''' names, German and English display texts, product codes, file names, feature flags and global
''' handles to Outlook, the ribbon and the update client. A module's members are shared, so every
''' caller reads and writes one copy of the mutable fields. Texts come in pairs, with suffix _0
''' German and _1 English, beside an unsuffixed field that this module leaves unset. The build date
''' is computed from the executing assembly when the module is first used.
''' </summary>
Public Module modOlAttachmScanner

    '// Verbundswerte Applications
    Public Const txtApp As String = "DranoNia"

    Public Const txtSect As String = "OlAttachmScanner"

    Public Const txtCommSect As String = "OlAttachmScanner"

    Public Const txtTitel_0 As String = "DranoNia Anhang-Scanner"
    Public Const txtTitel_1 As String = "DranoNia Attachment Scanner"
    ''' <summary>
    ''' Starts as Nothing, and nothing here chooses between txtTitel_0 and txtTitel_1, so it must be
    ''' assigned before use.
    ''' </summary>
    Public txtTitel As String

    Public gstrAppName As String = "Outlook"

    Public Const txtProgName_0 As String = "Anhang-Scanner"
    Public Const txtProgName_1 As String = "Attachment Scanner"
    Public txtProgName As String

    '   Versionsdaten (abhängig von den Toolcodes)
    Public txtVers As String = "v" & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Major.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Minor.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.Build.ToString()
    Public Const txtProdCodeSingle As String = "ol-attscanner"
    Public Const txtProdCodeNet As String = "ol-attscanner"
    Public Const txtProdCodePro As String = "ol-attscanner"
    Public Const txtProdCodeUpd As String = "ol-attscanner"

    '   Sonstige Konstante Werte
    Public Const txtMailSlotID As String = "OlAttScanner_16"

    Public Const txtCmdBar_0 As String = "DranoNia Anhang-Scanner"
    Public Const txtCmdBar_1 As String = "DranoNia Attachment Scanner"
    Public txtCmdBar As String

    Public Const DATFile As String = ""
    Public Const LOGFile As String = "ErrorLOG.txt"
    Public Const LICFile As String = "OBVATO_OL-ATTSCANNER.lic"

    Public Const HasProVers As Boolean = False
    Public Const IsMultiLanguage As Boolean = True
    Public Const AppNameInTitle As Boolean = False

    '   Neu für die Dokumenteneigenschaft zur Speicherung des Arbeitsverzeichnisses
    Public Const DOCVarName As String = "PTSRNCSTTA"
    Public DOCFile As String

    '   Outlook Application Object
    Public gobjOutlook As Microsoft.Office.Interop.Outlook.Application

    Public MyRibbon As AddinExpress.MSO.IRibbonUI

    '   Client für Update
    Public gobjAutoUpdate As DranoNia.AutoUpdate.Controller.ServerClient = Nothing

    '   Virustotal API key
    Public MyAPIKey As String = "YOUR_VIRUSTOTAL_API_KEY"

    ''' <summary>
    ''' Requires the assembly's informational version to be a date string readable under the
    ''' invariant culture. If the attribute is missing or holds another format, the module's first
    ''' use throws.
    ''' </summary>
    Public BuildDate As DateTime = DateTime.Parse(CType(System.Attribute.GetCustomAttribute( _
        System.Reflection.Assembly.GetExecutingAssembly, _
        GetType(System.Reflection.AssemblyInformationalVersionAttribute)), _
        System.Reflection.AssemblyInformationalVersionAttribute).InformationalVersion, _
        System.Globalization.CultureInfo.InvariantCulture)

End Module
