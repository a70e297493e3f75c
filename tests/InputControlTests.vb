Public Class InputControlTests
    <Fact>
    Public Sub TextFieldShowsAndWritesItsValue()
        Dim lPanel As New Panel("<layout><text NAME='t' XPATH='/doc/name/@v'/></layout>", "<doc><name v='abc'/></doc>")
        Dim lText As Control = lPanel.Find("t")
        Assert.Equal("abc", lText.Text)
        lText.Text = "xyz"
        Assert.True(lPanel.Control.ValidateInput())
        Assert.Equal("xyz", lPanel.Value("/doc/name/@v"))
    End Sub
End Class
