Public Class Form1Tests
    <Fact>
    Public Sub OpensWithItsBackgroundImage()
        Using form As New Updater.Form1()
            form.Show()
            Application.DoEvents()
            Assert.True(form.Visible)
            Assert.Equal(New Size(369, 167), form.BackgroundImage.Size)
            Assert.NotNull(form.Icon)
        End Using
    End Sub
End Class
