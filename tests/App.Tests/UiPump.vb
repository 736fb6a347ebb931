''' <summary>
''' Lets the windows work until the condition holds or the seconds run out, then asserts it.
''' </summary>
Friend Module UiPump
    Sub PumpUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Integer)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not condition() AndAlso Date.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(condition())
    End Sub
End Module
