/*
 * Holds an ordered list of questions, a cursor into it and the score counters, and turns them to
 * and from XML. Navigation methods move the cursor and return the question there, returning null
 * and reporting to the handler when it falls outside the list. Mark zeroes the counters, then
 * picks the per-question or per-mark routine by exam type; that routine fills the counters and
 * returns a percentage. Most failures are caught and passed to one static handler, which Question
 * and SerializableDictionary also fetch.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.IO;

namespace ExamDll
{
    public class Exam
    {
        /// <summary>
        /// Static, so setting it through any Exam instance replaces the handler for every Exam and
        /// for the Question and dictionary code that reads it via GetExceptionHandlerDelegate;
        /// while it is null, errors are swallowed silently.
        /// </summary>
        static ExceptionHandlerDelegate _ExceptionHandlerDelegate;
        public void SetExceptionHandlerDelegate(ExceptionHandlerDelegate del)
        {
            _ExceptionHandlerDelegate = del;
        }

        public static ExceptionHandlerDelegate GetExceptionHandlerDelegate()
        {
            return _ExceptionHandlerDelegate;
        }

        private List<Question> _listQuestions = new List<Question>();
        /// <summary>
        /// -1 means no question is current; GetNextQuestion(true) and GetFirstQuestion move it to
        /// 0.
        /// </summary>
        private int _iCurrentNum = -1;
        bool _bExamComplete;
        /// <summary>
        /// Both counters stay -1 until Mark zeroes and refills them. In per-mark scoring
        /// _iNumCorrect holds matched marks, not whole questions.
        /// </summary>
        int _iNumCorrect = -1;
        int _iNumPassed = -1;
        string _strExaminee;
        EExamType _examType;
        int _iExamDuration;
        public bool ExamComplete { get => _bExamComplete; set => _bExamComplete = value; }
        public int CurrentQuestionArrayNumber { get => _iCurrentNum; set => _iCurrentNum = value; }
        public int ExamDuration { get => _iExamDuration; set => _iExamDuration = value; }
        public EExamType ExamType { get => _examType; set => _examType = value; }
        public List<Question> Questions { get => _listQuestions; set => _listQuestions = value; }
        public string Examinee { get => _strExaminee; set => _strExaminee = value; }
        public int NumQuestions { get => _listQuestions.Count; }
        /// <summary>
        /// In per-question mode each question is worth one mark; otherwise each correct answer
        /// is a mark, as in per-mark scoring.
        /// </summary>
        public int NumAvailableMarks
        {
            get
            {
                try
                {
                    if(ExamType == EExamType.EXAMTYPE_PERQUESTION)
                    {
                        return _listQuestions.Count;
                    }
                    int iCount = 0;
                    foreach (Question q in _listQuestions)
                    {
                        iCount += q.TotalMarksForQuestion;
                    }
                    return iCount;
                }catch(Exception)
                {
                    // A null list, or a null question while summing marks, ends here and yields 0
                    // without calling the handler.
                    return 0;
                }
            }
        }
        public int NumQuestionsCorrect { get => _iNumCorrect; set => _iNumCorrect = value; }
        public int NumQuestionsPassed { get => _iNumPassed; set => _iNumPassed = value; }
        public bool FinishedQuestions
        {
            get
            {
                // With an empty list Count-1 is -1, equal to the initial cursor, so this reports
                // true before any question has been shown.
                if( _iCurrentNum == _listQuestions.Count-1)
                {
                    return true;
                }
                return false;
            }
        }
        public bool FirstQuestion
        {
            get
            {
                if( _iCurrentNum == 0 )
                {
                    return true;
                }
                return false;
            }
        }
        public bool LastQuestion
        {
            get
            {
                // True one step before the final index: with 5 questions that is index 3. With a
                // single question Count-2 is -1, so it is true before navigation starts.
                if( _iCurrentNum == _listQuestions.Count-2)
                {
                    return true;
                }
                return false;
            }
        }

        public void ResetQuestionNumbers()
        {
            // Numbers are 1-based and follow list order, so index 0 becomes question 1;
            // AddQuestion does not number questions itself.
            for(int i=0;i<_listQuestions.Count;i++)
            {
                _listQuestions[i].QuestionNumber = i+1;
            }
        }

        /// <summary>
        /// XML of the exam with every Question's TheQuestion text left out, so answers, selections
        /// and scores remain. Get-only members such as NumQuestions and NumAvailableMarks are not
        /// written, since XmlSerializer writes only read/write public members.
        /// </summary>
        public string GetSerializedIgnoreQuestion()
        {
            try
            {
                XmlAttributeOverrides xOver = new XmlAttributeOverrides();
                XmlAttributes xAttribs = new XmlAttributes();
                xAttribs.XmlIgnore = true;
                xOver.Add(typeof(Question), "TheQuestion", xAttribs);
                XmlSerializer serializer = new XmlSerializer(typeof(Exam), xOver);
                StringWriter stringWriter = new StringWriter();
                serializer.Serialize(stringWriter, this);
                string strOutput = stringWriter.ToString();
                return strOutput;
            }catch(Exception ex)
            {
                if(_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                // Failure returns this literal string instead of XML, so a caller can tell failure
                // only by comparing against it.
                return "error";
            }
        }
        public string GetSerialized()
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(Exam));
                StringWriter stringWriter = new StringWriter();
                serializer.Serialize(stringWriter, this);
                string strOutput = stringWriter.ToString();
                return strOutput;
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return "error";
            }
        }
        /// <summary>
        /// Loads XML produced by GetSerialized into this existing object, so references already
        /// held to it see the new state.
        /// </summary>
        public void LoadSerialize(string strSerialized)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(Exam));
                StringReader stringReader = new StringReader(strSerialized);
                XmlReaderSettings settings = new XmlReaderSettings();
                // DTDs are refused and no resolver is set, so the document cannot pull in external
                // entities.
                settings.DtdProcessing = DtdProcessing.Prohibit;
                settings.XmlResolver = null;
                // Dropping whitespace lets SerializableDictionary.ReadXml meet the closing tag
                // directly when a dictionary element holds only whitespace.
                settings.IgnoreWhitespace = true;
                XmlReader xmlReader = XmlReader.Create(stringReader, settings);
                Exam exam = (Exam)serializer.Deserialize(xmlReader);
                // Fields are copied only after Deserialize succeeds, so a failed load leaves the
                // current state untouched.
                _iCurrentNum = exam._iCurrentNum;
                _iNumCorrect = exam._iNumCorrect;
                _iNumPassed = exam._iNumPassed;
                _listQuestions = exam._listQuestions;
                _strExaminee = exam._strExaminee;
                _examType = exam._examType;
                _iExamDuration = exam._iExamDuration;
                _bExamComplete = exam._bExamComplete;
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
            }
        }

        public void AddQuestion(Question q)
        {
            try
            {
                // Duplicates are accepted and QuestionNumber is kept as given; call
                // ResetQuestionNumbers to renumber.
                _listQuestions.Add(q);
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
            }
        }

        public Question GetFirstQuestion()
        {
            try
            {
                // The cursor is set before indexing, so on an empty list it stays at 0 even though
                // null is returned.
                _iCurrentNum = 0;
                return _listQuestions[0];
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return null;
            }
        }
        public Question GetLastQuestion()
        {
            try
            {
                _iCurrentNum = _listQuestions.Count -1;
                return _listQuestions[_iCurrentNum];
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return null;
            }
        }

        public Question GetCurrentQuestion()
        {
            try
            {
                // Before any navigation the cursor is -1, so this throws, the handler is called
                // and null is returned.
                return _listQuestions[_iCurrentNum];
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return null;
            }
        }

        /// <summary>
        /// With bStart the cursor goes from Count to Count-1, giving the last question.
        /// </summary>
        public Question GetPrevQuestion(bool bStart)
        {
            try
            {
                if (bStart)
                {
                    _iCurrentNum = _listQuestions.Count;
                }
                // Decrementing before indexing means stepping back from question 0 leaves the
                // cursor at -1 and returns null; a later GetNextQuestion(false) returns question 0
                // again.
                _iCurrentNum--;
                return _listQuestions[_iCurrentNum];
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return null;
            }
        }
        public Question GetNextQuestion(bool bStart)
        {
            try
            {
                if (bStart)
                {
                    _iCurrentNum = -1;
                }
                _iCurrentNum++;
                // Stepping past the end leaves the cursor at Count and returns null;
                // GetPrevQuestion(false) then returns the last question.
                return _listQuestions[_iCurrentNum];
            }catch(Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return null;
            }
        }

        /// <summary>
        /// Relies on Mark having just zeroed the counters. A passed question adds to _iNumPassed
        /// but not to _iNumCorrect, yet still counts in the denominator: 4 questions, 1 passed and
        /// 2 fully right give 2/4 * 100 = 50.
        /// </summary>
        private float PercentagePerQuestion()
        {
            try
            {
                foreach (Question q in _listQuestions)
                {
                    if (q.Pass)
                    {
                        _iNumPassed++;
                    }
                    else
                    {
                        //get the count
                        int iCount = 0;
                        foreach (KeyValuePair<char, Answer> dp in q.PossibleAnswers)
                        {
                            Answer a = dp.Value;
                            // An option matches when its selection agrees with its correctness;
                            // picking a wrong option or missing a right one breaks the match.
                            if (a.IsCorrect && a.Selected)
                            {
                                iCount++;
                            }
                            else if (!a.IsCorrect && !a.Selected)
                            {
                                iCount++;
                            }
                        }
                        //add to total if everything is correct
                        if (iCount == q.PossibleAnswers.Count)
                        {
                            _iNumCorrect++;
                        }
                    }

                }
                // An empty list marks 0.
                float fPerc = _listQuestions.Count == 0 ? 0.0f : (float)_iNumCorrect / (float)_listQuestions.Count;
                float fResult = fPerc * 100.0f;
                return fResult;
            }
            catch (Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return 0.0f;
            }
        }

        /// <summary>
        /// The denominator is every correct option across all questions, passed ones included; the
        /// numerator is correct options selected in unpassed questions, and wrong picks subtract
        /// nothing. Example: question 1 has 2 correct options, both picked plus one wrong; question
        /// 2 has 1 and is passed; result 2/3 * 100, about 66.67.
        /// </summary>
        private float PercentagePerMark()
        {
            try
            {
                // count the number of total markable answers, that are marked as correct
                int iCount = 0;
                foreach (Question q in _listQuestions)
                {
                    iCount += q.TotalMarksForQuestion;
                    if (q.Pass)
                    {
                        _iNumPassed++;
                    }
                    else
                    {
                        _iNumCorrect += q.Mark();
                    }
                }
                // No answer marked correct marks 0.
                float fPercFraction = iCount == 0 ? 0.0f : (float)_iNumCorrect / (float)iCount;
                float fPercentage = fPercFraction * 100.0f;
                return fPercentage;
            }catch(Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return 0.0f;
            }
        }

        public float Mark()
        {
            try
            {
                // Zeroing here makes repeated calls give the same result instead of adding onto
                // earlier counts.
                _iNumCorrect = 0;
                _iNumPassed = 0;
                switch (_examType)
                {
                    case EExamType.EXAMTYPE_PERMARK:
                        {
                            return PercentagePerMark();
                        }
                    case EExamType.EXAMTYPE_PERQUESTION:
                        {
                            return PercentagePerQuestion();
                        }
                    default:
                        // An unknown exam type is thrown into the catch below, so the caller gets
                        // 0 with both counters left at 0.
                        throw new Exception("exam type not supported ["+_examType.ToString()+"]");
                }
            }catch(Exception ex)
            {
                if (_ExceptionHandlerDelegate != null)
                {
                    _ExceptionHandlerDelegate(ex);
                }
                return 0.0f;
            }
        }
    }
}
