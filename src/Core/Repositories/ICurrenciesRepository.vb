' Declares currency data access: SQL-text lookup into a list view, and an Add that can start from
' an optional currency.
Namespace Core.Repositories
Public Interface ICurrenciesRepository : Inherits IRepository(Of Currency)
    Function GetBySQL(SQLSearchTerm As String) As Windows.Data.ListCollectionView
    Function Add(Optional VCurrency As Currency = Nothing) As Currency
End Interface
End Namespace
