Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Strongly typed access to the texts in AddInResources.resx (German) and AddInResources.en.resx (English),
    '''  looked up for the current UI culture.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class AddInResources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  The cached ResourceManager of this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NorreVia.AddInResources", GetType(AddInResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture for all lookups through this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  German: Suche nach vorhandenem Bericht …
        '''</summary>
        Friend Shared ReadOnly Property ActionCheckReport() As String
            Get
                Return ResourceManager.GetString("ActionCheckReport", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Datei wird zu VirusTotal hochgeladen …
        '''</summary>
        Friend Shared ReadOnly Property ActionUpload() As String
            Get
                Return ResourceManager.GetString("ActionUpload", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Wartet auf Prüfung
        '''</summary>
        Friend Shared ReadOnly Property ActionWaitProcessing() As String
            Get
                Return ResourceManager.GetString("ActionWaitProcessing", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Soll der Anhang {0} wirklich aus dem Element gelöscht werden?
        '''</summary>
        Friend Shared ReadOnly Property AskDeleteAttachment() As String
            Get
                Return ResourceManager.GetString("AskDeleteAttachment", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Anhang löschen
        '''</summary>
        Friend Shared ReadOnly Property btnDeleteAttachment() As String
            Get
                Return ResourceManager.GetString("btnDeleteAttachment", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Fehler beim Zugriff auf den Anhang:{0}
        '''</summary>
        Friend Shared ReadOnly Property ErrAccessingAttachment() As String
            Get
                Return ResourceManager.GetString("ErrAccessingAttachment", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Fehler beim Zugriff auf die E-Mail: {0}
        '''</summary>
        Friend Shared ReadOnly Property ErrAccessingMail() As String
            Get
                Return ResourceManager.GetString("ErrAccessingMail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Der Anhang kann nicht geprüft werden.
        '''</summary>
        Friend Shared ReadOnly Property ErrCantCheck() As String
            Get
                Return ResourceManager.GetString("ErrCantCheck", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Der Anhang konnte nicht gespeichert werden. Möglicherweise hat ein Virenscanner ihn blockiert.
        '''</summary>
        Friend Shared ReadOnly Property ErrCantSaveAttachment() As String
            Get
                Return ResourceManager.GetString("ErrCantSaveAttachment", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Ergebnis kann nicht angezeigt werden
        '''</summary>
        Friend Shared ReadOnly Property ErrCantShowResults() As String
            Get
                Return ResourceManager.GetString("ErrCantShowResults", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Die ausgewählte E-Mail hat keine Anhänge.
        '''</summary>
        Friend Shared ReadOnly Property ErrNoAttachments() As String
            Get
                Return ResourceManager.GetString("ErrNoAttachments", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Das ausgewählte Element ist keine E-Mail.
        '''</summary>
        Friend Shared ReadOnly Property ErrNoMail() As String
            Get
                Return ResourceManager.GetString("ErrNoMail", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: VirusTotal nimmt gerade keine weiteren Anfragen an. Die Prüfung geht in spätestens einer Minute von selbst weiter.
        '''</summary>
        Friend Shared ReadOnly Property HintVTBusy() As String
            Get
                Return ResourceManager.GetString("HintVTBusy", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Bitte warten, {0}wird geprüft …
        '''</summary>
        Friend Shared ReadOnly Property HintWait() As String
            Get
                Return ResourceManager.GetString("HintWait", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Prüfung abgeschlossen. 
        '''</summary>
        Friend Shared ReadOnly Property txtCheckDone() As String
            Get
                Return ResourceManager.GetString("txtCheckDone", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Fertig
        '''</summary>
        Friend Shared ReadOnly Property txtDone() As String
            Get
                Return ResourceManager.GetString("txtDone", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Kein Bericht vorhanden
        '''</summary>
        Friend Shared ReadOnly Property txtNotExisting() As String
            Get
                Return ResourceManager.GetString("txtNotExisting", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Bericht gefunden
        '''</summary>
        Friend Shared ReadOnly Property txtReportFound() As String
            Get
                Return ResourceManager.GetString("txtReportFound", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Klicken Sie auf das Symbol in der Spalte „Bericht“, um einen Bericht zu öffnen.
        '''</summary>
        Friend Shared ReadOnly Property txtResultsClickButton() As String
            Get
                Return ResourceManager.GetString("txtResultsClickButton", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Die Berichte wurden im Browser geöffnet.
        '''</summary>
        Friend Shared ReadOnly Property txtResultsInBrowser() As String
            Get
                Return ResourceManager.GetString("txtResultsInBrowser", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  German: Fehler beim Hochladen
        '''</summary>
        Friend Shared ReadOnly Property txtUploadError() As String
            Get
                Return ResourceManager.GetString("txtUploadError", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
