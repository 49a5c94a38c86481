Imports System.IO
Imports System.Xml.Linq

Namespace Global.StrikeRisk.Infrastructure.Services

    ''' <summary>
    ''' Keeps the recent-file list in an XML file under the user's application data. The list is read
    ''' when the service is created and written each time an item is added.
    ''' </summary>
    Public Class MRUService
        Implements IMRUService

        Public Const MaximumItems As Integer = 10

        Public Shared Property FilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "StrikeRisk", "RecentFiles.xml")

        Private ReadOnly _MRUList As New List(Of String)

        Public Event MRUListChanged() Implements IMRUService.MRUListChanged

        Public Sub New()
            If File.Exists(FilePath) Then
                _MRUList.AddRange(XDocument.Load(FilePath).Root.Elements("File").Select(Function(e) e.Value))
            End If
        End Sub

        Public ReadOnly Property MRUList As IEnumerable(Of String) Implements IMRUService.MRUList
            Get
                Return _MRUList.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Puts Path at the top, dropping an earlier entry for the same file and the oldest beyond MaximumItems.
        ''' </summary>
        Public Sub AddMRUItem(ByVal Path As String) Implements IMRUService.AddMRUItem
            _MRUList.RemoveAll(Function(item) String.Equals(item, Path, StringComparison.OrdinalIgnoreCase))
            _MRUList.Insert(0, Path)
            If _MRUList.Count > MaximumItems Then _MRUList.RemoveRange(MaximumItems, _MRUList.Count - MaximumItems)
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(FilePath))
            Call New XDocument(New XElement("RecentFiles", _MRUList.Select(Function(item) New XElement("File", item)))).Save(FilePath)
            RaiseEvent MRUListChanged()
        End Sub

    End Class

End Namespace
