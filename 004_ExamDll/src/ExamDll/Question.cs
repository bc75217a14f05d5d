/*
 * A question with its text, type, number, written answer, pass flag and options keyed by a char.
 * TotalMarksForQuestion counts correct options and Mark counts correct options the examinee
 * selected; Exam sums these for per-mark scoring and uses the Pass flag to leave a question out of
 * the score. Errors go to Exam's static handler.
 */
using System;
using System.Collections.Generic;

namespace ExamDll
{
    [Serializable]
    public class Question
    {
        public string TheWrittenAnswer { get => _strTheWrittenAnswer; set => _strTheWrittenAnswer = value; }

        EQuestionType _type;
        string _strQuestion;
        string _strTheWrittenAnswer = "";
        /// <summary>
        /// -1 until set by the constructor or by Exam.ResetQuestionNumbers.
        /// </summary>
        int _iQuestionNumber = -1;
        bool _bPass;
        SerializableDictionary<char, Answer> _possibleAnswers;

        public EQuestionType QuestionType
        {
            get => _type;
            set => _type = value;
        }
        /// <summary>
        /// Parameterless, so XmlSerializer can create instances; the options dictionary starts
        /// empty rather than null.
        /// </summary>
        public Question()
        {
            _possibleAnswers = new SerializableDictionary<char, Answer>();
        }
        public Question(string strQuestion, int iNum)
        {
            _strQuestion = strQuestion;
            _iQuestionNumber = iNum;
            _possibleAnswers = new SerializableDictionary<char, Answer>();
        }
        public SerializableDictionary<char, Answer> PossibleAnswers { get => _possibleAnswers; set => _possibleAnswers = value; }
        public string TheQuestion { get => _strQuestion; set => _strQuestion = value; }
        public int QuestionNumber { get => _iQuestionNumber; set => _iQuestionNumber = value; }
        public bool Pass { get => _bPass; set => _bPass = value; }

        public int TotalMarksForQuestion
        {
            get
            {
                try
                {
                    int iCount = 0;
                    // Example: options a, b, c with a and c correct give 2. A null dictionary or a
                    // null option lands in the catch and yields 0.
                    foreach (KeyValuePair<char,Answer> dp in _possibleAnswers)
                    {
                        if (dp.Value.IsCorrect)
                        {
                            iCount++;
                        }
                    }
                    return iCount;
                }catch(Exception ex)
                {
                    ExceptionHandlerDelegate del = Exam.GetExceptionHandlerDelegate();
                    if( del != null )
                        {
                            del(ex);
                        }
                    return 0;
                }
            }
        }

        public int Mark()
        {
            // Declared outside the try, so a failure midway still returns the count reached so
            // far.
            int iCount = 0;
            try
            {
                foreach (var x in _possibleAnswers)
                {
                    Answer a = x.Value;
                    if (a.IsCorrect && a.Selected)
                    {
                        iCount++;
                    }
                }

            }
            catch (Exception ex)
            {
                ExceptionHandlerDelegate del = Exam.GetExceptionHandlerDelegate();
                if (del != null)
                {
                    del(ex);
                }
            }
            return iCount;
        }
    }
}
