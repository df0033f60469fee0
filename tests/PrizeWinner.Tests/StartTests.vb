Imports PrizeWinner

Public Class StartTests
    <Fact>
    Sub MainWindowIsCreatedWithItsResources()
        Dim f As frmMain = MainForm()
        Assert.NotNull(f.Icon)
        Assert.Equal(12, f.ListBox1.Items.Count)
    End Sub
End Class
