' Stand-in for the AccessDataSource control: Mono's builds an OleDb connection, which Mono leaves
' unimplemented. Mapped over <asp:AccessDataSource> by the site's web.config, it runs the same
' SelectCommand on the DataFile through SQLite (Mono.Data.Sqlite).
Public Class SqliteAccessDataSource
    Inherits AccessDataSource

    Protected Overrides Function CreateDataSourceView(ByVal viewName As String) As SqlDataSourceView
        Return New SqlDataSourceView(Me, viewName, Context)
    End Function

    Protected Overrides Function GetDbProviderFactory() As DbProviderFactory
        Return Mono.Data.Sqlite.SqliteFactory.Instance
    End Function
End Class
