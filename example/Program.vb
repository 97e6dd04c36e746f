Imports UoWTestApp.Core
Imports UoWTestApp.Core.Infrastructure

Module Program
    Sub Main(codes As String())
        ' Deleting the file first makes each run start from an empty database, since DataContext
        ' creates the schema only where it finds none.
        IO.File.Delete("currencies.db")
        Using uow As New UnitOfWork(New DataContext("Data Source=currencies.db"))
            ' ToList runs the lazy Select at once, so every Add is tracked before Complete;
            ' without it nothing would be saved.
            Dim added = codes.Select(Function(code) uow.Currency.Add(New Currency With {.Code = code})).ToList()
            uow.Complete()
            Console.WriteLine("GetAll:")
            For Each c In uow.Currency.GetAll()
                Console.WriteLine("  " & c.Code)
            Next

            ' At least one code argument is needed for added(0). Complete() without vRealDelete
            ' turns this removal into a flagged update, so the row still appears below.
            uow.Currency.Remove(added(0))
            uow.Complete()
            Console.WriteLine("GetAll(True) after removing " & added(0).Code & ":")
            For Each c In uow.Currency.GetAll(True)
                Console.WriteLine($"  {c.Code} Deleted={c.Deleted} {c.DeletedTimeStamp}")
            Next

            ' The SQL text runs as written, and its rows become Currency objects.
            Dim view = uow.Currency.GetBySQL("SELECT * FROM Currencies WHERE Code = 'USD'")
            Console.WriteLine("GetBySQL, WHERE Code = 'USD':")
            For i = 0 To view.Count - 1
                Console.WriteLine("  " & DirectCast(view.GetItemAt(i), Currency).Code)
            Next
        End Using
    End Sub
End Module
