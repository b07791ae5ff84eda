' Stands in for Outlook's object model (Microsoft.Office.Interop.Outlook): the application and its
' active explorer, the selection, a mail item and its attachments. An attachment is made from a
' file and keeps that file's bytes, as a real attachment holds its own copy.
Namespace Microsoft.Office.Interop.Outlook

    Public Interface _Application
        Function ActiveExplorer() As Explorer
    End Interface

    Public Class Application
        Implements _Application

        Private ReadOnly m_explorer As Explorer

        Public Sub New(explorer As Explorer)
            m_explorer = explorer
        End Sub

        Public Function ActiveExplorer() As Explorer Implements _Application.ActiveExplorer
            Return m_explorer
        End Function
    End Class

    Public Class Explorer
        ''' <summary>Nothing stands for an explorer without a selection.</summary>
        Public Property Selection As Selection
    End Class

    Public Class Selection
        Private ReadOnly m_items As Object()

        Public Sub New(ParamArray items As Object())
            m_items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Length
            End Get
        End Property

        ''' <summary>1-based, as in Outlook.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Object
            Get
                Return m_items(index - 1)
            End Get
        End Property
    End Class

    Public Class MailItem
        Public Property MessageClass As String = "IPM.Note"
        Public ReadOnly Property Attachments As Attachments

        Public Sub New()
            Attachments = New Attachments
        End Sub
    End Class

    Public Class Attachments
        Implements IEnumerable

        Private ReadOnly m_items As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property

        ''' <summary>Attaches a copy of the file at filePath under the file's name.</summary>
        Public Function Add(filePath As String) As Attachment
            Dim att As New Attachment(Me, Path.GetFileName(filePath), File.ReadAllBytes(filePath))
            m_items.Add(att)
            Return att
        End Function

        Friend Sub Remove(att As Attachment)
            m_items.Remove(att)
        End Sub

        Friend Function IndexOf(att As Attachment) As Integer
            Return m_items.IndexOf(att)
        End Function

        ' A snapshot, so an attachment may be deleted while the mail's attachments are walked.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly m_parent As Attachments
        Private ReadOnly m_bytes As Byte()

        Friend Sub New(parent As Attachments, fileName As String, bytes As Byte())
            m_parent = parent
            Me.FileName = fileName
            m_bytes = bytes
        End Sub

        Public Property FileName As String

        ''' <summary>1-based position among the item's attachments, as in Outlook.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return m_parent.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub SaveAsFile(path As String)
            File.WriteAllBytes(path, m_bytes)
        End Sub

        Public Sub Delete()
            m_parent.Remove(Me)
        End Sub
    End Class

    Public Class AttachmentSelection
        Private ReadOnly m_items As Attachment()

        Public Sub New(ParamArray attachments As Attachment())
            m_items = attachments
        End Sub

        ''' <summary>1-based, as in Outlook.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Attachment
            Get
                Return m_items(index - 1)
            End Get
        End Property
    End Class

End Namespace
