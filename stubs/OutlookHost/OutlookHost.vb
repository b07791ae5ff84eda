' Stands in for Outlook, the host program that loads an Add-in Express add-in. It makes an Outlook
' application whose active explorer has one selected mail carrying the given files as attachments,
' loads the add-in's module by its ProgId, raises the module's events in Office's order, builds the
' ribbon XML from the module's controls and shows the ribbon's buttons and the mail's attachments in
' a window. Closing the window shuts the add-in down.
'   OutlookHost.exe <add-in assembly> [--class <message class>] [--no-selection] [file ...]
Imports Outlook = Microsoft.Office.Interop.Outlook

Namespace OutlookHost

    Public Module Program
        <STAThread> Public Sub Main(args As String())
            If args.Length = 0 Then
                Console.Error.WriteLine("OutlookHost.exe <add-in assembly> [--class <message class>] [--no-selection] [file ...]")
                Environment.Exit(2)
            End If
            Application.EnableVisualStyles()
            Dim files As New List(Of String), messageClass As String = "IPM.Note", noSelection As Boolean = False
            For i As Integer = 1 To args.Length - 1
                Select Case args(i)
                    Case "--class"
                        i += 1
                        messageClass = args(i)
                    Case "--no-selection"
                        noSelection = True
                    Case Else
                        files.Add(args(i))
                End Select
            Next
            Dim objHost As New Host(args(0), files, messageClass, noSelection)
            Console.WriteLine(objHost.RibbonXml)
            Application.Run(objHost)
        End Sub
    End Module

    Public Class Host
        Inherits Form
        Implements IRibbonUI

        Private Shared ReadOnly ns As XNamespace = "http://schemas.microsoft.com/office/2009/07/customui"

        Public ReadOnly Property Explorer As New Outlook.Explorer
        Public ReadOnly Property Mail As Outlook.MailItem
        Public ReadOnly Property AddinModule As ADXAddinModule
        ''' <summary>The ribbon XML as the add-in handed it back from OnRibbonBeforeLoad.</summary>
        Public ReadOnly Property RibbonXml As String

        Private ReadOnly m_ribbon As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly m_contextMenu As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        Private ReadOnly m_attachments As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "FileName"}

        Public Sub New(addinPath As String, files As IEnumerable(Of String), messageClass As String, noSelection As Boolean)
            Text = "Outlook"
            ClientSize = New Drawing.Size(640, 320)
            Controls.AddRange(New Control() {m_attachments, m_ribbon, m_contextMenu})
            ' The add-in's background worker reports back to this thread.
            If Threading.SynchronizationContext.Current Is Nothing Then
                Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            End If

            Mail = New Outlook.MailItem With {.MessageClass = messageClass}
            For Each strFile In files
                Mail.Attachments.Add(strFile)
            Next
            Explorer.Selection = If(noSelection, New Outlook.Selection(), New Outlook.Selection(Mail))
            ShowAttachments()

            ' Outlook makes the add-in's class by its ProgId; what the add-in references is found
            ' beside it.
            Dim strAddinDir As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(addinPath))
            AddHandler AppDomain.CurrentDomain.AssemblyResolve,
                Function(sender, args)
                    Dim strPath As String = IO.Path.Combine(strAddinDir, New Reflection.AssemblyName(args.Name).Name & ".dll")
                    Return If(IO.File.Exists(strPath), Reflection.Assembly.LoadFrom(strPath), Nothing)
                End Function
            Dim addinType As Type = Reflection.Assembly.LoadFrom(addinPath).GetTypes().First(
                Function(t) GetType(ADXAddinModule).IsAssignableFrom(t) AndAlso
                            Attribute.IsDefined(t, GetType(Runtime.InteropServices.ProgIdAttribute)))
            AddinModule = CType(Activator.CreateInstance(addinType), ADXAddinModule)
            AddinModule.HostApplication = New Outlook.Application(Explorer)
            AddinModule.HostBitness = If(Environment.Is64BitProcess, 64, 0)

            AddinModule.RaiseAddinInitialize()
            AddinModule.RaiseOnRibbonBeforeCreate("Microsoft.Outlook.Explorer")
            Dim e As New ADXRibbonBeforeLoadEventArgs(BuildRibbonXml())
            AddinModule.RaiseOnRibbonBeforeLoad(e)
            RibbonXml = e.Xml
            ShowRibbon(XElement.Parse(RibbonXml))
            AddinModule.RaiseOnRibbonLoaded(Me)
            AddinModule.RaiseAddinStartupComplete()
        End Sub

        Private Function Components() As IEnumerable(Of ADXRibbonComponent)
            Return AddinModule.GetContainer().Components.OfType(Of ADXRibbonComponent)()
        End Function

        ''' <summary>The explorer's ribbon: the tabs, shared ones by a qualified id, and the
        ''' explorer's context menus, each control with its caption.</summary>
        Private Function BuildRibbonXml() As String
            Return New XElement(ns + "customUI", New XAttribute(XNamespace.Xmlns + "shared", AddinModule.Namespace),
                New XElement(ns + "ribbon", New XElement(ns + "tabs", Components.OfType(Of ADXRibbonTab).Select(AddressOf ToXml))),
                New XElement(ns + "contextMenus",
                    From m In Components.OfType(Of ADXRibbonContextMenu)()
                    From strName As String In m.ContextMenuNames
                    Where strName.StartsWith("Outlook.Explorer.")
                    Select New XElement(ns + "contextMenu", New XAttribute("idMso", strName.Split("."c).Last()),
                                        m.Controls.Select(AddressOf ToXml)))).ToString()
        End Function

        Private Function ToXml(c As ADXRibbonComponent) As XElement
            ' ADXRibbonSplitButton becomes splitButton, and so on.
            Dim strTag As String = c.GetType().Name.Substring("ADXRibbon".Length)
            Dim x As New XElement(ns + (Char.ToLower(strTag(0)) & strTag.Substring(1)),
                                  New XAttribute(If(c.Shared, "idQ", "id"), If(c.Shared, "shared:", "") & c.Id))
            If Not String.IsNullOrEmpty(c.Caption) Then x.Add(New XAttribute("label", c.Caption))
            If c.Size = ADXRibbonXControlSize.Large Then x.Add(New XAttribute("size", "large"))
            x.Add(c.Controls.Select(AddressOf ToXml))
            Return x
        End Function

        Private Sub ShowRibbon(xml As XElement)
            ' Only elements whose names end in "utton" become plain buttons in two flat rows, so
            ' tabs and groups are not drawn, unlike in Outlook's ribbon.
            For Each el In xml.Descendants().Where(Function(d) d.Name.LocalName.EndsWith("utton"))
                Dim strId As String = CStr(If(el.Attribute("id"), el.Attribute("idQ"))).Split(":"c).Last()
                Dim btn As New Button With {.AutoSize = True, .Tag = Components.OfType(Of ADXRibbonButton).First(Function(b) b.Id = strId)}
                AddHandler btn.Click, AddressOf RibbonButton_Click
                AddHandler CType(btn.Tag, ADXRibbonComponent).Invalidated, Sub() InvalidateRibbon()
                If el.Ancestors(ns + "contextMenu").Any() Then
                    m_contextMenu.Controls.Add(btn)
                Else
                    m_ribbon.Controls.Add(btn)
                End If
            Next
            ReadCaptions()
        End Sub

        ''' <summary>Like Office, reads the captions again once the add-in's code has returned.</summary>
        Public Sub InvalidateRibbon() Implements IRibbonUI.Invalidate
            If IsHandleCreated Then
                BeginInvoke(New MethodInvoker(AddressOf ReadCaptions))
            Else
                ReadCaptions()
            End If
        End Sub

        Private Sub ReadCaptions()
            For Each btn As Button In m_ribbon.Controls.Cast(Of Control).Concat(m_contextMenu.Controls.Cast(Of Control))
                btn.Text = CType(btn.Tag, ADXRibbonComponent).Caption
            Next
        End Sub

        Private Sub ShowAttachments()
            m_attachments.Items.Clear()
            For Each att As Outlook.Attachment In Mail.Attachments
                m_attachments.Items.Add(att)
            Next
        End Sub

        ''' <summary>Raises the control's OnClick with its context: the explorer on the ribbon, the
        ''' chosen attachment in the attachment context menu.</summary>
        Public Sub Click(btn As ADXRibbonButton, context As Object)
            btn.RaiseOnClick(New RibbonControl With {.Id = btn.Id, .Context = context}, False)
            ShowAttachments()
        End Sub

        Private Sub RibbonButton_Click(sender As Object, e As EventArgs)
            Dim btn As Button = CType(sender, Button)
            If btn.Parent Is m_ribbon Then
                Click(CType(btn.Tag, ADXRibbonButton), Explorer)
            ElseIf m_attachments.SelectedItem IsNot Nothing Then
                Click(CType(btn.Tag, ADXRibbonButton), New Outlook.AttachmentSelection(CType(m_attachments.SelectedItem, Outlook.Attachment)))
            End If
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            If AddinModule.OutlookShutdownBehavior = 1 Then
                For Each objEvents In AddinModule.GetContainer().Components.OfType(Of ADXOutlookAppEvents)()
                    objEvents.RaiseQuit()
                Next
            End If
            AddinModule.RaiseAddinBeginShutdown()
            MyBase.OnFormClosed(e)
        End Sub
    End Class

End Namespace
