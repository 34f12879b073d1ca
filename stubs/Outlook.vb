' Stand-in for Microsoft.Office.Interop.Outlook, the object model that Outlook hands to the add-in.
' It is built from a folder on disk: the folder is the store's root folder, each directory a folder,
' each .eml file a mail item (IPM.Note) and each .vcf file a contact item (IPM.Contact). The host
' sets the explorer's CurrentFolder and Selection.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Public Class _Application
        Private ReadOnly mapi As [NameSpace]
        Private ReadOnly explorer As New Explorer

        Public Sub New(storeFolder As String)
            mapi = New [NameSpace](New Folder(storeFolder))
        End Sub

        ''' <summary>
        ''' Ignores its argument and returns the one namespace; real Outlook supports only "MAPI".
        ''' </summary>
        Public Function GetNamespace(type As String) As [NameSpace]
            Return mapi
        End Function

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return mapi
            End Get
        End Property

        Public Function ActiveExplorer() As Explorer
            Return explorer
        End Function

        ''' <summary>
        ''' Fixed in this stub, whereas real Outlook reports its installed build.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0.0.0"
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property DefaultStore As Store
        Public ReadOnly Property Stores As Stores

        Public Sub New(root As Folder)
            DefaultStore = New Store(root)
            Stores = New Stores(DefaultStore)
        End Sub

        ''' <summary>
        ''' Returns the namespace itself, whereas in Outlook this is the session's MAPI IUnknown COM
        ''' object.
        ''' </summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                Return Me
            End Get
        End Property
    End Class

    Public Class Store
        Private ReadOnly root As Folder

        Public Sub New(rootFolder As Folder)
            root = rootFolder
        End Sub

        Public Function GetRootFolder() As MAPIFolder
            Return root
        End Function
    End Class

    Public Class Stores
        Inherits OutlookCollection(Of Store)

        Public Sub New(store As Store)
            MyBase.New({store})
        End Sub
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property FolderPath As String
        Public ReadOnly Property WebViewOn As Boolean = False

        Public Sub New(directory As String)
            FolderPath = directory
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FolderPath)
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(Directory.GetDirectories(FolderPath).OrderBy(Function(d) d).Select(Function(d) New Folder(d)))
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return New Items(Directory.GetFiles(FolderPath).OrderBy(Function(f) f).
                                 Where(Function(f) OutlookItem.ClassOfFile(f) IsNot Nothing).
                                 Select(Function(f) New OutlookItem(f)))
            End Get
        End Property
    End Class

    Public Class Folder
        Inherits MAPIFolder

        Public Sub New(directory As String)
            MyBase.New(directory)
        End Sub
    End Class

    ''' <summary>What Outlook's collections share: Count, Item(i) from 1, and For Each.</summary>
    Public Class OutlookCollection(Of T)
        Implements IEnumerable
        Protected ReadOnly list As List(Of T)

        Public Sub New(items As IEnumerable(Of T))
            list = items.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return list.Count
            End Get
        End Property

        Public Function Item(index As Object) As T
            Return list(CInt(index) - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class Folders
        Inherits OutlookCollection(Of Folder)

        Public Sub New(folders As IEnumerable(Of Folder))
            MyBase.New(folders)
        End Sub
    End Class

    ''' <summary>A file of a folder: a mail item for a .eml file, a contact item for a .vcf file.</summary>
    Public Class OutlookItem
        Public ReadOnly Property FilePath As String
        Public ReadOnly Property MessageClass As String

        Public Sub New(file As String)
            FilePath = file
            MessageClass = ClassOfFile(file)
        End Sub

        ''' <summary>The file's name, which the host lists.</summary>
        Public ReadOnly Property Subject As String
            Get
                ' Gives the file name, not the Subject header that an Outlook mail item returns.
                Return Path.GetFileNameWithoutExtension(FilePath)
            End Get
        End Property

        Friend Shared Function ClassOfFile(file As String) As String
            Select Case Path.GetExtension(file).ToLowerInvariant()
                Case ".eml"
                    Return "IPM.Note"
                Case ".vcf"
                    Return "IPM.Contact"
            End Select
            Return Nothing
        End Function
    End Class

    Public Class Items
        Inherits OutlookCollection(Of OutlookItem)

        Public Sub New(items As IEnumerable(Of OutlookItem))
            MyBase.New(items)
        End Sub

        ''' <summary>Keeps the items whose MessageClass is one of the quoted values of a
        ''' "[MessageClass] = '...' Or ..." filter.</summary>
        Public Function Restrict(filter As String) As Items
            ' Only [MessageClass] = '...' terms are read and any other condition in the filter is
            ' ignored, whereas Outlook evaluates the whole Jet or DASL filter.
            Dim classes = Regex.Matches(filter, "\[MessageClass\]\s*=\s*'([^']*)'").Cast(Of Match)().Select(Function(m) m.Groups(1).Value)
            Return New Items(list.Where(Function(i) classes.Contains(i.MessageClass, StringComparer.OrdinalIgnoreCase)))
        End Function
    End Class

    Public Class Explorer
        Public Property CurrentFolder As MAPIFolder
        ''' <summary>
        ''' Settable so the host can set it, whereas Outlook's Explorer.Selection is read-only.
        ''' </summary>
        Public Property Selection As Selection
    End Class

    Public Class Selection
        Inherits OutlookCollection(Of Object)

        Public Sub New(items As IEnumerable)
            MyBase.New(items.Cast(Of Object)())
        End Sub
    End Class

End Namespace
