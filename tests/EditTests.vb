Imports Xunit

Public Class EditTests
    <Fact>
    Public Sub CancelEditRestoresAndEndEditKeeps()
        Dim c As New Currency With {.Code = "EUR"}
        Dim changed As New List(Of String)
        AddHandler c.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        ' Calling CancelEdit without BeginEdit must raise no notifications.
        c.CancelEdit()
        Assert.Empty(changed)
        c.BeginEdit()
        c.Code = "USD"
        changed.Clear()
        ' Cancelling restores the value held at BeginEdit and raises PropertyChanged for Code.
        c.CancelEdit()
        Assert.Equal("EUR", c.Code)
        Assert.Contains("Code", changed)
        Assert.False(c.HasChanges)
        Assert.False(c.isinEdit)
        c.BeginEdit()
        c.Code = "GBP"
        c.EndEdit()
        Assert.Equal("GBP", c.Code)
        c.BeginEdit()
        c.Code = "CHF"
        ' A second BeginEdit must not take a new snapshot: the cancel returns to "GBP", not "CHF",
        ' and HasChanges stays True.
        c.BeginEdit()
        c.CancelEdit()
        Assert.Equal("GBP", c.Code)
        Assert.True(c.HasChanges)
    End Sub
End Class
