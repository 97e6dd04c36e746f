Imports System.Linq.Expressions
Imports Microsoft.EntityFrameworkCore

Namespace Core.Repositories
    ''' <summary>
    ''' A repository over the context's set of TEntity.
    ''' </summary>
    Public Class Repository(Of TEntity As Class) : Implements IRepository(Of TEntity)
        ''' <summary>
        ''' Protected so that subclasses such as CurrenciesRepository can run their own queries on
        ''' the set.
        ''' </summary>
        Protected ReadOnly EntitySet As DbSet(Of TEntity)

        Public Sub New(Context As DbContext)
            EntitySet = Context.Set(Of TEntity)()
        End Sub

        Public Function [Get](id As Guid) As TEntity Implements IRepository(Of TEntity).Get
            ' DbSet.Find looks at tracked entities before the database and returns Nothing when no
            ' row has this key.
            Return EntitySet.Find(id)
        End Function

        Public Function GetAll(Optional IncludeDeleted As Boolean = False) As IQueryable(Of TEntity) Implements IRepository(Of TEntity).GetAll
            If IncludeDeleted Then Return EntitySet
            ' EF.Property reads the Boolean "Deleted" property by name, so every TEntity used with
            ' GetAll(False) must map such a column. Rows flagged by UnitOfWork.Complete are then
            ' left out, while IncludeDeleted returns them. Both results are deferred queries.
            Return EntitySet.Where(Function(e) Not EF.Property(Of Boolean)(e, "Deleted"))
        End Function

        Public Function Find(predicate As Expression(Of Func(Of TEntity, Boolean))) As IEnumerable(Of TEntity) Implements IRepository(Of TEntity).Find
            ' Unlike GetAll, this does not leave out flagged rows.
            Return EntitySet.Where(predicate)
        End Function

        Public Function SingleOrDefault(predicate As Expression(Of Func(Of TEntity, Boolean))) As TEntity Implements IRepository(Of TEntity).SingleOrDefault
            ' Throws when more than one row matches.
            Return EntitySet.SingleOrDefault(predicate)
        End Function

        ''' <summary>
        ''' Add, AddRange, Remove and RemoveRange only change tracking state; the database changes
        ''' only when UnitOfWork.Complete calls SaveChanges.
        ''' </summary>
        Public Sub Add(entity As TEntity) Implements IRepository(Of TEntity).Add
            EntitySet.Add(entity)
        End Sub

        Public Sub AddRange(entities As IEnumerable(Of TEntity)) Implements IRepository(Of TEntity).AddRange
            EntitySet.AddRange(entities)
        End Sub

        Public Sub Remove(entity As TEntity) Implements IRepository(Of TEntity).Remove
            EntitySet.Remove(entity)
        End Sub

        Public Sub RemoveRange(entities As IEnumerable(Of TEntity)) Implements IRepository(Of TEntity).RemoveRange
            EntitySet.RemoveRange(entities)
        End Sub
    End Class
End Namespace
