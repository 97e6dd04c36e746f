Imports UoWTestApp.Core
Imports UoWTestApp.Core.Infrastructure
Imports Xunit

Public Class UnitOfWorkTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own temporary database
    ''' file.
    ''' </summary>
    Private ReadOnly ConnectionString As String = "Data Source=" & IO.Path.GetTempFileName()

    ''' <summary>
    ''' Each call uses a new context on the same file. Open() with no codes lets later checks read
    ''' what earlier units of work saved, not the objects that are still tracked.
    ''' </summary>
    Private Function Open(ParamArray codes() As String) As UnitOfWork
        Dim uow As New UnitOfWork(New DataContext(ConnectionString))
        uow.Currency.AddRange(codes.Select(Function(code) New Currency With {.Code = code}))
        uow.Complete()
        Return uow
    End Function

    <Fact>
    Public Sub AddAndSave()
        Dim id As Guid
        Using uow = Open("EUR")
            id = uow.Currency.Add().Id
            uow.Currency.Add(New Currency With {.Code = "USD"})
            ' 2 means the blank currency and "USD"; "EUR" was already saved by Open.
            Assert.Equal(2, uow.Complete())
        End Using
        Using uow = Open()
            Assert.NotNull(uow.Currency.Get(id))
            Assert.Null(uow.Currency.Get(Guid.NewGuid()))
            ' 3 means "EUR", the blank currency and "USD".
            Assert.Equal(3, uow.Currency.GetAll().Count())
            Assert.Contains(uow.Currency.GetAll(), Function(c) c.Code = "USD")
        End Using
    End Sub

    <Fact>
    Public Sub Search()
        Dim code = "USD"
        Using uow = Open("EUR", "USD", "GBP")
            ' The captured local and the "JPY" literal both reach EF through the CompareString
            ' rewrite.
            Assert.Equal("USD", uow.Currency.SingleOrDefault(Function(c) c.Code = code).Code)
            Assert.Null(uow.Currency.SingleOrDefault(Function(c) c.Code = "JPY"))
            ' <> is rewritten as well; "USD" and "GBP" match, which gives 2.
            Assert.Equal(2, uow.Currency.Find(Function(c) c.Code <> "EUR").Count())
        End Using
    End Sub

    <Fact>
    Public Sub RemoveKeepsRowUnlessRealDelete()
        Using uow = Open("EUR", "USD", "GBP")
            uow.Currency.Remove(uow.Currency.SingleOrDefault(Function(c) c.Code = "EUR"))
            ' 1 is the single UPDATE that flags "EUR"; no row is deleted.
            Assert.Equal(1, uow.Complete())
        End Using
        Using uow = Open()
            ' GetAll hides the flagged "EUR", which leaves 2, while GetAll(True) still finds it.
            Assert.Equal(2, uow.Currency.GetAll().Count())
            Dim eur = uow.Currency.GetAll(True).Single(Function(c) c.Code = "EUR")
            Assert.True(eur.Deleted)
            Assert.NotNull(eur.DeletedTimeStamp)
            uow.Currency.Remove(eur)
            uow.Currency.RemoveRange(uow.Currency.Find(Function(c) c.Code = "USD"))
            ' With vRealDelete, "EUR" and "USD" are really deleted, so 2 rows are written and only
            ' "GBP" remains.
            Assert.Equal(2, uow.Complete(True))
            Assert.Equal({"GBP"}, uow.Currency.GetAll(True).Select(Function(c) c.Code))
        End Using
    End Sub

    <Fact>
    Public Sub GetBySQL()
        Using uow = Open("EUR", "USD")
            ' The WHERE clause is applied by SQLite, so only one row comes back.
            Dim view = uow.Currency.GetBySQL("SELECT * FROM Currencies WHERE Code = 'USD'")
            Assert.Equal(1, view.Count)
            Assert.Equal("USD", DirectCast(view.GetItemAt(0), Currency).Code)
        End Using
    End Sub
End Class
