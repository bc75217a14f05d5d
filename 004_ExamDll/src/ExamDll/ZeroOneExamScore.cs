using System;

namespace ExamDll
{
    /// <summary>
    /// The stored value selects the scoring method in Exam.Mark.
    /// </summary>
    public enum EExamType
    {
        EXAMTYPE_PERQUESTION,
        EXAMTYPE_PERMARK
    }
    public enum EQuestionType
    {
        TYPE_WRITTEN,
        TYPE_MULTIPLECHOICE_1,   //original multiple choice question
        TYPE_MULTIPLECHOICE_MANY, //there may be multiple corrects
    }
    /// <summary>
    /// Receives exceptions that the library catches instead of rethrowing.
    /// </summary>
    public delegate void ExceptionHandlerDelegate(Exception ex);
}
