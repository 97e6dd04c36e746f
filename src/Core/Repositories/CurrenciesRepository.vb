Imports Microsoft.EntityFrameworkCore

Namespace Core.Repositories
    Public Class CurrenciesRepository : Inherits Repository(Of Currency) : Implements ICurrenciesRepository
        Public Sub New(Context As DbContext)
            MyBase.New(Context)
        End Sub

        ''' <summary>
        ''' FromSqlRaw binds no parameters, and the query must return columns that map to Currency.
        ''' ToList runs it immediately, so the view holds a fixed snapshot of the rows.
        ''' </summary>
        Public Function GetBySQL(SQLSearchTerm As String) As Windows.Data.ListCollectionView Implements ICurrenciesRepository.GetBySQL
            Return New Windows.Data.ListCollectionView(EntitySet.FromSqlRaw(SQLSearchTerm).ToList())
        End Function

        ''' <summary>
        ''' Adds the given currency, or a new one, and returns it.
        ''' </summary>
        Public Shadows Function Add(Optional VCurrency As Currency = Nothing) As Currency Implements ICurrenciesRepository.Add
            ' With no argument, a blank Currency is created. The object is returned so callers can
            ' read it; the tests take its Id right after Add.
            If VCurrency Is Nothing Then VCurrency = New Currency
            MyBase.Add(VCurrency)
            Return VCurrency
        End Function
    End Class
End Namespace
