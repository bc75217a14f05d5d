// Example: a form hosting ExamTaker. It loads an exam (ExamDll's XML) from the file given, lets you
// take it, and on Done or time up writes the mark and SerializedStringNoQuestion to the second
// argument's file, or to stdout.
using System;
using System.IO;
using System.Windows.Forms;
using ExamControl;
using ExamDll;

static class Program
{
    [STAThread]
    static void Main(string[] args)
    {
        var exam = new Exam();
        exam.SetExceptionHandlerDelegate(ex => Console.Error.WriteLine("ExamDll: " + ex.Message));
        exam.LoadSerialize(File.ReadAllText(args[0]));
        var taker = new ExamTaker { Dock = DockStyle.Fill, TheExam = exam };
        taker.SetExceptionHandlerDelegate(ex => Console.Error.WriteLine("ExamTaker: " + ex.Message));
        var form = new Form { Text = "Exam - " + Path.GetFileName(args[0]), ClientSize = taker.Size };
        form.Controls.Add(taker);
        DoneDelegate finish = () =>
        {
            string result = "Mark: " + exam.Mark() + "%" + Environment.NewLine + taker.SerializedStringNoQuestion;
            if (args.Length > 1) File.WriteAllText(args[1], result); else Console.WriteLine(result);
            form.Close();
        };
        taker.Done += finish;
        taker.TimeUp += finish;
        form.Load += (s, e) => taker.Start();
        Application.Run(form);
    }
}
