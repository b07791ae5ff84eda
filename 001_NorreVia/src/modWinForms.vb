Option Strict Off
Option Explicit On

Public Module modWinForms

    ''' <summary>
    ''' Hides a tab page by taking it off the tab control, or shows it again at intIndex.
    ''' </summary>
    Public Sub ShowHideTabPage(objTabCtrl As TabControl, objPage As TabPage, DoShow As Boolean, intIndex As Integer)
        On Error Resume Next

        If DoShow Then
            If Not objTabCtrl.TabPages.Contains(objPage) Then objTabCtrl.TabPages.Insert(Math.Min(intIndex, objTabCtrl.TabPages.Count), objPage)
        Else
            objTabCtrl.TabPages.Remove(objPage)
        End If
    End Sub


    ''' <summary>
    ''' The common look of the dialogs: title text (with WithTitle), icon (when given), centred,
    ''' and TopMost.
    ''' </summary>
    Public Sub SetFormOptics(frm As Form, WithTitle As Boolean, objIcon As Icon, TopMost As Boolean)
        On Error Resume Next

        GetTitleText()
        If WithTitle Then frm.Text = txtTitel
        If objIcon Is Nothing Then
            frm.ShowIcon = False
        Else
            frm.Icon = objIcon
        End If
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.TopMost = TopMost
    End Sub


    ''' <summary>
    ''' Re-reads the texts and tool tips of a form's controls (and a grid's column headers) from
    ''' the resource manager; sizes, places and visibility stay as they are.
    ''' </summary>
    Public Sub SwitchControlsLanguage(objParent As Control, objResources As ComponentModel.ComponentResourceManager, objToolTip As ToolTip)
        Dim strText As String

        For Each ctl As Control In objParent.Controls
            Try
                strText = objResources.GetString(ctl.Name & ".Text")
                If Not (strText Is Nothing) Then ctl.Text = strText
                strText = objResources.GetString(ctl.Name & ".ToolTip")
                If Not (strText Is Nothing Or objToolTip Is Nothing) Then objToolTip.SetToolTip(ctl, strText)
                If TypeOf ctl Is DataGridView Then
                    For Each col As DataGridViewColumn In CType(ctl, DataGridView).Columns
                        strText = objResources.GetString(col.Name & ".HeaderText")
                        If Not (strText Is Nothing) Then col.HeaderText = strText
                    Next
                End If
            Catch ex As Exception
                WriteLOG("! SwitchControlsLanguage: " & ctl.Name & ": " & ex.Message)
            End Try
            SwitchControlsLanguage(ctl, objResources, objToolTip)
        Next
    End Sub


    ''' <summary>
    ''' Re-applies the captions of a ribbon tab or group and of the controls in it.
    ''' </summary>
    Public Sub SwitchRibbonLanguage(objRibbonCtrl As Object, objResources As ComponentModel.ComponentResourceManager)
        Try
            objResources.ApplyResources(objRibbonCtrl, RibbonControlName(objRibbonCtrl))
            If Not (objRibbonCtrl.GetType().GetProperty("Controls") Is Nothing) Then
                For Each objChild As Object In objRibbonCtrl.Controls
                    SwitchRibbonLanguage(objChild, objResources)
                Next
            End If
        Catch ex As Exception
            WriteLOG("! SwitchRibbonLanguage: " & ex.Message)
        End Try
    End Sub


    Public Sub SwitchRibbonContextMenu(objContextMenu As Object, objResources As ComponentModel.ComponentResourceManager)
        SwitchRibbonLanguage(objContextMenu, objResources)
    End Sub


    ''' <summary>
    ''' The resource key of a ribbon control is the name of the add-in module's field holding
    ''' it (WithEvents fields carry a leading "_"), else its Id.
    ''' </summary>
    Private Function RibbonControlName(objRibbonCtrl As Object) As String
        Dim objModule As Object = AddinExpress.MSO.ADXAddinModule.CurrentInstance

        If Not (objModule Is Nothing) Then
            For Each fi As Reflection.FieldInfo In objModule.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                If fi.GetValue(objModule) Is objRibbonCtrl Then Return fi.Name.TrimStart("_"c)
            Next
        End If
        Return objRibbonCtrl.Id
    End Function


    Public Function ScaleImage(objImage As Image, intWidth As Integer, intHeight As Integer) As Image
        Dim bmp As New Bitmap(intWidth, intHeight)

        Using g As Graphics = Graphics.FromImage(bmp)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(objImage, 0, 0, intWidth, intHeight)
        End Using
        Return bmp
    End Function

End Module
