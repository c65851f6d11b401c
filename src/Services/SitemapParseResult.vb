' Holds two URL lists, each starting empty for callers to fill.
Namespace Services
Public NotInheritable Class SitemapParseResult
    ''' <summary>
    ''' Only the list reference is read-only; entries can still change.
    ''' </summary>
    Public ReadOnly Property PageUrls As New List(Of String)()
    Public ReadOnly Property ChildSitemapUrls As New List(Of String)()
End Class
End Namespace
