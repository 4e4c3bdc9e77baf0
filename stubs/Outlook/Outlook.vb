' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), for running WindowsApplication6
' where Outlook does not run. Only the members that Form1 calls. A store is an mbox file, parsed by
' MimeKit; a folder's subfolders are the mbox files in the folder named like its file plus ".sbd".
Imports System.IO
Imports MimeKit

Namespace Microsoft.Office.Interop.Outlook

    Public Class Application
        ' One profile for the whole process, as Outlook keeps one: a store stays attached once added.
        Private Shared ReadOnly Profile As New [NameSpace]()

        Public Function GetNamespace(type As String) As [NameSpace]
            Return Profile
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property Stores As New Stores()

        ''' <summary>Reads the file as an mbox mailbox and adds it as the last store, unless it is already attached.</summary>
        Public Sub AddStore(store As Object)
            Dim path = CStr(store)
            If Not Stores.Any(Function(attached) String.Equals(attached.FilePath, path, StringComparison.OrdinalIgnoreCase)) Then
                Stores.Add(New Store(path))
            End If
        End Sub
    End Class

    Public Class Stores
        Inherits List(Of Store)
    End Class

    Public Class Store
        Private ReadOnly root As MAPIFolder

        Public Sub New(path As String)
            root = New MAPIFolder(path)
            FilePath = path
        End Sub

        Public ReadOnly Property FilePath As String

        Public Function GetRootFolder() As MAPIFolder
            Return root
        End Function
    End Class

    Public Class Folders
        Inherits List(Of MAPIFolder)
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Items As New Items()
        Public ReadOnly Property Folders As New Folders()

        ''' <summary>Reads the file and, once, its subfolders. Throws FormatException when one is not an mbox mailbox.</summary>
        Public Sub New(path As String)
            Using stream = File.OpenRead(path)
                Dim parser As New MimeParser(stream, MimeFormat.Mbox)
                Do Until parser.IsEndOfStream
                    Items.Add(New MailItem(parser.ParseMessage()))
                Loop
            End Using
            Dim subFolderPath = path & ".sbd"
            If Directory.Exists(subFolderPath) Then
                For Each subFile In Directory.GetFiles(subFolderPath).OrderBy(Function(name) name, StringComparer.Ordinal)
                    Folders.Add(New MAPIFolder(subFile))
                Next
            End If
        End Sub
    End Class

    Public Class Items
        Inherits List(Of Object)
    End Class

    Public Class MailItem
        Private ReadOnly message As MimeMessage

        Public Sub New(message As MimeMessage)
            Me.message = message
            Attachments = New Attachments()
            For Each part In message.Attachments.OfType(Of MimePart)()
                Attachments.Add(New Attachment(part))
            Next
        End Sub

        Public ReadOnly Property Subject As String
            Get
                Return message.Subject
            End Get
        End Property

        Public ReadOnly Property Body As String
            Get
                Return message.TextBody
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
    End Class

    Public Class Attachments
        Inherits List(Of Attachment)
    End Class

    Public Class Attachment
        Private ReadOnly part As MimePart

        Public Sub New(part As MimePart)
            Me.part = part
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return part.FileName
            End Get
        End Property

        ''' <summary>Writes the attachment's decoded content to the file.</summary>
        Public Sub SaveAsFile(path As String)
            Using stream = File.Create(path)
                part.Content.DecodeTo(stream)
            End Using
        End Sub
    End Class
End Namespace
