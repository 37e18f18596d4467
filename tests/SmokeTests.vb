Imports Xunit
Public Class SmokeTests
    <Fact>
    Public Sub Versions()
        Assert.Equal("", ixtatec.IntFunction.getAssemblyInfo())
    End Sub
End Class
