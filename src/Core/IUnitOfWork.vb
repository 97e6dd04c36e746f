Imports UoWTestApp.Core.Repositories
Imports UoWTestApp.Core.Infrastructure

Namespace Core
    ''' <summary>
    ''' Interface having all Repository
    ''' </summary>
    Interface IUnitOfWork : Inherits IDisposable

        ''' <summary>
        ''' Currency records are reached through this repository; Complete saves their changes.
        ''' </summary>
        ReadOnly Property Currency As ICurrenciesRepository

        ''' <summary>
        ''' Saves changes to data context
        ''' </summary>
        Function Complete(Optional vRealDelete As Boolean = False) As Integer

    End Interface

End Namespace
