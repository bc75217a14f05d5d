using System;
using System.Linq;
using System.Windows.Forms;
using ExamControl;
using ExamDll;
using Xunit;

[Collection("WinForms")]
public class ExamTakerTests
{
    static Exam ThreeQuestions(int minutes)
    {
        var exam = new Exam { ExamType = EExamType.EXAMTYPE_PERQUESTION, ExamDuration = minutes };
        var written = new Question(@"{\rtf1\ansi Capital of France?}", 0) { QuestionType = EQuestionType.TYPE_WRITTEN };
        written.PossibleAnswers.Add('A', new Answer("paris", true));
        var one = new Question(@"{\rtf1\ansi 2+2?}", 0) { QuestionType = EQuestionType.TYPE_MULTIPLECHOICE_1 };
        one.PossibleAnswers.Add('A', new Answer("3", false));
        one.PossibleAnswers.Add('B', new Answer("4", true));
        var many = new Question(@"{\rtf1\ansi Primes?}", 0) { QuestionType = EQuestionType.TYPE_MULTIPLECHOICE_MANY };
        many.PossibleAnswers.Add('A', new Answer("2", true));
        many.PossibleAnswers.Add('B', new Answer("4", false));
        many.PossibleAnswers.Add('C', new Answer("7", true));
        exam.AddQuestion(written);
        exam.AddQuestion(one);
        exam.AddQuestion(many);
        exam.ResetQuestionNumbers();
        return exam;
    }

    // A form hosting the control as a program does; message boxes are closed and counted.
    sealed class Host : IDisposable
    {
        public readonly Form Form = new Form();
        public readonly ExamTaker Taker = new ExamTaker();
        public readonly Exam Exam;
        public int Done, TimeUp, Messages;

        public Host(int minutes = 0, Exam exam = null)
        {
            Exam = exam ?? ThreeQuestions(minutes);
            Taker.TheExam = Exam;
            Taker.Done += () => Done++;
            Taker.TimeUp += () => TimeUp++;
            Form.ClientSize = Taker.Size;
            Form.Controls.Add(Taker);
            Form.Show();
            Taker.Start();
            Pump();
        }

        public T C<T>(string name) where T : Control => (T)Taker.Controls.Find(name, true).Single();
        public string Number => C<Control>("label_QuestionNumber").Text;

        public void Click(string button)
        {
            var closer = new Timer { Interval = 200 };
            closer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != Form).ToList()) { Messages++; f.Close(); }
            };
            closer.Start();
            C<Button>(button).PerformClick();
            closer.Stop();
            closer.Dispose();
            Pump();
        }

        public static void Pump()
        {
            for (int i = 0; i < 5; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
        }

        public void Dispose() => Form.Dispose();
    }

    [Fact]
    public void E2_TakeAnExam_WrittenOneOfNManyOfN_RefusesUnanswered_FinishesWithDone()
    {
        using var h = new Host();
        Assert.Equal("1/3", h.Number);
        h.C<TextBox>("textBox_writtenAnswer").Text = "It is Paris";
        h.Click("button_next");
        Assert.Equal("2/3", h.Number);

        h.Click("button_next");                       // nothing chosen: refused
        Assert.Equal(1, h.Messages);
        Assert.Equal("2/3", h.Number);
        h.C<CheckBox>("radioButton_answer2").Checked = true;
        h.Click("button_next");
        Assert.Equal("3/3", h.Number);

        h.C<CheckBox>("checkBox_answer1").Checked = true;
        h.C<CheckBox>("checkBox_answer2").Checked = true;
        h.C<CheckBox>("checkBox_answer3").Checked = true;
        h.Click("button_next");                       // three ticked, two are correct: refused
        Assert.Equal(2, h.Messages);
        h.C<CheckBox>("checkBox_answer2").Checked = false;
        h.Click("button_prev");
        Assert.Equal("2/3", h.Number);
        Assert.True(h.C<CheckBox>("radioButton_answer2").Checked);
        h.Click("button_next");
        Assert.True(h.C<CheckBox>("checkBox_answer3").Checked);
        h.Click("button_next");

        Assert.Equal(1, h.Done);
        Assert.True(h.Exam.ExamComplete);
        Assert.Equal("It is Paris", h.Exam.Questions[0].TheWrittenAnswer);
        Assert.Equal(100f, h.Exam.Mark());
        Assert.Contains("<Selected>true</Selected>", h.Taker.SerializedStringNoQuestion);
        Assert.DoesNotContain("Primes?", h.Taker.SerializedStringNoQuestion);
    }

    [Fact]
    public void ABoxHiddenByAShorterQuestionIsNotCounted()
    {
        var exam = new Exam { ExamType = EExamType.EXAMTYPE_PERQUESTION };
        var four = new Question(@"{\rtf1\ansi Even?}", 0) { QuestionType = EQuestionType.TYPE_MULTIPLECHOICE_MANY };
        foreach (var (key, text) in new[] { ('A', "1"), ('B', "3"), ('C', "5"), ('D', "8") }) four.PossibleAnswers.Add(key, new Answer(text, key == 'D'));
        var two = new Question(@"{\rtf1\ansi Odd?}", 0) { QuestionType = EQuestionType.TYPE_MULTIPLECHOICE_MANY };
        two.PossibleAnswers.Add('A', new Answer("1", true));
        two.PossibleAnswers.Add('B', new Answer("2", false));
        exam.AddQuestion(four);
        exam.AddQuestion(two);
        exam.ResetQuestionNumbers();
        using var h = new Host(exam: exam);
        h.C<CheckBox>("checkBox_answer4").Checked = true;
        h.Click("button_next");
        h.C<CheckBox>("checkBox_answer1").Checked = true;
        h.Click("button_next");                       // one ticked of one correct: not refused

        Assert.Equal(0, h.Messages);
        Assert.Equal(1, h.Done);
    }

    [Fact]
    public void AChoiceQuestionLeftByPrevCountsAsPassed_AndTimeUpSavesTheCurrentAnswer()
    {
        using var h = new Host(minutes: 1);
        h.C<TextBox>("textBox_writtenAnswer").Text = "paris";
        h.Click("button_next");
        h.Click("button_prev");                        // 2/3 left unanswered
        h.Exam.Mark();
        Assert.Equal(1, h.Exam.NumQuestionsPassed);
        Assert.Equal("paris", h.C<TextBox>("textBox_writtenAnswer").Text);
        h.C<TextBox>("textBox_writtenAnswer").Text = "london";

        typeof(ExamTaker).GetField("_iExamSecondsSoFar", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(h.Taker, 60);
        var until = DateTime.Now.AddSeconds(10);
        while (h.TimeUp == 0 && DateTime.Now < until) Host.Pump();

        Assert.Equal(1, h.TimeUp);
        Assert.True(h.Exam.ExamComplete);
        Assert.Equal("london", h.Exam.Questions[0].TheWrittenAnswer);
        Assert.Equal(0f, h.Exam.Mark());
    }
}
