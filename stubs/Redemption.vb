' Stand-in for Redemption, the library through which the add-in reads and writes Outlook items, and
' for its loader class RedemptionLoader, which the add-in keeps in its own namespace
' UMA_Plugin.Redemption. It works on the Outlook stand-in's store folder: a mail is its .eml file,
' which already holds the mail's RFC 822 text.
Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports MimeKit

Namespace Redemption

    Public Enum rdoSaveAsType
        olRFC822_Redemption = 1024
    End Enum

    Public Class RDOSession
        Public Property MAPIOBJECT As Object

        ''' <summary>An RDOFolder for an Outlook folder, an RDOMail for an Outlook item.</summary>
        Public Function GetRDOObjectFromOutlookObject(outlookObject As Object, Optional flags As Object = Nothing) As Object
            If TypeOf outlookObject Is MAPIFolder Then
                Return New RDOFolder(CType(outlookObject, MAPIFolder).FolderPath)
            End If
            Return New RDOMail(CType(outlookObject, OutlookItem).FilePath)
        End Function
    End Class

    Public Class RDOFolder
        Private ReadOnly folderPath As String

        Public Sub New(directory As String)
            folderPath = directory
        End Sub

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(folderPath)
            End Get
        End Property
    End Class

    Public Class RDOItems
        Private ReadOnly folderPath As String
        Private ReadOnly files As List(Of String)

        Public Sub New(directory As String)
            folderPath = directory
            files = New Folder(directory).Items.Cast(Of OutlookItem)().Select(Function(i) i.FilePath).ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return files.Count
            End Get
        End Property

        Public Function Item(index As Object) As RDOMail
            Return New RDOMail(files(CInt(index) - 1))
        End Function

        ''' <summary>A new mail of this folder; Save writes it as a .eml file.</summary>
        Public Function Add(Optional type As Object = Nothing) As RDOMail
            Return New RDOMail(Path.Combine(folderPath, Guid.NewGuid().ToString("N") & ".eml"))
        End Function
    End Class

    Public Class RDOMail
        Private ReadOnly filePath As String
        Private content As Byte()

        Public Sub New(file As String)
            filePath = file
        End Sub

        Public ReadOnly Property MessageClass As String
            Get
                Return New OutlookItem(filePath).MessageClass
            End Get
        End Property

        Private Function Message() As MimeMessage
            Return MimeMessage.Load(filePath)
        End Function

        Public ReadOnly Property Subject As String
            Get
                Return Message().Subject
            End Get
        End Property

        ''' <summary>Nothing for a mail without a sender, such as a draft.</summary>
        Public ReadOnly Property Sender As RDOAddressEntry
            Get
                Dim from = Message().From.Mailboxes.FirstOrDefault()
                Return If(from Is Nothing, Nothing, New RDOAddressEntry With {.SMTPAddress = from.Address})
            End Get
        End Property

        Public Sub SaveAs(path As String, Optional type As Object = Nothing)
            File.Copy(filePath, path, True)
        End Sub

        Public Sub Import(path As String, Optional type As Object = Nothing)
            content = File.ReadAllBytes(path)
        End Sub

        Public Sub Save()
            If content IsNot Nothing Then File.WriteAllBytes(filePath, content)
        End Sub
    End Class

    Public Class RDOAddressEntry
        Public Property SMTPAddress As String
    End Class

End Namespace

Namespace UMA_Plugin.Redemption

    Public NotInheritable Class RedemptionLoader
        Public Shared Function new_RDOSession() As Global.Redemption.RDOSession
            Return New Global.Redemption.RDOSession()
        End Function
    End Class

End Namespace
