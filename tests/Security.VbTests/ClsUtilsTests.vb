' W1: clsUtils (007's file, built into ApplicationDataDLL).
Public Class ClsUtilsTests
    <Fact>
    Public Sub W1_HashesCompressionAndFiles()
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(folder, "src", "sub"))
        Try
            Assert.Equal("900150983cd24fb0d6963f7d28e17f72", clsUtils.GetMD5("abc"))

            Dim phrase = "Grüße " & New String("a"c, 200)
            Dim packed = clsUtils.CompressStringToBase64String(phrase)
            Assert.True(packed.Length < phrase.Length)
            Assert.Equal(phrase, clsUtils.DecompressStringToUTF8String(packed))
            Dim bytes = Text.Encoding.UTF8.GetBytes(phrase)
            Assert.Equal(bytes, clsUtils.DecompressBytes(clsUtils.CompressBytes(bytes)))
            Assert.Equal(phrase, clsUtils.DecodeFromBase64(Convert.ToBase64String(bytes)))
            Assert.Equal("", clsUtils.DecodeFromBase64(""))

            Dim file = Path.Combine(folder, "src", "sub", "a.txt")
            Assert.True(clsUtils.SaveStringArrayToDisk(file, "abc", False, False))
            Assert.True(clsUtils.SaveStringArrayToDisk(file, "def", True, True))
            Assert.Equal("abcdef" & Environment.NewLine, IO.File.ReadAllText(file))
            Assert.Equal(clsUtils.GetMD5("abcdef" & Environment.NewLine), clsUtils.GetMD5ForFile(file))

            clsUtils.CopyDirectory(Path.Combine(folder, "src"), Path.Combine(folder, "dst"))
            Assert.Equal("abcdef" & Environment.NewLine, IO.File.ReadAllText(Path.Combine(folder, "dst", "sub", "a.txt")))

            Dim log = Path.Combine(folder, "log.txt")
            clsUtils.LogToFile("one", log)
            clsUtils.LogToFile("two", log)
            Assert.Equal({"one", "two"}, IO.File.ReadAllLines(log))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
