Option Strict Off
Option Explicit On

''' <summary>
''' The common options of the options page: the language (German/English), the logging switch
''' and the buttons for the log file. It builds its few controls itself.
''' </summary>
Public Class ucCommonOptions
    Inherits UserControl

#Region "Variables"
    ''' <summary>
    ''' Raised after the user's language choice has been stored and the texts switched, with the
    ''' culture name "de-DE" or "en-US".
    ''' </summary>
    Public Event ucCO_LanguageChanged(ByVal strLang As String)

    Friend WithEvents grpLang As New GroupBox
    Friend WithEvents cboLanguage As New ComboBox
    Friend WithEvents grpLog As New GroupBox
    Friend WithEvents cbDoProto As New CheckBox
    Friend WithEvents btnCopyLOG As New Button
    Friend WithEvents btnNotepadLOG As New Button
    Friend WithEvents btnExplorerLOG As New Button
    Friend WithEvents btnDeleteLOG As New Button

    ''' <summary>
    ''' Startup stays True until the constructor has set the controls from the current globals; the
    ''' change handlers return early while it is True.
    ''' </summary>
    Dim Startup As Boolean = True
    Dim m_ArrangeVertically As Boolean = False
    Dim m_HideLanguageSettings As Boolean = False
#End Region

    Public Sub New()
        MyBase.New()

        Me.AutoSize = True
        Me.AutoSizeMode = AutoSizeMode.GrowAndShrink

        grpLang.Name = "grpLang"
        grpLang.Size = New Size(230, 80)
        cboLanguage.Name = "cboLanguage"
        cboLanguage.DropDownStyle = ComboBoxStyle.DropDownList
        ' The item order is the language number: index 0 is German and 1 is English, as CurrLang
        ' uses them.
        cboLanguage.Items.AddRange(New Object() {"Deutsch", "English"})
        cboLanguage.SetBounds(12, 32, 200, 24)
        grpLang.Controls.Add(cboLanguage)

        grpLog.Name = "grpLog"
        ' The group is 125 px high so the second button row, ending at 84 + 26 = 110, fits inside
        ' it.
        grpLog.Size = New Size(230, 125)
        cbDoProto.Name = "cbDoProto"
        cbDoProto.SetBounds(12, 22, 210, 24)
        grpLog.Controls.Add(cbDoProto)
        Dim arrButtons() As Button = {btnCopyLOG, btnNotepadLOG, btnExplorerLOG, btnDeleteLOG}
        For i As Integer = 0 To 3
            ' The buttons form two columns by two rows: i Mod 2 picks the column and i \ 2 the
            ' row, so btnDeleteLOG (i 3) lands at x 117, y 84.
            arrButtons(i).SetBounds(12 + (i Mod 2) * 105, 52 + (i \ 2) * 32, 100, 26)
            grpLog.Controls.Add(arrButtons(i))
        Next
        Me.Controls.Add(grpLang)
        Me.Controls.Add(grpLog)

        ' Startup keeps the change events from saving the values just read.
        cboLanguage.SelectedIndex = IIf(CurrLang = 1, 1, 0)
        ' Setting Checked here can raise CheckedChanged, and Startup stops the handler from
        ' writing the value back.
        cbDoProto.Checked = DoProto
        ' From here on, user changes are saved.
        Startup = False

        SetTexts()
        ' Arrange reads grpLang's fixed size, so the groups are placed right away.
        Arrange()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Stacks the language and log groups instead of placing them side by side.
    ''' </summary>
    Public Property ArrangeVertically As Boolean
        Get
            Return m_ArrangeVertically
        End Get
        Set(value As Boolean)
            m_ArrangeVertically = value
            ' Each property set re-places the groups at once.
            Arrange()
        End Set
    End Property

    Public Property HideLanguageSettings As Boolean
        Get
            Return m_HideLanguageSettings
        End Get
        Set(value As Boolean)
            m_HideLanguageSettings = value
            Arrange()
        End Set
    End Property

#End Region

#Region "Userdefined Functions"

    Private Sub Arrange()
        grpLang.Visible = Not m_HideLanguageSettings
        If m_HideLanguageSettings Then
            ' With the language group hidden, the log group takes its place at the origin.
            grpLog.Location = New Point(0, 0)
        ElseIf m_ArrangeVertically Then
            ' With grpLang at 0,0 and 230 × 80, stacking puts the log group at 0,88; side by side
            ' it goes to 238,0.
            grpLog.Location = New Point(0, grpLang.Bottom + 8)
        Else
            grpLog.Location = New Point(grpLang.Right + 8, 0)
        End If
    End Sub

    Private Sub SetTexts()
        grpLang.Text = IIf(CurrLang = 0, "Sprache", "Language")
        grpLog.Text = IIf(CurrLang = 0, "Protokoll", "Log")
        cbDoProto.Text = IIf(CurrLang = 0, "Protokoll schreiben", "Write log")
        btnCopyLOG.Text = IIf(CurrLang = 0, "Kopieren", "Copy")
        btnNotepadLOG.Text = IIf(CurrLang = 0, "Anzeigen", "Show")
        btnExplorerLOG.Text = IIf(CurrLang = 0, "Ordner", "Folder")
        btnDeleteLOG.Text = IIf(CurrLang = 0, "Löschen", "Delete")
    End Sub

#End Region

#Region "Control Events"

    Private Sub cboLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLanguage.SelectedIndexChanged
        On Error Resume Next
        ' The handler also returns while the list has no selection (index -1).
        If Startup Or cboLanguage.SelectedIndex < 0 Then Exit Sub

        CurrLang = cboLanguage.SelectedIndex
        LangCode = IIf(CurrLang = 0, "de-DE", "en-US")
        ' Both keys go to the same settings section; under On Error Resume Next a failed write is
        ' passed over and the rest still runs.
        SaveSetting("DranoNia", "OlAttachmScanner", "LangCode", LangCode)
        SaveSetting("DranoNia", "OlAttachmScanner", "CurrLang", CStr(CurrLang))
        ' GetTitleText runs first so the global titles already match the new language; SetTexts
        ' then relabels this control, and the event leaves the rest of the page to its listener.
        GetTitleText()
        SetTexts()

        RaiseEvent ucCO_LanguageChanged(LangCode)
    End Sub

    Private Sub cbDoProto_CheckedChanged(sender As Object, e As EventArgs) Handles cbDoProto.CheckedChanged
        On Error Resume Next
        If Startup Then Exit Sub

        DoProto = cbDoProto.Checked
        ' The switch is stored as "1" or "0".
        SaveSetting("DranoNia", "OlAttachmScanner", "DoProto", IIf(DoProto, "1", "0"))
    End Sub

    Private Sub btnCopyLOG_Click(sender As Object, e As EventArgs) Handles btnCopyLOG.Click
        CopyLOG()
    End Sub

    Private Sub btnNotepadLOG_Click(sender As Object, e As EventArgs) Handles btnNotepadLOG.Click
        NotepadLOG()
    End Sub

    Private Sub btnExplorerLOG_Click(sender As Object, e As EventArgs) Handles btnExplorerLOG.Click
        ExplorerLOG()
    End Sub

    Private Sub btnDeleteLOG_Click(sender As Object, e As EventArgs) Handles btnDeleteLOG.Click
        DeleteLOG(False)
    End Sub

#End Region

End Class
