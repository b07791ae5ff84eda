' Stands in for Add-in Express for Office (namespace AddinExpress.MSO): the add-in module base
' class, the ribbon components and the Outlook application events the add-in uses. Office's part
' (making the module, raising its events, building the ribbon XML) is the host program's; it
' raises the events through the public Raise... methods, since VB raises events only inside
' their class.
Namespace AddinExpress.MSO

    <Flags> Public Enum ADXRibbons
        msrOutlookMailRead = 1
        msrOutlookMailCompose = 2
        msrOutlookExplorer = 16777216
    End Enum

    Public Enum ADXOfficeHostApp
        ohaOutlook = 4
    End Enum

    Public Enum ADXRibbonXControlSize
        Regular = 0
        Large = 1
    End Enum

    Public Interface IRibbonUI
        Sub Invalidate()
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Context As Object
    End Interface

    ''' <summary>The control a host hands to OnClick: its id and the context it was clicked in.</summary>
    Public Class RibbonControl
        Implements IRibbonControl
        Public Property Id As String Implements IRibbonControl.Id
        Public Property Context As Object Implements IRibbonControl.Context
    End Class

    Public Class ADXRibbonBeforeLoadEventArgs
        Inherits EventArgs
        Public Property Xml As String
        Public Sub New(xml As String)
            Me.Xml = xml
        End Sub
    End Class

    Public Class ADXAddinModule
        Inherits Component

        Private Shared s_current As ADXAddinModule
        Private m_components As IContainer

        Public Event AddinInitialize(sender As Object, e As EventArgs)
        Public Event AddinStartupComplete(sender As Object, e As EventArgs)
        Public Event AddinBeginShutdown(sender As Object, e As EventArgs)
        Public Event OnRibbonBeforeCreate(sender As Object, ribbonId As String)
        Public Event OnRibbonBeforeLoad(sender As Object, e As ADXRibbonBeforeLoadEventArgs)
        Public Event OnRibbonLoaded(sender As Object, ribbon As IRibbonUI)

        Public Sub New()
            s_current = Me
        End Sub

        Public Shared ReadOnly Property CurrentInstance As ADXAddinModule
            Get
                Return s_current
            End Get
        End Property

        Public Property HostApplication As Object
        Public Property HostBitness As Integer
        Public Property OutlookShutdownBehavior As Integer
        Public Property [Namespace] As String
        Public Property SupportedApps As ADXOfficeHostApp

        Public Overridable Function GetContainer() As IContainer
            If m_components Is Nothing Then m_components = New Container
            Return m_components
        End Function

        ''' <summary>Removes the module's command bar controls; there are none without Office.</summary>
        Public Overridable Sub UninstallControls()
        End Sub

        ' COM registration can't exist here: the add-in's Outlook key is written and removed.
        Private Shared Function AddinKey(t As Type) As String
            Dim progId = CType(Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
            Return "Software\Microsoft\Office\Outlook\Addins\" & If(progId Is Nothing, t.FullName, progId.Value)
        End Function

        Public Shared Sub ADXRegister(t As Type)
            Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AddinKey(t))
                key.SetValue("Type", t.FullName)
                ' LoadBehavior 3 is the value Office reads as an add-in that loads when the host
                ' starts.
                key.SetValue("LoadBehavior", 3)
            End Using
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(AddinKey(t), False)
        End Sub

        Public Sub RaiseAddinInitialize()
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
        End Sub
        Public Sub RaiseAddinStartupComplete()
            RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
        End Sub
        Public Sub RaiseAddinBeginShutdown()
            RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty)
        End Sub
        Public Sub RaiseOnRibbonBeforeCreate(ribbonId As String)
            RaiseEvent OnRibbonBeforeCreate(Me, ribbonId)
        End Sub
        Public Sub RaiseOnRibbonBeforeLoad(e As ADXRibbonBeforeLoadEventArgs)
            RaiseEvent OnRibbonBeforeLoad(Me, e)
        End Sub
        Public Sub RaiseOnRibbonLoaded(ribbon As IRibbonUI)
            RaiseEvent OnRibbonLoaded(Me, ribbon)
        End Sub
    End Class

    ''' <summary>What every ribbon component shares: the properties the designer code sets and its child controls.</summary>
    Public Class ADXRibbonComponent
        Inherits Component

        Public Event Invalidated As EventHandler

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Caption As String
        Public Property Id As String
        Public Property Glyph As Object
        Public Property ImageTransparentColor As Drawing.Color
        Public Property Ribbons As ADXRibbons
        Public Property [Shared] As Boolean
        Public Property Size As ADXRibbonXControlSize
        Public ReadOnly Property Controls As New Collections.ObjectModel.Collection(Of ADXRibbonComponent)

        ''' <summary>Asks the host to read the component's properties again.</summary>
        Public Sub Invalidate()
            RaiseEvent Invalidated(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ADXRibbonTab
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonMenu
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonSeparator
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonMenuSeparator
        Inherits ADXRibbonComponent
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonContextMenu
        Inherits ADXRibbonComponent
        Public ReadOnly Property ContextMenuNames As New Collections.Specialized.StringCollection
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonButton
        Inherits ADXRibbonComponent

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Sub RaiseOnClick(control As IRibbonControl, pressed As Boolean)
            RaiseEvent OnClick(Me, control, pressed)
        End Sub
    End Class

    ''' <summary>A button with a menu: clicking its face raises OnClick as a button does.</summary>
    Public Class ADXRibbonSplitButton
        Inherits ADXRibbonButton
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXOutlookAppEvents
        Inherits Component

        Public Event Quit(sender As Object, e As EventArgs)

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub RaiseQuit()
            RaiseEvent Quit(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
