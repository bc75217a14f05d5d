/*
 * One answer option: its text, whether it is correct, and whether the examinee selected it.
 */
namespace ExamDll
{
    public class Answer
    {
        string _strAnswer;
        bool _bIsCorrect;
        bool _bSelected;
        public string TheAnswer { get => _strAnswer; set => _strAnswer = value; }
        public bool IsCorrect { get => _bIsCorrect; set => _bIsCorrect = value; }
        public bool Selected { get => _bSelected; set => _bSelected = value; }
        public Answer() { }
        /// <summary>
        /// Selected is not set here and keeps its default of false.
        /// </summary>
        public Answer(string s, bool b)
        {
            _strAnswer = s;
            _bIsCorrect = b;
        }
    }
}
