Imports PrizeWinner

Public Class StartTests
    ''' <summary>The window is built from its designer code and its resources (the start, behind the expiry check).</summary>
    <Fact>
    Sub MainWindowIsCreatedWithItsIcon()
        MainForm()
        Assert.IsType(Of Drawing.Icon)(New ComponentModel.ComponentResourceManager(GetType(frmMain)).GetObject("$this.Icon"))
    End Sub
End Class
