Imports Microsoft.EntityFrameworkCore
Imports Microsoft.EntityFrameworkCore.Query

Namespace Core.Infrastructure
    ''' <summary>
    ''' The SQLite database, such as "Data Source=currencies.db"; its schema is created when the context is made.
    ''' </summary>
    Public Class DataContext : Inherits DbContext
        Private ReadOnly ConnectionString As String

        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString
            Database.EnsureCreated()
        End Sub

        Public Property Currencies As DbSet(Of Currency)

        Protected Overrides Sub OnConfiguring(optionsBuilder As DbContextOptionsBuilder)
            optionsBuilder.UseSqlite(ConnectionString).ReplaceService(Of IQueryTranslationPreprocessorFactory, VBQueryPreprocessorFactory)()
        End Sub
    End Class
End Namespace
