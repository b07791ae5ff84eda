Option Strict Off
Option Explicit On

Public Module modMsgBoxExInpBoxEx

    ''' <summary>
    ''' The icons of a message box, valued as MsgBoxStyle's.
    ''' </summary>
    Public Enum eIcons
        ''' <summary>
        ''' Value 0 matches no Case in MsgBoxEx, so the picture stays hidden and, with WithSound,
        ''' the Asterisk sound plays.
        ''' </summary>
        vbNoIcon = 0
        vbCritical = 16
        ''' <summary>
        ''' vbStop shares 16 with vbCritical, so both draw the Hand icon and play the Hand sound.
        ''' </summary>
        vbStop = 16
        vbQuestion = 32
        vbExclamation = 48
        vbInformation = 64
    End Enum


    ''' <summary>
    ''' A message box with the given button texts. Returns the 1-based number of the button
    ''' pressed, CancelButton when the box is closed otherwise, and DefaultButton when
    ''' TimeoutSecs (0 = none) run out. XPos/YPos -1 centre the box.
    ''' </summary>
    Public Function MsgBoxEx(Prompt As String, Buttons As Object(), IconType As eIcons, _
                             Optional DefaultButton As Integer = 1, Optional CancelButton As Integer = 0, _
                             Optional TopMost As Boolean = False, Optional Title As String = "", _
                             Optional Heading As String = "", Optional Footer As String = "", _
                             Optional XPos As Integer = -1, Optional YPos As Integer = -1, _
                             Optional TimeoutSecs As Integer = 0, Optional Owner As IWin32Window = Nothing, _
                             Optional WithSound As Boolean = False, Optional InTaskbar As Boolean = False, _
                             Optional RightAligned As Boolean = False) As Integer
        ' intAnsw starts as CancelButton, so closing the window, or a failure before or during the
        ' dialog, returns that number; with the default 0 the caller gets 0.
        Dim intAnsw As Integer = CancelButton
        Dim frm As New Form
        Dim tmr As New Timer
        Dim pic As New PictureBox
        Dim lbl As New Label
        Dim pnl As New FlowLayoutPanel

        Try
            ' An empty title takes the program's title in the current language.
            If Title = "" Then
                GetTitleText()
                Title = txtTitel
            End If
            ' Heading and footer are each joined with a blank line: Heading "Note" and Prompt
            ' "Text" give "Note", an empty line, then "Text".
            If Heading <> "" Then Prompt = Heading & vbCrLf & vbCrLf & Prompt
            If Footer <> "" Then Prompt = Prompt & vbCrLf & vbCrLf & Footer

            With frm
                .Text = Title
                .FormBorderStyle = FormBorderStyle.FixedDialog
                .MinimizeBox = False
                .MaximizeBox = False
                .BackColor = Color.White
                .AutoSize = True
                .AutoSizeMode = AutoSizeMode.GrowAndShrink
                .Padding = New Padding(0, 0, 12, 12)
                .TopMost = TopMost
                .ShowInTaskbar = InTaskbar
                If RightAligned Then .RightToLeft = RightToLeft.Yes
                ' The box is placed at XPos/YPos only when both are 0 or more; a single -1 centres
                ' it, on the owner when given, else on the screen.
                If XPos >= 0 And YPos >= 0 Then
                    .StartPosition = FormStartPosition.Manual
                    .Location = New Point(XPos, YPos)
                Else
                    .StartPosition = IIf(Owner Is Nothing, FormStartPosition.CenterScreen, FormStartPosition.CenterParent)
                End If
            End With

            Select Case IconType
                Case eIcons.vbCritical
                    pic.Image = SystemIcons.Hand.ToBitmap()
                Case eIcons.vbQuestion
                    pic.Image = SystemIcons.Question.ToBitmap()
                Case eIcons.vbExclamation
                    pic.Image = SystemIcons.Exclamation.ToBitmap()
                Case eIcons.vbInformation
                    pic.Image = SystemIcons.Information.ToBitmap()
            End Select
            pic.SetBounds(12, 12, 32, 32)
            pic.SizeMode = PictureBoxSizeMode.StretchImage
            ' A box without an icon hides the picture, so the label moves left to x 12 and the
            ' buttons go below the label alone.
            pic.Visible = Not (pic.Image Is Nothing)

            ' The text wraps within 450 px; the label takes the size of the wrapped text, as
            ' AutoSize with a MaximumSize would (under Mono that keeps only the first line).
            lbl.Location = New Point(IIf(pic.Visible, 56, 12), 18)
            lbl.Text = Prompt
            ' A height of 0 sets no limit, so a long prompt gives a taller label rather than a
            ' clipped one.
            lbl.Size = lbl.GetPreferredSize(New Size(450, 0))
            frm.Controls.Add(pic)
            frm.Controls.Add(lbl)

            pnl.AutoSize = True
            pnl.AutoSizeMode = AutoSizeMode.GrowAndShrink
            ' Buttons sit 16 px below whichever ends lower, text or icon; a one-line prompt ending
            ' above y 44 puts them at y 60, under the 32 px icon.
            pnl.Location = New Point(12, Math.Max(lbl.Bottom, pic.Bottom) + 16)
            For i As Integer = 0 To Buttons.Length - 1
                Dim btn As New Button
                btn.Text = CStr(Buttons(i))
                ' The 1-based button number travels in Tag; the click handler reads it back into
                ' intAnsw and closes the form.
                btn.Tag = i + 1
                btn.AutoSize = True
                btn.MinimumSize = New Size(88, 26)
                AddHandler btn.Click, Sub(sender As Object, e As EventArgs)
                                          intAnsw = CInt(CType(sender, Button).Tag)
                                          frm.Close()
                                      End Sub
                pnl.Controls.Add(btn)
                ' A number outside 1 to the button count sets no AcceptButton or CancelButton;
                ' when both numbers are the same, Enter and Escape press that one button.
                If i + 1 = DefaultButton Then frm.AcceptButton = btn
                If i + 1 = CancelButton Then frm.CancelButton = btn
            Next
            frm.Controls.Add(pnl)
            ' The default button gets the focus once the box shows.
            AddHandler frm.Shown, Sub(sender As Object, e As EventArgs)
                                      If Not (frm.AcceptButton Is Nothing) Then CType(frm.AcceptButton, Button).Select()
                                  End Sub

            If TimeoutSecs > 0 Then
                tmr.Interval = TimeoutSecs * 1000
                AddHandler tmr.Tick, Sub(sender As Object, e As EventArgs)
                                         ' The timer is stopped first so it cannot tick a second
                                         ' time while the form closes.
                                         tmr.Stop()
                                         ' A timeout answers DefaultButton, even when that number
                                         ' has no button.
                                         intAnsw = DefaultButton
                                         frm.Close()
                                     End Sub
                tmr.Start()
            End If

            If WithSound Then
                ' The sound follows the icon; vbInformation and vbNoIcon both play Asterisk.
                Select Case IconType
                    Case eIcons.vbCritical
                        Media.SystemSounds.Hand.Play()
                    Case eIcons.vbQuestion
                        Media.SystemSounds.Question.Play()
                    Case eIcons.vbExclamation
                        Media.SystemSounds.Exclamation.Play()
                    Case Else
                        Media.SystemSounds.Asterisk.Play()
                End Select
            End If

            ' This blocks until a button, the timer or closing the window ends the dialog.
            frm.ShowDialog(Owner)
        Catch ex As Exception
            WriteLOG("! MsgBoxEx: " & ex.Message)
        Finally
            ' The Finally runs on success and on failure, so the timer and the form with its
            ' controls are released each time.
            tmr.Dispose()
            frm.Dispose()
        End Try

        Return intAnsw
    End Function


    ''' <summary>
    ''' Yes/no question; True for yes.
    ''' </summary>
    Public Function MsgBoxJN(Prompt As String, IconType As eIcons, Title As String) As Boolean
        ' Yes is button 1 and the default, No is button 2 and the cancel button, so Escape or
        ' closing the window counts as no.
        Return MsgBoxEx(Prompt, New Object() {IIf(CurrLang = 0, "Ja", "Yes"), IIf(CurrLang = 0, "Nein", "No")}, IconType, 1, 2, False, Title) = 1
    End Function


    Public Sub MsgBoxError(Prompt As String, Title As String, Heading As String, TopMost As Boolean)
        ' The single OK button is both default and cancel, so Enter, Escape and closing the window
        ' all return 1.
        MsgBoxEx(Prompt, New Object() {"OK"}, eIcons.vbCritical, 1, 1, TopMost, Title, Heading)
    End Sub


    Public Sub MsgBoxInfo(Prompt As String, Title As String, TimeoutSecs As Integer, Owner As IWin32Window, Heading As String, TopMost As Boolean)
        ' A timeout answers 1, like OK; the empty footer and -1/-1 keep the box centred, on Owner
        ' when given.
        MsgBoxEx(Prompt, New Object() {"OK"}, eIcons.vbInformation, 1, 1, TopMost, Title, Heading, "", -1, -1, TimeoutSecs, Owner)
    End Sub

End Module
