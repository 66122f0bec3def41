Public Class UploadToolTests
    <Fact>
    Public Sub FileNamesWithOtherCharactersAreFoundAndFiltered()
        Assert.True(UploadTool.CheckUploadFileName("my file_1.txt"))
        Assert.False(UploadTool.CheckUploadFileName("report2024"))
        Assert.Equal("myfile1txt", UploadTool.FilterFileName("my file_1.txt"))
    End Sub
End Class
