Public Class StringTableTests

    <Fact>
    Public Sub HiddenStringsStandForTheirIds()
        Assert.Equal("1658659520", StringTable.GetString(1658659520))
        Assert.Equal("-343955976", StringResources.GetString(-343955976))
    End Sub

End Class
