using ExamDll;
using Xunit;

public class ExamDllTests
{
    static Question Q(EQuestionType t, string text, params (char key, string answer, bool correct, bool selected)[] answers)
    {
        var q = new Question(text, 0) { QuestionType = t };
        foreach (var a in answers) q.PossibleAnswers.Add(a.key, new Answer(a.answer, a.correct) { Selected = a.selected });
        return q;
    }

    // A written question (keywords), a one-of-n answered right and a many-of-n answered half right.
    static Exam ThreeQuestions(EExamType type)
    {
        var exam = new Exam { ExamType = type, ExamDuration = 5 };
        exam.AddQuestion(Q(EQuestionType.TYPE_WRITTEN, "Capital of France?", ('A', "paris", true, true)));
        exam.AddQuestion(Q(EQuestionType.TYPE_MULTIPLECHOICE_1, "2+2?", ('A', "3", false, false), ('B', "4", true, true)));
        exam.AddQuestion(Q(EQuestionType.TYPE_MULTIPLECHOICE_MANY, "Primes?", ('A', "2", true, true), ('B', "3", true, false), ('C', "4", false, false)));
        exam.ResetQuestionNumbers();
        return exam;
    }

    [Fact]
    public void E1_BuildNavigateMarkSerialiseAndLoad()
    {
        var exam = ThreeQuestions(EExamType.EXAMTYPE_PERQUESTION);
        Assert.Equal(1, exam.GetNextQuestion(true).QuestionNumber);
        Assert.True(exam.LastQuestion == false && exam.FirstQuestion);
        Assert.Equal(2, exam.GetNextQuestion(false).QuestionNumber);
        Assert.True(exam.LastQuestion);
        Assert.Equal(3, exam.GetNextQuestion(false).QuestionNumber);
        Assert.True(exam.FinishedQuestions);
        Assert.Equal(2, exam.GetPrevQuestion(false).QuestionNumber);

        Assert.Equal(200f / 3, exam.Mark(), 3);
        Assert.Equal(2, exam.NumQuestionsCorrect);

        string xml = exam.GetSerialized();
        Assert.Contains("TYPE_MULTIPLECHOICE_MANY", xml);
        var loaded = new Exam();
        loaded.LoadSerialize(xml);
        Assert.Equal(3, loaded.NumQuestions);
        Assert.Equal("Primes?", loaded.Questions[2].TheQuestion);
        Assert.True(loaded.Questions[1].PossibleAnswers['B'].Selected);
        Assert.Equal(200f / 3, loaded.Mark(), 3);

        Assert.DoesNotContain("Capital of France?", exam.GetSerializedIgnoreQuestion());
    }

    [Fact]
    public void PerQuestion_NeedsEveryAnswerToMatch_PassedQuestionsCountOnlyInTheDivisor()
    {
        var exam = ThreeQuestions(EExamType.EXAMTYPE_PERQUESTION);
        exam.Questions[2].PossibleAnswers['B'].Selected = true;   // now all primes, no wrong one
        Assert.Equal(100f, exam.Mark());
        exam.Questions[1].PossibleAnswers['A'].Selected = true;   // a wrong answer selected too
        exam.Questions[0].Pass = true;
        Assert.Equal(100f / 3, exam.Mark(), 3);
        Assert.Equal(1, exam.NumQuestionsCorrect);
        Assert.Equal(1, exam.NumQuestionsPassed);
        Assert.Equal(3, exam.NumAvailableMarks);
    }

    [Fact]
    public void PerMark_ScoresSelectedCorrectAnswersAgainstTheAvailableMarks()
    {
        var exam = ThreeQuestions(EExamType.EXAMTYPE_PERMARK);
        exam.Questions[1].PossibleAnswers['A'].Selected = true;   // wrong selections cost nothing
        Assert.Equal(4, exam.NumAvailableMarks);
        Assert.Equal(75f, exam.Mark());
        Assert.Equal(3, exam.NumQuestionsCorrect);
        Assert.Equal(100f * exam.NumQuestionsCorrect / exam.NumAvailableMarks, exam.Mark());
    }

    [Fact]
    public void EmptyExamMarksZero_AndAnExamWithNoCorrectAnswerPerMark()
    {
        Assert.Equal(0f, new Exam { ExamType = EExamType.EXAMTYPE_PERQUESTION }.Mark());
        Assert.Equal(0f, new Exam { ExamType = EExamType.EXAMTYPE_PERMARK }.Mark());
        var exam = new Exam { ExamType = EExamType.EXAMTYPE_PERMARK };
        exam.AddQuestion(Q(EQuestionType.TYPE_WRITTEN, "Anything", ('A', "x", false, false)));
        Assert.Equal(0f, exam.Mark());
    }

    [Fact]
    public void LoadSerialize_KeepsTheMarkedCounts()
    {
        var exam = ThreeQuestions(EExamType.EXAMTYPE_PERQUESTION);
        exam.Questions[0].Pass = true;
        exam.Mark();
        var loaded = new Exam();
        loaded.LoadSerialize(exam.GetSerialized());
        Assert.Equal(1, loaded.NumQuestionsPassed);
        Assert.Equal(1, loaded.NumQuestionsCorrect);
    }

    [Fact]
    public void PrevFromTheStart_GivesTheLastQuestion_AndPastTheEndGivesNull()
    {
        var exam = ThreeQuestions(EExamType.EXAMTYPE_PERQUESTION);
        Assert.Equal(3, exam.GetPrevQuestion(true).QuestionNumber);
        Assert.True(exam.FinishedQuestions);
        Assert.Null(exam.GetNextQuestion(false));
        Assert.Null(new Exam().GetFirstQuestion());
    }
}
