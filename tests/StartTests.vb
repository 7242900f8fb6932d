Imports System.Windows.Forms
Imports Xunit

Public Class StartTests
    <Fact>
    Public Sub LoginShowsWithItsDefaultTitleAndIcon()
        Dim login = Global.FileDownloader.My.Forms.Login
        login.Show()
        Assert.EndsWith(" Login Please", login.Text)
        Assert.DoesNotContain("Calravio", login.Text)
        Assert.NotNull(login.Icon)
        login.Dispose()
    End Sub
End Class
