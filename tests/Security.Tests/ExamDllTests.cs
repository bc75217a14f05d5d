using Xunit;

public class ExamDllTests
{
    [Fact]
    public void Smoke() { Assert.NotNull(typeof(ExamDll.Exam)); }
}
