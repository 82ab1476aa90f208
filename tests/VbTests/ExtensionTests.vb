Imports ValtaZa

Public Class ExtensionTests

    <Fact>
    Public Sub AddLogsInAndKeepsItemsByIndexAndLogin()
        Dim session As Session = TestPbx.NewSession()
        Dim alice As ExtensionItem = Nothing
        Dim bob As ExtensionItem = Nothing
        ' Add logs in with the login and password, and hands back the new item through its last
        ' argument.
        session.ExtensionItems.Add("alice", "1111", alice)
        session.ExtensionItems.Add("bob", "2222", bob)
        Assert.Equal("100", alice.Address)
        Assert.Equal(2, session.ExtensionItems.Count)
        ' The indexer is 1-based by position and also accepts a login.
        Assert.Same(bob, session.ExtensionItems(2))
        Assert.Same(alice, session.ExtensionItems("alice"))
        Dim wrong As ExtensionItem = Nothing
        ' A refused password leaves the argument Nothing and the count unchanged.
        session.ExtensionItems.Add("carol", "bad", wrong)
        Assert.Null(wrong)
        Dim carol As ExtensionItem = Nothing
        session.ExtensionItems.Add("carol", "3333", carol)
        ' Removing an item moves later items down, so the third item becomes item 2.
        session.ExtensionItems.Remove(bob)
        Assert.Equal(2, session.ExtensionItems.Count)
        Assert.Same(carol, session.ExtensionItems(2))
        Assert.Same(carol, session.ExtensionItems("carol"))
        Assert.Same(alice, session.ExtensionItems(1))
        session.ExtensionItems.Remove("alice")
        Assert.Equal(1, session.ExtensionItems.Count)
        ' Disconnect logs out and empties the collection.
        Assert.True(session.Disconnect("test"))
        Assert.Equal(0, session.ExtensionItems.Count)
    End Sub

End Class
