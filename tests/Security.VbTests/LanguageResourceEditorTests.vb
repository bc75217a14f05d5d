Public Class LanguageResourceEditorTests
    <Fact>
    Public Sub Smoke()
        Assert.NotNull(GetType(LanguageResourceEditor.Form1))
    End Sub
End Class
