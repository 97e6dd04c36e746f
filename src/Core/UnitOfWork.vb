Imports Microsoft.EntityFrameworkCore
Imports UoWTestApp.Core.Infrastructure
Imports UoWTestApp.Core.Repositories

Namespace Core
    Public Class UnitOfWork : Implements IUnitOfWork
        ''' <summary>
        ''' The single context shared with the repository, so Complete saves exactly the changes
        ''' made through Currency.
        ''' </summary>
        Private ReadOnly Context As DataContext

        Public Sub New(Context As DataContext)
            Me.Context = Context
            Currency = New CurrenciesRepository(Context)
        End Sub

        Public ReadOnly Property Currency As ICurrenciesRepository Implements IUnitOfWork.Currency

        ''' <summary>
        ''' Unless vRealDelete, removed IDelete records are kept, flagged and time-stamped as deleted.
        ''' </summary>
        Public Function Complete(Optional vRealDelete As Boolean = False) As Integer Implements IUnitOfWork.Complete
            ' Each tracked IDelete entity marked Deleted is switched to Modified, so SaveChanges
            ' writes an UPDATE of the flag and time instead of a DELETE. ToList takes a snapshot
            ' of the entries before any state changes. Entities that do not implement IDelete are
            ' still deleted for real.
            If Not vRealDelete Then
                For Each entry In Context.ChangeTracker.Entries(Of Interfaces.IDelete)().Where(Function(e) e.State = EntityState.Deleted).ToList()
                    entry.State = EntityState.Modified
                    entry.Entity.Deleted = True
                    ' Now is local time.
                    entry.Entity.DeletedTimeStamp = Now
                Next
            End If
            ' Returns the number of rows written; one flagged removal counts as 1.
            Return Context.SaveChanges()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing the unit of work disposes its context, so it cannot be used afterwards.
            Context.Dispose()
        End Sub
    End Class
End Namespace
