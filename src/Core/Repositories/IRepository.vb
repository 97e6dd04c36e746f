' Declares a generic data-access contract for reference-type entities keyed by Guid. It covers
' lookup by id, queries that can include deleted rows, predicate searches, and single or bulk add
' and remove.
Imports System.Linq.Expressions

Namespace Core.Repositories
    Public Interface IRepository(Of TEntity As Class)
#Region "Get"
        ''' <summary>
        ''' Gets an entity for the given id
        ''' </summary>
        Function [Get](id As Guid) As TEntity

#End Region
        ''' <summary>
        ''' Deleted rows are left out unless the caller passes True.
        ''' </summary>
        Function GetAll(Optional IncludeDeleted As Boolean = False) As IQueryable(Of TEntity)

        ''' <summary>
        ''' Predicates are expression trees, so a query provider can translate them instead of
        ''' running compiled delegates.
        ''' </summary>
        Function Find(predicate As Expression(Of Func(Of TEntity, Boolean))) As IEnumerable(Of TEntity)

        Function SingleOrDefault(predicate As Expression(Of Func(Of TEntity, Boolean))) As TEntity

#Region "Add"
        Overloads Sub Add(entity As TEntity)

        Overloads Sub AddRange(entities As IEnumerable(Of TEntity))
#End Region

#Region "Remove"
        Sub Remove(entity As TEntity)
        Sub RemoveRange(entities As IEnumerable(Of TEntity))
#End Region
        Enum LoadTypes
            GetActiveOnly
            GetDeletedOnly
            GetAll
        End Enum
    End Interface


End Namespace
