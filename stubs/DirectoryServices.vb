' Stand-in for IIS's directory service (System.DirectoryServices with "IIS://localhost/..." paths), which
' can't be reached here: Mono's System.DirectoryServices speaks LDAP only. Compiled into the installer.
' The metabase is the file metabase.txt in the current folder, one "path<Tab>property<Tab>value" line a
' property; an entry is stored by CommitChanges and found by the next run. Only the members MainApp calls.
Imports System.IO

Namespace System.DirectoryServices

    Public Class DirectoryEntry
        Implements IDisposable

        Private Const MetabaseFile As String = "metabase.txt"
        Private ReadOnly entryPath As String
        Private ReadOnly entryProperties As New PropertyCollection()

        Public Sub New(ByVal path As String)
            entryPath = path
            ' IIS's schema gives AppIsolated (0, 1 or 2) the Integer syntax.
            If path = "IIS://localhost/Schema/AppIsolated" Then entryProperties("Syntax").Value = "Integer"
            For Each fields As String() In ReadMetabase()
                If fields(0) = path Then entryProperties(fields(1)).Value = fields(2)
            Next
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return entryPath.Substring(entryPath.LastIndexOf("/"c) + 1)
            End Get
        End Property

        Public ReadOnly Property Properties() As PropertyCollection
            Get
                Return entryProperties
            End Get
        End Property

        Public ReadOnly Property Children() As DirectoryEntries
            Get
                Return New DirectoryEntries(entryPath)
            End Get
        End Property

        ' IIS runs the method on the stored entry; here its argument is kept with the entry's properties.
        Public Function Invoke(ByVal methodName As String, ByVal ParamArray args As Object()) As Object
            entryProperties(methodName).Value = args(0)
            Return Nothing
        End Function

        Public Sub CommitChanges()
            Dim lines As New List(Of String)
            For Each fields As String() In ReadMetabase()
                If fields(0) <> entryPath Then lines.Add(String.Join(vbTab, fields))
            Next
            For Each item As KeyValuePair(Of String, PropertyValueCollection) In entryProperties.Values
                lines.Add(entryPath & vbTab & item.Key & vbTab & CStr(item.Value.Value))
            Next
            File.WriteAllLines(MetabaseFile, lines)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Shared Function ReadMetabase() As List(Of String())
            Dim entries As New List(Of String())
            If File.Exists(MetabaseFile) Then
                For Each metabaseLine As String In File.ReadAllLines(MetabaseFile)
                    entries.Add(metabaseLine.Split(vbTab(0)))
                Next
            End If
            Return entries
        End Function
    End Class

    Public Class DirectoryEntries
        Implements IEnumerable

        Private ReadOnly parentPath As String

        Friend Sub New(ByVal path As String)
            parentPath = path
        End Sub

        Public Function Add(ByVal name As String, ByVal schemaClassName As String) As DirectoryEntry
            Dim entry As New DirectoryEntry(parentPath & "/" & name)
            entry.Properties("KeyType").Value = schemaClassName
            Return entry
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim entries As New List(Of DirectoryEntry)
            Dim paths As New List(Of String)
            For Each fields As String() In DirectoryEntry.ReadMetabase()
                If fields(0).StartsWith(parentPath & "/") AndAlso fields(0).LastIndexOf("/"c) = parentPath.Length AndAlso Not paths.Contains(fields(0)) Then
                    paths.Add(fields(0))
                    entries.Add(New DirectoryEntry(fields(0)))
                End If
            Next
            Return entries.GetEnumerator()
        End Function
    End Class

    Public Class PropertyCollection
        Friend ReadOnly Values As New Dictionary(Of String, PropertyValueCollection)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                If Not Values.ContainsKey(propertyName) Then Values(propertyName) = New PropertyValueCollection()
                Return Values(propertyName)
            End Get
        End Property
    End Class

    ' Every property MainApp sets holds one value, so index 0 is the property's Value.
    Public Class PropertyValueCollection
        Public Property Value() As Object

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return Value
            End Get
            Set(ByVal newValue As Object)
                Value = newValue
            End Set
        End Property
    End Class

End Namespace
