Imports Xunit

Public Class SemaphoreTests

    Sub New()
        NewLogDir()
    End Sub

    <Fact>
    Sub Lock_IsHeldByOneHolderUntilUnlock()
        Dim first_obj As New CSemaphore("PredatorCA.Tests.Lock", 200)
        Dim second_obj As New CSemaphore("PredatorCA.Tests.Lock", 200)

        Assert.True(first_obj.Lock())
        Dim watch_obj As Stopwatch = Stopwatch.StartNew()
        Assert.False(second_obj.Lock())
        ' The second holder's Lock gives up after its 200 ms wait. The 150–5000 ms range allows
        ' for timer slack.
        Assert.InRange(watch_obj.ElapsedMilliseconds, 150, 5000)
        ' The holder's own second Lock does not wait on itself.
        Assert.True(first_obj.Lock())

        first_obj.Unlock()
        Assert.True(second_obj.Lock())
        second_obj.Unlock()
    End Sub

End Class
