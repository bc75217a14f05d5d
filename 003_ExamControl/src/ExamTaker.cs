/*
 * A WinForms user control that presents an Exam one question at a time, records the taker's
 * answers into the exam's Question and Answer objects, and runs an optional countdown. Start shows
 * the first question, and the Next and Prev buttons move through the rest. Each move first saves
 * the on-screen answer with SetAnswer, then calls GotoQuestion, which asks the exam for the
 * neighbouring question and loads it into one of three answer tabs. The host learns what happened
 * through the Done, TimeUp and ChangedQuestion events. SerializedString turns the whole exam,
 * answers included, into XML. Exceptions in almost every method go to one static handler shared by
 * all instances.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using ExamDll;

namespace ExamControl;

/// <summary>
/// Parameterless callback type used for all three notifications this control raises.
/// </summary>
public delegate void DoneDelegate();

/// <summary>
/// Holds the exam through TheExam, which must be set before Start, RefreshControlText or any button
/// click, since those read _exam without a null check.
/// </summary>
public class ExamTaker : UserControl
{
	/// <summary>
	/// Default English texts for every caption and message. Most are read at the moment they are
	/// used, but the headers, button captions and time labels only change when RefreshControlText
	/// runs.
	/// </summary>
	public class clsLanguageText
	{
		public string Question_Phrase = "Question";

		public string TimeRemaining_Phrase = "Time Remaining";

		public string Unlimited_Phrase = "Unlimited";

		public string Answer_Phrase = "Answer";

		public string Previous_Phrase = "< Previous";

		public string Next_Phrase = "Next >";

		public string Done_Phrase = "Done";

		public string AnswerDescription_WriteYourAnswer_Phrase = "Please write your answer in the box provided below.";

		public string AnswerDescription_SelectOneAnswer_Phrase = "Please select one of the answers below. Only one answer is correct";

		public string AnswerDescription_SelectMultipleAnswers_Phrase = "Please select your answers below. More than one answer can be correct";

		public string TimeUp_Phrase = "Time Up";

		public string Msgbox_YouHaventAnsweredCurrentQuestion_Phrase = "You haven't answered the current question";

		public string Msgbox_Title_Phrase = "Taltetra - Exam";

		public string Msgbox_Title_Phrase_Too_Many_Answers = "Too many answers selected";

		/// <summary>
		/// Joined as Msgbox_YouHaveSelectedTooManyAnswers + count + Msgbox_Answers. With 2 correct
		/// answers the message is "Please select 2 of the options."
		/// </summary>
		public string Msgbox_YouHaveSelectedTooManyAnswers = "Please select ";

		public string Msgbox_Answers = " of the options.";

		public string NumberOfCorrectAnswers_Phrase = "Number of correct answers";
	}

	/// <summary>
	/// The window message BeginUpdate and EndUpdate send to stop and resume painting.
	/// </summary>
	private const int WM_SETREDRAW = 11;

	private System.ComponentModel.IContainer components;

	/// <summary>
	/// Replace fields here or swap the whole instance, then call RefreshControlText to apply the
	/// header and button texts.
	/// </summary>
	public clsLanguageText LanguageText = new clsLanguageText();

	private LabelX lblQuestionHeader;

	private LabelX label_QuestionNumber;

	private RichTextBox richTextBox1;

	private ButtonX button_next;

	private System.Windows.Forms.Panel panel_multipleOneAnswer;

	private System.Windows.Forms.Panel panel_multipleManyAnswer;

	private CheckBoxX checkBox_answer2;

	private CheckBoxX checkBox_answer3;

	private CheckBoxX checkBox_answer6;

	private CheckBoxX checkBox_answer5;

	private CheckBoxX checkBox_answer4;

	private CheckBoxX checkBox_answer1;

	private System.Windows.Forms.Panel panel_writtenAnswer;

	private TextBoxX textBox_writtenAnswer;

	private LabelX lblAnswerHeader;

	private TextBoxX textBox_name;

	private ButtonX button_prev;

	private LabelX label_answerDesc;

	/// <summary>
	/// Its tabs are hidden, so GotoQuestion switches answer layouts through SelectedTabIndex. Index
	/// 0 holds the written-answer panel, 1 the single-choice panel and 2 the multiple-choice panel.
	/// </summary>
	private DevComponents.DotNetBar.TabControl tabAnswers;

	private TabControlPanel tabControlPanel1;

	private TabItem tabItem1;

	private TabControlPanel tabControlPanel2;

	private TabItem tabItem2;

	private TabControlPanel tabControlPanel3;

	private TabItem tabItem3;

	private CheckBoxX radioButton_answer2;

	private CheckBoxX radioButton_answer3;

	private CheckBoxX radioButton_answer6;

	private CheckBoxX radioButton_answer5;

	private CheckBoxX radioButton_answer4;

	private CheckBoxX radioButton_answer1;

	private PanelEx panelEx1;

	/// <summary>
	/// Ticks once a second, per the 1000 ms interval set in InitializeComponent. It only runs when
	/// Start sees a positive ExamDuration.
	/// </summary>
	private System.Windows.Forms.Timer examTimer;

	private LabelX lblTimeRemaining;

	private LabelX lblTimeRemainingTitle;

	private LabelX lblNumberOfCorrectAnswers;

	/// <summary>
	/// Static, so whichever instance last called SetExceptionHandlerDelegate decides where
	/// exceptions from every ExamTaker go. When it is null, exceptions are swallowed silently.
	/// </summary>
	private static ExceptionHandlerDelegate _ExceptionHandlerDelegate;

	private Exam _exam;

	/// <summary>
	/// Elapsed seconds of the countdown. It is only incremented, once per tick in examTimer_Tick.
	/// </summary>
	private int _iExamSecondsSoFar;

	/// <summary>
	/// Cache filled by SerializeExam. If serialization throws, the previous value stays.
	/// </summary>
	private string _strSerialized;

	private bool _bTeacherEditingMode;

	/// <summary>
	/// True while BeginUpdate has turned off redraw, so BeginUpdate acts only once and EndUpdate
	/// knows whether to turn redraw back on.
	/// </summary>
	private bool m_PaintFrozen;

	private DoneDelegate _doneHandler;

	private DoneDelegate _timeUpHandler;

	private DoneDelegate _changedQuestionHandler;

	/// <summary>
	/// Win32 SendMessage, used here only to send WM_SETREDRAW to this control's handle.
	/// </summary>
	[System.Runtime.InteropServices.DllImport("User32", EntryPoint = "SendMessage", PreserveSig = false)]
	private static extern bool SendMessage(nint hWnd, int msg, int wParam, int lParam);

	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Builds the layout. The six radio-style CheckBoxX controls and six check boxes start hidden,
	/// and GotoQuestion shows as many as the current question has answers.
	/// </summary>
	private void InitializeComponent()
	{
		this.components = new System.ComponentModel.Container();
		this.lblQuestionHeader = new DevComponents.DotNetBar.LabelX();
		this.label_QuestionNumber = new DevComponents.DotNetBar.LabelX();
		this.richTextBox1 = new System.Windows.Forms.RichTextBox();
		this.button_next = new DevComponents.DotNetBar.ButtonX();
		this.panel_multipleOneAnswer = new System.Windows.Forms.Panel();
		this.radioButton_answer2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.radioButton_answer3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.radioButton_answer6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.radioButton_answer5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.radioButton_answer4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.radioButton_answer1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.panel_multipleManyAnswer = new System.Windows.Forms.Panel();
		this.checkBox_answer2 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.checkBox_answer3 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.checkBox_answer6 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.checkBox_answer5 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.checkBox_answer4 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.checkBox_answer1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
		this.panel_writtenAnswer = new System.Windows.Forms.Panel();
		this.textBox_writtenAnswer = new DevComponents.DotNetBar.Controls.TextBoxX();
		this.lblAnswerHeader = new DevComponents.DotNetBar.LabelX();
		this.textBox_name = new DevComponents.DotNetBar.Controls.TextBoxX();
		this.button_prev = new DevComponents.DotNetBar.ButtonX();
		this.label_answerDesc = new DevComponents.DotNetBar.LabelX();
		this.tabAnswers = new DevComponents.DotNetBar.TabControl();
		this.tabControlPanel3 = new DevComponents.DotNetBar.TabControlPanel();
		this.tabItem3 = new DevComponents.DotNetBar.TabItem(this.components);
		this.tabControlPanel1 = new DevComponents.DotNetBar.TabControlPanel();
		this.tabItem1 = new DevComponents.DotNetBar.TabItem(this.components);
		this.tabControlPanel2 = new DevComponents.DotNetBar.TabControlPanel();
		this.tabItem2 = new DevComponents.DotNetBar.TabItem(this.components);
		this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
		this.lblNumberOfCorrectAnswers = new DevComponents.DotNetBar.LabelX();
		this.lblTimeRemaining = new DevComponents.DotNetBar.LabelX();
		this.lblTimeRemainingTitle = new DevComponents.DotNetBar.LabelX();
		this.examTimer = new System.Windows.Forms.Timer(this.components);
		this.panel_multipleOneAnswer.SuspendLayout();
		this.panel_multipleManyAnswer.SuspendLayout();
		this.panel_writtenAnswer.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)this.tabAnswers).BeginInit();
		this.tabAnswers.SuspendLayout();
		this.tabControlPanel3.SuspendLayout();
		this.tabControlPanel1.SuspendLayout();
		this.tabControlPanel2.SuspendLayout();
		this.panelEx1.SuspendLayout();
		this.SuspendLayout();
		this.lblQuestionHeader.AutoSize = true;
		this.lblQuestionHeader.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblQuestionHeader.Font = new System.Drawing.Font("Segoe UI", 12f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
		this.lblQuestionHeader.Location = new System.Drawing.Point(12, 14);
		this.lblQuestionHeader.Name = "lblQuestionHeader";
		this.lblQuestionHeader.Size = new System.Drawing.Size(75, 24);
		this.lblQuestionHeader.TabIndex = 5;
		this.lblQuestionHeader.Text = "Question:";
		this.label_QuestionNumber.AutoSize = true;
		this.label_QuestionNumber.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.label_QuestionNumber.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.label_QuestionNumber.Location = new System.Drawing.Point(93, 18);
		this.label_QuestionNumber.Name = "label_QuestionNumber";
		this.label_QuestionNumber.Size = new System.Drawing.Size(14, 17);
		this.label_QuestionNumber.TabIndex = 4;
		this.label_QuestionNumber.Text = "yh";
		this.richTextBox1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.richTextBox1.BackColor = System.Drawing.Color.White;
		this.richTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
		this.richTextBox1.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.richTextBox1.Location = new System.Drawing.Point(12, 43);
		this.richTextBox1.Name = "richTextBox1";
		this.richTextBox1.ReadOnly = true;
		this.richTextBox1.Size = new System.Drawing.Size(518, 159);
		this.richTextBox1.TabIndex = 3;
		this.richTextBox1.Text = "";
		this.button_next.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
		this.button_next.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
		this.button_next.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb;
		this.button_next.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.button_next.Location = new System.Drawing.Point(456, 455);
		this.button_next.Name = "button_next";
		this.button_next.Size = new System.Drawing.Size(75, 23);
		this.button_next.TabIndex = 6;
		this.button_next.Text = "Next";
		this.button_next.Click += new System.EventHandler(button_next_Click);
		this.panel_multipleOneAnswer.BackColor = System.Drawing.Color.Transparent;
		this.panel_multipleOneAnswer.Controls.Add(this.radioButton_answer2);
		this.panel_multipleOneAnswer.Controls.Add(this.radioButton_answer3);
		this.panel_multipleOneAnswer.Controls.Add(this.radioButton_answer6);
		this.panel_multipleOneAnswer.Controls.Add(this.radioButton_answer5);
		this.panel_multipleOneAnswer.Controls.Add(this.radioButton_answer4);
		this.panel_multipleOneAnswer.Controls.Add(this.radioButton_answer1);
		this.panel_multipleOneAnswer.Dock = System.Windows.Forms.DockStyle.Fill;
		this.panel_multipleOneAnswer.Location = new System.Drawing.Point(1, 1);
		this.panel_multipleOneAnswer.Name = "panel_multipleOneAnswer";
		this.panel_multipleOneAnswer.Size = new System.Drawing.Size(516, 162);
		this.panel_multipleOneAnswer.TabIndex = 20;
		this.radioButton_answer2.AutoSize = true;
		this.radioButton_answer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.radioButton_answer2.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
		this.radioButton_answer2.Location = new System.Drawing.Point(15, 39);
		this.radioButton_answer2.Name = "radioButton_answer2";
		this.radioButton_answer2.Size = new System.Drawing.Size(58, 17);
		this.radioButton_answer2.TabIndex = 38;
		this.radioButton_answer2.Text = "Correct";
		this.radioButton_answer2.Visible = false;
		this.radioButton_answer3.AutoSize = true;
		this.radioButton_answer3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.radioButton_answer3.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
		this.radioButton_answer3.Location = new System.Drawing.Point(15, 60);
		this.radioButton_answer3.Name = "radioButton_answer3";
		this.radioButton_answer3.Size = new System.Drawing.Size(58, 17);
		this.radioButton_answer3.TabIndex = 37;
		this.radioButton_answer3.Text = "Correct";
		this.radioButton_answer3.Visible = false;
		this.radioButton_answer6.AutoSize = true;
		this.radioButton_answer6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.radioButton_answer6.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
		this.radioButton_answer6.Location = new System.Drawing.Point(15, 123);
		this.radioButton_answer6.Name = "radioButton_answer6";
		this.radioButton_answer6.Size = new System.Drawing.Size(58, 17);
		this.radioButton_answer6.TabIndex = 36;
		this.radioButton_answer6.Text = "Correct";
		this.radioButton_answer6.Visible = false;
		this.radioButton_answer5.AutoSize = true;
		this.radioButton_answer5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.radioButton_answer5.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
		this.radioButton_answer5.Location = new System.Drawing.Point(15, 102);
		this.radioButton_answer5.Name = "radioButton_answer5";
		this.radioButton_answer5.Size = new System.Drawing.Size(58, 17);
		this.radioButton_answer5.TabIndex = 35;
		this.radioButton_answer5.Text = "Correct";
		this.radioButton_answer5.Visible = false;
		this.radioButton_answer4.AutoSize = true;
		this.radioButton_answer4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.radioButton_answer4.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
		this.radioButton_answer4.Location = new System.Drawing.Point(15, 81);
		this.radioButton_answer4.Name = "radioButton_answer4";
		this.radioButton_answer4.Size = new System.Drawing.Size(58, 17);
		this.radioButton_answer4.TabIndex = 34;
		this.radioButton_answer4.Text = "Correct";
		this.radioButton_answer4.Visible = false;
		this.radioButton_answer1.AutoSize = true;
		this.radioButton_answer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.radioButton_answer1.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
		this.radioButton_answer1.Location = new System.Drawing.Point(15, 18);
		this.radioButton_answer1.Name = "radioButton_answer1";
		this.radioButton_answer1.Size = new System.Drawing.Size(58, 17);
		this.radioButton_answer1.TabIndex = 33;
		this.radioButton_answer1.Text = "Correct";
		this.radioButton_answer1.Visible = false;
		this.panel_multipleManyAnswer.BackColor = System.Drawing.Color.Transparent;
		this.panel_multipleManyAnswer.Controls.Add(this.checkBox_answer2);
		this.panel_multipleManyAnswer.Controls.Add(this.checkBox_answer3);
		this.panel_multipleManyAnswer.Controls.Add(this.checkBox_answer6);
		this.panel_multipleManyAnswer.Controls.Add(this.checkBox_answer5);
		this.panel_multipleManyAnswer.Controls.Add(this.checkBox_answer4);
		this.panel_multipleManyAnswer.Controls.Add(this.checkBox_answer1);
		this.panel_multipleManyAnswer.Dock = System.Windows.Forms.DockStyle.Fill;
		this.panel_multipleManyAnswer.Location = new System.Drawing.Point(1, 1);
		this.panel_multipleManyAnswer.Name = "panel_multipleManyAnswer";
		this.panel_multipleManyAnswer.Size = new System.Drawing.Size(516, 162);
		this.panel_multipleManyAnswer.TabIndex = 19;
		this.checkBox_answer2.AutoSize = true;
		this.checkBox_answer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.checkBox_answer2.Location = new System.Drawing.Point(15, 39);
		this.checkBox_answer2.Name = "checkBox_answer2";
		this.checkBox_answer2.Size = new System.Drawing.Size(58, 17);
		this.checkBox_answer2.TabIndex = 32;
		this.checkBox_answer2.Text = "Correct";
		this.checkBox_answer2.Visible = false;
		this.checkBox_answer3.AutoSize = true;
		this.checkBox_answer3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.checkBox_answer3.Location = new System.Drawing.Point(15, 60);
		this.checkBox_answer3.Name = "checkBox_answer3";
		this.checkBox_answer3.Size = new System.Drawing.Size(58, 17);
		this.checkBox_answer3.TabIndex = 31;
		this.checkBox_answer3.Text = "Correct";
		this.checkBox_answer3.Visible = false;
		this.checkBox_answer6.AutoSize = true;
		this.checkBox_answer6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.checkBox_answer6.Location = new System.Drawing.Point(15, 123);
		this.checkBox_answer6.Name = "checkBox_answer6";
		this.checkBox_answer6.Size = new System.Drawing.Size(58, 17);
		this.checkBox_answer6.TabIndex = 30;
		this.checkBox_answer6.Text = "Correct";
		this.checkBox_answer6.Visible = false;
		this.checkBox_answer5.AutoSize = true;
		this.checkBox_answer5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.checkBox_answer5.Location = new System.Drawing.Point(15, 102);
		this.checkBox_answer5.Name = "checkBox_answer5";
		this.checkBox_answer5.Size = new System.Drawing.Size(58, 17);
		this.checkBox_answer5.TabIndex = 29;
		this.checkBox_answer5.Text = "Correct";
		this.checkBox_answer5.Visible = false;
		this.checkBox_answer4.AutoSize = true;
		this.checkBox_answer4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.checkBox_answer4.Location = new System.Drawing.Point(15, 81);
		this.checkBox_answer4.Name = "checkBox_answer4";
		this.checkBox_answer4.Size = new System.Drawing.Size(58, 17);
		this.checkBox_answer4.TabIndex = 28;
		this.checkBox_answer4.Text = "Correct";
		this.checkBox_answer4.Visible = false;
		this.checkBox_answer1.AutoSize = true;
		this.checkBox_answer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.checkBox_answer1.Location = new System.Drawing.Point(15, 18);
		this.checkBox_answer1.Name = "checkBox_answer1";
		this.checkBox_answer1.Size = new System.Drawing.Size(58, 17);
		this.checkBox_answer1.TabIndex = 27;
		this.checkBox_answer1.Text = "Correct";
		this.checkBox_answer1.Visible = false;
		this.checkBox_answer1.CheckedChanged += new System.EventHandler(checkBox_answer1_CheckedChanged);
		this.panel_writtenAnswer.Controls.Add(this.textBox_writtenAnswer);
		this.panel_writtenAnswer.Dock = System.Windows.Forms.DockStyle.Fill;
		this.panel_writtenAnswer.Location = new System.Drawing.Point(1, 1);
		this.panel_writtenAnswer.Name = "panel_writtenAnswer";
		this.panel_writtenAnswer.Size = new System.Drawing.Size(516, 162);
		this.panel_writtenAnswer.TabIndex = 18;
		this.textBox_writtenAnswer.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.textBox_writtenAnswer.Dock = System.Windows.Forms.DockStyle.Fill;
		this.textBox_writtenAnswer.Location = new System.Drawing.Point(0, 0);
		this.textBox_writtenAnswer.Multiline = true;
		this.textBox_writtenAnswer.Name = "textBox_writtenAnswer";
		this.textBox_writtenAnswer.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
		this.textBox_writtenAnswer.Size = new System.Drawing.Size(516, 162);
		this.textBox_writtenAnswer.TabIndex = 0;
		this.lblAnswerHeader.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.lblAnswerHeader.AutoSize = true;
		this.lblAnswerHeader.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblAnswerHeader.Font = new System.Drawing.Font("Segoe UI", 12f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
		this.lblAnswerHeader.Location = new System.Drawing.Point(14, 231);
		this.lblAnswerHeader.Name = "lblAnswerHeader";
		this.lblAnswerHeader.Size = new System.Drawing.Size(63, 24);
		this.lblAnswerHeader.TabIndex = 21;
		this.lblAnswerHeader.Text = "Answer:";
		this.textBox_name.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.textBox_name.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.textBox_name.Location = new System.Drawing.Point(14, 469);
		this.textBox_name.Name = "textBox_name";
		this.textBox_name.Size = new System.Drawing.Size(50, 15);
		this.textBox_name.TabIndex = 22;
		this.textBox_name.Visible = false;
		this.button_prev.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
		this.button_prev.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
		this.button_prev.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueOrb;
		this.button_prev.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.button_prev.Location = new System.Drawing.Point(375, 455);
		this.button_prev.Name = "button_prev";
		this.button_prev.Size = new System.Drawing.Size(75, 23);
		this.button_prev.TabIndex = 24;
		this.button_prev.Text = "Prev";
		this.button_prev.Click += new System.EventHandler(button_prev_Click);
		this.label_answerDesc.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.label_answerDesc.AutoSize = true;
		this.label_answerDesc.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.label_answerDesc.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.label_answerDesc.Location = new System.Drawing.Point(12, 209);
		this.label_answerDesc.Name = "label_answerDesc";
		this.label_answerDesc.Size = new System.Drawing.Size(96, 17);
		this.label_answerDesc.TabIndex = 25;
		this.label_answerDesc.Text = "Answer Description";
		this.tabAnswers.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.tabAnswers.BackColor = System.Drawing.Color.Transparent;
		this.tabAnswers.CanReorderTabs = true;
		this.tabAnswers.Controls.Add(this.tabControlPanel1);
		this.tabAnswers.Controls.Add(this.tabControlPanel3);
		this.tabAnswers.Controls.Add(this.tabControlPanel2);
		this.tabAnswers.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.tabAnswers.Location = new System.Drawing.Point(13, 261);
		this.tabAnswers.Name = "tabAnswers";
		this.tabAnswers.SelectedTabFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold);
		this.tabAnswers.SelectedTabIndex = 1;
		this.tabAnswers.Size = new System.Drawing.Size(518, 188);
		this.tabAnswers.Style = DevComponents.DotNetBar.eTabStripStyle.Metro;
		this.tabAnswers.TabIndex = 26;
		this.tabAnswers.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox;
		this.tabAnswers.Tabs.Add(this.tabItem1);
		this.tabAnswers.Tabs.Add(this.tabItem2);
		this.tabAnswers.Tabs.Add(this.tabItem3);
		this.tabAnswers.TabsVisible = false;
		this.tabAnswers.Text = "tabControl1";
		this.tabControlPanel3.Controls.Add(this.panel_multipleManyAnswer);
		this.tabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
		this.tabControlPanel3.Location = new System.Drawing.Point(0, 24);
		this.tabControlPanel3.Name = "tabControlPanel3";
		this.tabControlPanel3.Padding = new System.Windows.Forms.Padding(1);
		this.tabControlPanel3.Size = new System.Drawing.Size(518, 164);
		this.tabControlPanel3.Style.BackColor1.Color = System.Drawing.Color.FromArgb(255, 255, 255);
		this.tabControlPanel3.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
		this.tabControlPanel3.Style.BorderColor.Color = System.Drawing.Color.FromArgb(24, 24, 24);
		this.tabControlPanel3.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Top | DevComponents.DotNetBar.eBorderSide.Bottom;
		this.tabControlPanel3.Style.GradientAngle = 90;
		this.tabControlPanel3.TabIndex = 3;
		this.tabControlPanel3.TabItem = this.tabItem3;
		this.tabItem3.AttachedControl = this.tabControlPanel3;
		this.tabItem3.Name = "tabItem3";
		this.tabItem3.Text = "tabItem3";
		this.tabControlPanel1.Controls.Add(this.panel_writtenAnswer);
		this.tabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
		this.tabControlPanel1.Location = new System.Drawing.Point(0, 24);
		this.tabControlPanel1.Name = "tabControlPanel1";
		this.tabControlPanel1.Padding = new System.Windows.Forms.Padding(1);
		this.tabControlPanel1.Size = new System.Drawing.Size(518, 164);
		this.tabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(255, 255, 255);
		this.tabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
		this.tabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(24, 24, 24);
		this.tabControlPanel1.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Top | DevComponents.DotNetBar.eBorderSide.Bottom;
		this.tabControlPanel1.Style.GradientAngle = 90;
		this.tabControlPanel1.TabIndex = 1;
		this.tabControlPanel1.TabItem = this.tabItem1;
		this.tabItem1.AttachedControl = this.tabControlPanel1;
		this.tabItem1.Name = "tabItem1";
		this.tabItem1.Text = "tabItem1";
		this.tabControlPanel2.Controls.Add(this.panel_multipleOneAnswer);
		this.tabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
		this.tabControlPanel2.Location = new System.Drawing.Point(0, 24);
		this.tabControlPanel2.Name = "tabControlPanel2";
		this.tabControlPanel2.Padding = new System.Windows.Forms.Padding(1);
		this.tabControlPanel2.Size = new System.Drawing.Size(518, 164);
		this.tabControlPanel2.Style.BackColor1.Color = System.Drawing.Color.FromArgb(255, 255, 255);
		this.tabControlPanel2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
		this.tabControlPanel2.Style.BorderColor.Color = System.Drawing.Color.FromArgb(24, 24, 24);
		this.tabControlPanel2.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left | DevComponents.DotNetBar.eBorderSide.Top | DevComponents.DotNetBar.eBorderSide.Bottom;
		this.tabControlPanel2.Style.GradientAngle = 90;
		this.tabControlPanel2.TabIndex = 2;
		this.tabControlPanel2.TabItem = this.tabItem2;
		this.tabItem2.AttachedControl = this.tabControlPanel2;
		this.tabItem2.Name = "tabItem2";
		this.tabItem2.Text = "tabItem2";
		this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
		this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
		this.panelEx1.Controls.Add(this.lblNumberOfCorrectAnswers);
		this.panelEx1.Controls.Add(this.lblTimeRemaining);
		this.panelEx1.Controls.Add(this.lblTimeRemainingTitle);
		this.panelEx1.Controls.Add(this.tabAnswers);
		this.panelEx1.Controls.Add(this.lblQuestionHeader);
		this.panelEx1.Controls.Add(this.label_answerDesc);
		this.panelEx1.Controls.Add(this.richTextBox1);
		this.panelEx1.Controls.Add(this.button_prev);
		this.panelEx1.Controls.Add(this.label_QuestionNumber);
		this.panelEx1.Controls.Add(this.button_next);
		this.panelEx1.Controls.Add(this.textBox_name);
		this.panelEx1.Controls.Add(this.lblAnswerHeader);
		this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
		this.panelEx1.Location = new System.Drawing.Point(0, 0);
		this.panelEx1.Name = "panelEx1";
		this.panelEx1.Size = new System.Drawing.Size(540, 491);
		this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
		this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
		this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
		this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
		this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
		this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
		this.panelEx1.Style.GradientAngle = 90;
		this.panelEx1.TabIndex = 27;
		this.panelEx1.Click += new System.EventHandler(panelEx1_Click);
		this.lblNumberOfCorrectAnswers.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.lblNumberOfCorrectAnswers.AutoSize = true;
		this.lblNumberOfCorrectAnswers.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblNumberOfCorrectAnswers.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.lblNumberOfCorrectAnswers.Location = new System.Drawing.Point(431, 237);
		this.lblNumberOfCorrectAnswers.Name = "lblNumberOfCorrectAnswers";
		this.lblNumberOfCorrectAnswers.Size = new System.Drawing.Size(96, 17);
		this.lblNumberOfCorrectAnswers.TabIndex = 29;
		this.lblNumberOfCorrectAnswers.Text = "Answer Description";
		this.lblNumberOfCorrectAnswers.Visible = false;
		this.lblTimeRemaining.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
		this.lblTimeRemaining.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblTimeRemaining.Font = new System.Drawing.Font("Segoe UI", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.lblTimeRemaining.Location = new System.Drawing.Point(453, 18);
		this.lblTimeRemaining.Name = "lblTimeRemaining";
		this.lblTimeRemaining.PaddingRight = 3;
		this.lblTimeRemaining.Size = new System.Drawing.Size(74, 17);
		this.lblTimeRemaining.TabIndex = 28;
		this.lblTimeRemaining.Text = "Unlimited";
		this.lblTimeRemaining.TextAlignment = System.Drawing.StringAlignment.Far;
		this.lblTimeRemainingTitle.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
		this.lblTimeRemainingTitle.AutoSize = true;
		this.lblTimeRemainingTitle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblTimeRemainingTitle.Font = new System.Drawing.Font("Segoe UI", 12f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
		this.lblTimeRemainingTitle.Location = new System.Drawing.Point(312, 14);
		this.lblTimeRemainingTitle.Name = "lblTimeRemainingTitle";
		this.lblTimeRemainingTitle.Size = new System.Drawing.Size(138, 24);
		this.lblTimeRemainingTitle.TabIndex = 27;
		this.lblTimeRemainingTitle.Text = "Time Remaining: ";
		this.examTimer.Interval = 1000;
		this.examTimer.Tick += new System.EventHandler(examTimer_Tick);
		base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
		base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		base.Controls.Add(this.panelEx1);
		base.Name = "ExamTaker";
		base.Size = new System.Drawing.Size(540, 491);
		base.Load += new System.EventHandler(ExamTaker_Load);
		this.panel_multipleOneAnswer.ResumeLayout(false);
		this.panel_multipleOneAnswer.PerformLayout();
		this.panel_multipleManyAnswer.ResumeLayout(false);
		this.panel_multipleManyAnswer.PerformLayout();
		this.panel_writtenAnswer.ResumeLayout(false);
		((System.ComponentModel.ISupportInitialize)this.tabAnswers).EndInit();
		this.tabAnswers.ResumeLayout(false);
		this.tabControlPanel3.ResumeLayout(false);
		this.tabControlPanel1.ResumeLayout(false);
		this.tabControlPanel2.ResumeLayout(false);
		this.panelEx1.ResumeLayout(false);
		this.panelEx1.PerformLayout();
		this.ResumeLayout(false);
	}

	/// <summary>
	/// Raised from button_next_Click once the exam reports FinishedQuestions, after ExamComplete is
	/// set and the timer is stopped.
	/// </summary>
	public event DoneDelegate Done
	{
		// Synchronized add and remove lock on this instance, so handlers attached from other
		// threads do not lose each other's subscriptions.
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add
		{
			_doneHandler += value;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove
		{
			_doneHandler -= value;
		}
	}

	/// <summary>
	/// Raised once from examTimer_Tick when the elapsed seconds reach ExamDuration minutes, after
	/// the current answer is saved and ExamComplete is set.
	/// </summary>
	public event DoneDelegate TimeUp
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add
		{
			_timeUpHandler += value;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove
		{
			_timeUpHandler -= value;
		}
	}

	/// <summary>
	/// Raised after Next or Prev has loaded a different question. It is not raised by Start.
	/// </summary>
	public event DoneDelegate ChangedQuestion
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		add
		{
			_changedQuestionHandler += value;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		remove
		{
			_changedQuestionHandler -= value;
		}
	}

	public Exam TheExam
	{
		get
		{
			return _exam;
		}
		set
		{
			_exam = value;
		}
	}

	/// <summary>
	/// Serializes again on every read, so the XML reflects answers saved up to now. An answer still
	/// only on screen is not included until SetAnswer runs.
	/// </summary>
	public string SerializedString
	{
		get
		{
			SerializeExam();
			return _strSerialized;
		}
	}

	/// <summary>
	/// Setting it to true hides the time labels and disables every answer input. Setting it to
	/// false does not enable them here; the next GotoQuestion does.
	/// </summary>
	public bool TeacherEditingMode
	{
		get
		{
			return _bTeacherEditingMode;
		}
		set
		{
			_bTeacherEditingMode = value;
			lblTimeRemaining.Visible = !_bTeacherEditingMode;
			lblTimeRemainingTitle.Visible = !_bTeacherEditingMode;
			if (_bTeacherEditingMode)
			{
				textBox_writtenAnswer.Enabled = false;
				radioButton_answer1.Enabled = false;
				radioButton_answer2.Enabled = false;
				radioButton_answer3.Enabled = false;
				radioButton_answer4.Enabled = false;
				radioButton_answer5.Enabled = false;
				radioButton_answer6.Enabled = false;
				checkBox_answer1.Enabled = false;
				checkBox_answer2.Enabled = false;
				checkBox_answer3.Enabled = false;
				checkBox_answer4.Enabled = false;
				checkBox_answer5.Enabled = false;
				checkBox_answer6.Enabled = false;
			}
		}
	}

	/// <summary>
	/// Any exception from the exam, including _exam being null, yields an empty string.
	/// </summary>
	public string SerializedStringNoQuestion
	{
		get
		{
			try
			{
				return _exam.GetSerializedIgnoreQuestion();
			}
			catch
			{
				return "";
			}
		}
	}

	/// <summary>
	/// Stores the handler in the static field, so it applies to every ExamTaker instance, not just
	/// this one.
	/// </summary>
	public void SetExceptionHandlerDelegate(ExceptionHandlerDelegate del)
	{
		_ExceptionHandlerDelegate = del;
	}

	public static ExceptionHandlerDelegate GetExceptionHandlerDelegate()
	{
		return _ExceptionHandlerDelegate;
	}

	/// <summary>
	/// Every answer control is given its answer panel as Parent, so each tab shows only its own
	/// inputs.
	/// </summary>
	public ExamTaker()
	{
		try
		{
			InitializeComponent();
			textBox_writtenAnswer.Parent = panel_writtenAnswer;
			radioButton_answer1.Parent = panel_multipleOneAnswer;
			radioButton_answer2.Parent = panel_multipleOneAnswer;
			radioButton_answer3.Parent = panel_multipleOneAnswer;
			radioButton_answer4.Parent = panel_multipleOneAnswer;
			radioButton_answer5.Parent = panel_multipleOneAnswer;
			radioButton_answer6.Parent = panel_multipleOneAnswer;
			checkBox_answer1.Parent = panel_multipleManyAnswer;
			checkBox_answer2.Parent = panel_multipleManyAnswer;
			checkBox_answer3.Parent = panel_multipleManyAnswer;
			checkBox_answer4.Parent = panel_multipleManyAnswer;
			checkBox_answer5.Parent = panel_multipleManyAnswer;
			checkBox_answer6.Parent = panel_multipleManyAnswer;
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Pushes LanguageText into the headers, buttons and time label. It also resets the time text
	/// to the unlimited phrase, which the next timer tick overwrites if a countdown runs.
	/// </summary>
	public void RefreshControlText()
	{
		try
		{
			lblQuestionHeader.Text = LanguageText.Question_Phrase + ":";
			lblAnswerHeader.Text = LanguageText.Answer_Phrase + ":";
			lblTimeRemaining.Text = LanguageText.Unlimited_Phrase;
			lblTimeRemainingTitle.Text = LanguageText.TimeRemaining_Phrase;
			button_next.Text = LanguageText.Next_Phrase;
			button_prev.Text = LanguageText.Previous_Phrase;
			// Needs _exam and a current question; without them this throws after the other
			// captions are already set, and the exception goes to the handler.
			lblNumberOfCorrectAnswers.Text = LanguageText.NumberOfCorrectAnswers_Phrase + " " + correctAnswerCount(_exam.GetCurrentQuestion());
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Freezes painting, resets every input, fetches the next or previous question from the exam
	/// (bStart is passed through to the exam), and fills the tab matching its type. Answers are
	/// read back from each Answer's Selected flag, so revisiting a question restores the earlier
	/// choice.
	/// </summary>
	private void GotoQuestion(bool bGoToNextQuestion, bool bStart)
	{
		try
		{
			// Must be paired with the EndUpdate at the end of the try block, or the control stays
			// unpainted.
			BeginUpdate();
			if (_bTeacherEditingMode)
			{
				textBox_writtenAnswer.Enabled = false;
				radioButton_answer1.Enabled = false;
				radioButton_answer2.Enabled = false;
				radioButton_answer3.Enabled = false;
				radioButton_answer4.Enabled = false;
				radioButton_answer5.Enabled = false;
				radioButton_answer6.Enabled = false;
				checkBox_answer1.Enabled = false;
				checkBox_answer2.Enabled = false;
				checkBox_answer3.Enabled = false;
				checkBox_answer4.Enabled = false;
				checkBox_answer5.Enabled = false;
				checkBox_answer6.Enabled = false;
			}
			else
			{
				textBox_writtenAnswer.Enabled = true;
				radioButton_answer1.Enabled = true;
				radioButton_answer2.Enabled = true;
				radioButton_answer3.Enabled = true;
				radioButton_answer4.Enabled = true;
				radioButton_answer5.Enabled = true;
				radioButton_answer6.Enabled = true;
				checkBox_answer1.Enabled = true;
				checkBox_answer2.Enabled = true;
				checkBox_answer3.Enabled = true;
				checkBox_answer4.Enabled = true;
				checkBox_answer5.Enabled = true;
				checkBox_answer6.Enabled = true;
			}
			// Clears captions left from the previous question, so a control whose letter is absent
			// from PossibleAnswers shows no text.
			textBox_writtenAnswer.Text = "";
			radioButton_answer1.Text = "";
			radioButton_answer2.Text = "";
			radioButton_answer3.Text = "";
			radioButton_answer4.Text = "";
			radioButton_answer5.Text = "";
			radioButton_answer6.Text = "";
			checkBox_answer1.Text = "";
			checkBox_answer2.Text = "";
			checkBox_answer3.Text = "";
			checkBox_answer4.Text = "";
			checkBox_answer5.Text = "";
			checkBox_answer6.Text = "";
			Question currentQuestion = null;
			currentQuestion = ((!bGoToNextQuestion) ? _exam.GetPrevQuestion(bStart) : _exam.GetNextQuestion(bStart));
			label_QuestionNumber.Text = currentQuestion.QuestionNumber + "/" + _exam.NumQuestions;
			// The question body is stored as RTF and assigned directly; non-RTF text would make
			// the RichTextBox throw into the catch.
			richTextBox1.Rtf = currentQuestion.TheQuestion;
			switch (currentQuestion.QuestionType)
			{
			case EQuestionType.TYPE_WRITTEN:
				tabAnswers.SelectedTabIndex = 0;
				label_answerDesc.Text = LanguageText.AnswerDescription_WriteYourAnswer_Phrase;
				textBox_writtenAnswer.Text = currentQuestion.TheWrittenAnswer;
				break;
			case EQuestionType.TYPE_MULTIPLECHOICE_1:
				tabAnswers.SelectedTabIndex = 1;
				label_answerDesc.Text = LanguageText.AnswerDescription_SelectOneAnswer_Phrase;
				// Shows the first Count controls. Keys 'A' to 'F' map to controls 1 to 6 below, so
				// a question with 3 answers keyed A, B and C shows controls 1 to 3. Answers past
				// six, or keyed otherwise, are not shown.
				if (currentQuestion.PossibleAnswers.Count > 0)
				{
					radioButton_answer1.Visible = true;
				}
				else
				{
					radioButton_answer1.Visible = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 1)
				{
					radioButton_answer2.Visible = true;
				}
				else
				{
					radioButton_answer2.Visible = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 2)
				{
					radioButton_answer3.Visible = true;
				}
				else
				{
					radioButton_answer3.Visible = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 3)
				{
					radioButton_answer4.Visible = true;
				}
				else
				{
					radioButton_answer4.Visible = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 4)
				{
					radioButton_answer5.Visible = true;
				}
				else
				{
					radioButton_answer5.Visible = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 5)
				{
					radioButton_answer6.Visible = true;
				}
				else
				{
					radioButton_answer6.Visible = false;
				}
				foreach (KeyValuePair<char, Answer> item in currentQuestion.PossibleAnswers)
				{
					switch (item.Key)
					{
					case 'A':
						radioButton_answer1.Text = item.Value.TheAnswer;
						radioButton_answer1.Checked = item.Value.Selected;
						break;
					case 'B':
						radioButton_answer2.Text = item.Value.TheAnswer;
						radioButton_answer2.Checked = item.Value.Selected;
						break;
					case 'C':
						radioButton_answer3.Text = item.Value.TheAnswer;
						radioButton_answer3.Checked = item.Value.Selected;
						break;
					case 'D':
						radioButton_answer4.Text = item.Value.TheAnswer;
						radioButton_answer4.Checked = item.Value.Selected;
						break;
					case 'E':
						radioButton_answer5.Text = item.Value.TheAnswer;
						radioButton_answer5.Checked = item.Value.Selected;
						break;
					case 'F':
						radioButton_answer6.Text = item.Value.TheAnswer;
						radioButton_answer6.Checked = item.Value.Selected;
						break;
					}
				}
				break;
			case EQuestionType.TYPE_MULTIPLECHOICE_MANY:
			{
				tabAnswers.SelectedTabIndex = 2;
				label_answerDesc.Text = LanguageText.AnswerDescription_SelectMultipleAnswers_Phrase;
				// Only this question type shows the correct-answer count. Next and Prev hide it
				// again before moving.
				lblNumberOfCorrectAnswers.Visible = true;
				lblNumberOfCorrectAnswers.Text = LanguageText.NumberOfCorrectAnswers_Phrase + " " + correctAnswerCount(_exam.GetCurrentQuestion());
				if (currentQuestion.PossibleAnswers.Count > 0)
				{
					checkBox_answer1.Visible = true;
				}
				else
				{
					// Hidden boxes are unticked because button_next_Click counts ticked boxes
					// without looking at visibility.
					checkBox_answer1.Visible = false;
					checkBox_answer1.Checked = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 1)
				{
					checkBox_answer2.Visible = true;
				}
				else
				{
					checkBox_answer2.Visible = false;
					checkBox_answer2.Checked = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 2)
				{
					checkBox_answer3.Visible = true;
				}
				else
				{
					checkBox_answer3.Visible = false;
					checkBox_answer3.Checked = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 3)
				{
					checkBox_answer4.Visible = true;
				}
				else
				{
					checkBox_answer4.Visible = false;
					checkBox_answer4.Checked = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 4)
				{
					checkBox_answer5.Visible = true;
				}
				else
				{
					checkBox_answer5.Visible = false;
					checkBox_answer5.Checked = false;
				}
				if (currentQuestion.PossibleAnswers.Count > 5)
				{
					checkBox_answer6.Visible = true;
				}
				else
				{
					checkBox_answer6.Visible = false;
					checkBox_answer6.Checked = false;
				}
				foreach (KeyValuePair<char, Answer> item2 in currentQuestion.PossibleAnswers)
				{
					switch (item2.Key)
					{
					case 'A':
						checkBox_answer1.Text = item2.Value.TheAnswer;
						checkBox_answer1.Checked = item2.Value.Selected;
						break;
					case 'B':
						checkBox_answer2.Text = item2.Value.TheAnswer;
						checkBox_answer2.Checked = item2.Value.Selected;
						break;
					case 'C':
						checkBox_answer3.Text = item2.Value.TheAnswer;
						checkBox_answer3.Checked = item2.Value.Selected;
						break;
					case 'D':
						checkBox_answer4.Text = item2.Value.TheAnswer;
						checkBox_answer4.Checked = item2.Value.Selected;
						break;
					case 'E':
						checkBox_answer5.Text = item2.Value.TheAnswer;
						checkBox_answer5.Checked = item2.Value.Selected;
						break;
					case 'F':
						checkBox_answer6.Text = item2.Value.TheAnswer;
						checkBox_answer6.Checked = item2.Value.Selected;
						break;
					}
				}
				break;
			}
			}
			EndUpdate();
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Entry point after TheExam is set. With zero questions nothing is shown and no timer starts.
	/// </summary>
	public void Start()
	{
		try
		{
			if (_exam.NumQuestions == 0)
			{
				return;
			}
			// With a single question, the first Next press must already finish the exam, so the
			// button reads Done from the start.
			if (_exam.NumQuestions == 1)
			{
				button_next.Text = LanguageText.Done_Phrase;
			}
			GotoQuestion(bGoToNextQuestion: true, bStart: true);
			// A duration of zero or less means no countdown, and the time label keeps its
			// unlimited text.
			if (_exam.ExamDuration > 0)
			{
				examTimer.Start();
			}
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Lets the host save the on-screen answer, for example before reading SerializedString,
	/// without pressing Next.
	/// </summary>
	public void SetAnswerToCurrentQuestion()
	{
		SetAnswer();
	}

	/// <summary>
	/// Only the first call takes effect; calls are not counted, so one EndUpdate ends any number of
	/// BeginUpdate calls. Nothing happens before the window handle exists or while the control is
	/// hidden.
	/// </summary>
	public void BeginUpdate()
	{
		try
		{
			if (!m_PaintFrozen && IsHandleCreated && Visible)
			{
				SendMessage(Handle, WM_SETREDRAW, 0, 0);
				m_PaintFrozen = true;
			}
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	public void EndUpdate()
	{
		try
		{
			if (m_PaintFrozen)
			{
				SendMessage(Handle, WM_SETREDRAW, 1, 0);
				m_PaintFrozen = false;
				// Redraw was off while controls changed, so the whole control and its children are
				// invalidated to repaint them once.
				Invalidate(invalidateChildren: true);
			}
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Copies the on-screen answer into the current question's Answer objects by first clearing
	/// every Selected flag and then setting the chosen ones. It returns true when the question
	/// counts as answered; an exception returns false.
	/// </summary>
	private bool SetAnswer()
	{
		bool result = false;
		try
		{
			result = false;
			Question currentQuestion = _exam.GetCurrentQuestion();
			switch (currentQuestion.QuestionType)
			{
			case EQuestionType.TYPE_WRITTEN:
			{
				result = true;
				// The typed text is padded with spaces and line breaks become spaces, so every
				// word can be matched as " word ". For example "Paris\r\nLondon" becomes " Paris
				// London ", which contains " london ". A word followed by punctuation, such as
				// "Paris.", does not match.
				string text = (" " + textBox_writtenAnswer.Text + " ").Replace("\r\n", " ");
				foreach (KeyValuePair<char, Answer> item in currentQuestion.PossibleAnswers)
				{
					item.Value.Selected = false;
					// Case-insensitive with the current culture. Each possible answer found
					// anywhere in the text is marked Selected, so several can match at once.
					if (text.IndexOf(" " + item.Value.TheAnswer + " ", System.StringComparison.CurrentCultureIgnoreCase) != -1)
					{
						item.Value.Selected = true;
					}
				}
				// The raw text is kept too, so GotoQuestion can restore it. This type always
				// returns true, even for empty text.
				currentQuestion.TheWrittenAnswer = textBox_writtenAnswer.Text;
				break;
			}
			case EQuestionType.TYPE_MULTIPLECHOICE_1:
			{
				// Only the first checked radio in A-to-F order is used. If its letter is not a key
				// in PossibleAnswers, answer stays null and the question counts as unanswered.
				Answer answer = null;
				foreach (KeyValuePair<char, Answer> item2 in currentQuestion.PossibleAnswers)
				{
					item2.Value.Selected = false;
				}
				if (radioButton_answer1.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('A', out answer);
				}
				else if (radioButton_answer2.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('B', out answer);
				}
				else if (radioButton_answer3.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('C', out answer);
				}
				else if (radioButton_answer4.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('D', out answer);
				}
				else if (radioButton_answer5.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('E', out answer);
				}
				else if (radioButton_answer6.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('F', out answer);
				}
				if (answer != null)
				{
					answer.Selected = true;
					result = true;
				}
				break;
			}
			case EQuestionType.TYPE_MULTIPLECHOICE_MANY:
			{
				foreach (KeyValuePair<char, Answer> item3 in currentQuestion.PossibleAnswers)
				{
					item3.Value.Selected = false;
				}
				// Each ticked box whose letter exists in PossibleAnswers is marked. One valid tick
				// is enough for true.
				if (checkBox_answer1.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('A', out var value);
					if (value != null)
					{
						value.Selected = true;
						result = true;
					}
				}
				if (checkBox_answer2.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('B', out var value2);
					if (value2 != null)
					{
						value2.Selected = true;
						result = true;
					}
				}
				if (checkBox_answer3.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('C', out var value3);
					if (value3 != null)
					{
						value3.Selected = true;
						result = true;
					}
				}
				if (checkBox_answer4.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('D', out var value4);
					if (value4 != null)
					{
						value4.Selected = true;
						result = true;
					}
				}
				if (checkBox_answer5.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('E', out var value5);
					if (value5 != null)
					{
						value5.Selected = true;
						result = true;
					}
				}
				if (checkBox_answer6.Checked)
				{
					currentQuestion.PossibleAnswers.TryGetValue('F', out var value6);
					if (value6 != null)
					{
						value6.Selected = true;
						result = true;
					}
				}
				break;
			}
			}
			// A question saved without an answer (Prev, time up) counts as passed.
			currentQuestion.Pass = !result;
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
			result = false;
		}
		return result;
	}

	/// <summary>
	/// Writes the whole Exam object graph with XmlSerializer into _strSerialized. It needs Exam and
	/// its members to be XML-serializable, and failures go to the handler.
	/// </summary>
	public void SerializeExam()
	{
		try
		{
			XmlSerializer xmlSerializer = new XmlSerializer(typeof(Exam));
			StringWriter stringWriter = new StringWriter();
			xmlSerializer.Serialize(stringWriter, _exam);
			_strSerialized = stringWriter.ToString();
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Counts the answers flagged IsCorrect on the exam's current question; the q argument is
	/// overwritten with _exam.GetCurrentQuestion() before the loop.
	/// </summary>
	private int correctAnswerCount(Question q)
	{
		q = _exam.GetCurrentQuestion();
		int num = 0;
		foreach (KeyValuePair<char, Answer> item in q.PossibleAnswers)
		{
			if (item.Value.IsCorrect)
			{
				num++;
			}
		}
		return num;
	}

	/// <summary>
	/// Validates and saves the current answer, then either finishes the exam or moves forward.
	/// Every rejection returns before anything changes, so the taker stays on the same question.
	/// </summary>
	private void button_next_Click(object sender, System.EventArgs e)
	{
		try
		{
			Question currentQuestion = _exam.GetCurrentQuestion();
			if (currentQuestion.QuestionType == EQuestionType.TYPE_MULTIPLECHOICE_MANY)
			{
				int num = correctAnswerCount(currentQuestion);
				int num2 = 0;
				if (checkBox_answer1.Checked)
				{
					num2++;
				}
				if (checkBox_answer2.Checked)
				{
					num2++;
				}
				if (checkBox_answer3.Checked)
				{
					num2++;
				}
				if (checkBox_answer4.Checked)
				{
					num2++;
				}
				if (checkBox_answer5.Checked)
				{
					num2++;
				}
				if (checkBox_answer6.Checked)
				{
					num2++;
				}
				// Too many ticks are refused before SetAnswer, so nothing is saved. For example, 2
				// correct answers with 3 boxes ticked shows "Please select 2 of the options."
				if (num2 > num)
				{
					MessageBoxEx.Show(this, LanguageText.Msgbox_YouHaveSelectedTooManyAnswers + num + LanguageText.Msgbox_Answers, LanguageText.Msgbox_Title_Phrase_Too_Many_Answers, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}
			}
			// In teacher mode SetAnswer is not called at all, so the inputs are neither saved nor
			// required.
			if (!_bTeacherEditingMode && !SetAnswer())
			{
				MessageBoxEx.Show(this, LanguageText.Msgbox_YouHaventAnsweredCurrentQuestion_Phrase, LanguageText.Msgbox_Title_Phrase, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// Checked after saving, so the last answer is stored before the exam is marked
			// complete and Done is raised.
			if (_exam.FinishedQuestions)
			{
				// Comes from a hidden text box that nothing shown here fills, so it holds whatever
				// the host put in it.
				_exam.Examinee = textBox_name.Text;
				_exam.ExamComplete = true;
				examTimer.Stop();
				if (_doneHandler != null)
				{
					_doneHandler.Invoke();
				}
				return;
			}
			lblNumberOfCorrectAnswers.Visible = false;
			// Both branches move to the next question. The branch only changes the caption to Done
			// before moving, so the following press reaches the FinishedQuestions path.
			if (_exam.LastQuestion)
			{
				button_next.Text = LanguageText.Done_Phrase;
				GotoQuestion(bGoToNextQuestion: true, bStart: false);
			}
			else
			{
				GotoQuestion(bGoToNextQuestion: true, bStart: false);
			}
			if (_changedQuestionHandler != null)
			{
				_changedQuestionHandler.Invoke();
			}
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	private void ExamTaker_Load(object sender, System.EventArgs e)
	{
	}

	private void radioButton_answer1_CheckedChanged(object sender, System.EventArgs e)
	{
	}

	private void panelEx1_Click(object sender, System.EventArgs e)
	{
	}

	/// <summary>
	/// Saves the current answer without requiring one, then goes back. It does nothing when the
	/// exam reports FirstQuestion.
	/// </summary>
	private void button_prev_Click(object sender, System.EventArgs e)
	{
		try
		{
			if (!_exam.FirstQuestion)
			{
				lblNumberOfCorrectAnswers.Visible = false;
				// The result is ignored, so an unanswered question can be left backwards.
				SetAnswer();
				// Moving back means at least one question lies ahead, so the Done caption set on
				// the last question is reset.
				button_next.Text = LanguageText.Next_Phrase;
				GotoQuestion(bGoToNextQuestion: false, bStart: false);
				if (_changedQuestionHandler != null)
				{
					_changedQuestionHandler.Invoke();
				}
			}
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Counts one second per tick and shows the rounded-up minutes left. When the elapsed seconds
	/// reach the limit, it saves the current answer, completes the exam and raises TimeUp once,
	/// because the timer is stopped.
	/// </summary>
	private void examTimer_Tick(object sender, System.EventArgs e)
	{
		try
		{
			// The timer stops, but the rest of this tick still runs.
			if (_bTeacherEditingMode)
			{
				examTimer.Stop();
			}
			int num = _exam.ExamDuration * 60;
			// For a 1-minute exam num is 60. Ticks for elapsed 0 to 59 show the time left, and the
			// tick at elapsed 60 ends the exam, about 61 seconds after Start.
			if (_iExamSecondsSoFar < num)
			{
				lblTimeRemaining.Text = ConvertToTimeLeft(num - _iExamSecondsSoFar);
				_iExamSecondsSoFar++;
				return;
			}
			lblTimeRemaining.Text = LanguageText.TimeUp_Phrase;
			// Saves whatever is on screen, answered or not, before marking the exam complete.
			SetAnswer();
			_exam.ExamComplete = true;
			examTimer.Stop();
			if (_timeUpHandler != null)
			{
				_timeUpHandler.Invoke();
			}
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
		}
	}

	/// <summary>
	/// Formats remaining seconds as whole minutes plus one, or as hours and minutes once at least
	/// 60 whole minutes remain. On an exception it returns an empty string.
	/// </summary>
	private string ConvertToTimeLeft(int p_SecondsRemaining)
	{
		try
		{
			float num = 0f;
			int num2 = 0;
			float num3 = 0f;
			// Integer division happens before the value becomes a float. For 125 seconds this
			// gives 2, shown as "3min". For 60 seconds it gives 1, shown as "2min".
			num3 = p_SecondsRemaining / 60;
			if (num3 < 60f)
			{
				return System.Math.Floor(num3 + 1f) + "min";
			}
			// For 3700 seconds: 3700/60 is 61 minutes, so the hours are 1 and the leftover minutes
			// are 61 - 60 = 1. The result is "01hr 2min".
			num = p_SecondsRemaining / 60 / 60;
			num2 = int.Parse(System.Math.Floor(num).ToString());
			num3 = p_SecondsRemaining / 60 - num2 * 60;
			return num2.ToString("00") + "hr " + System.Math.Floor(num3 + 1f).ToString() + "min";
		}
		catch (System.Exception ex)
		{
			if (_ExceptionHandlerDelegate != null)
			{
				_ExceptionHandlerDelegate(ex);
			}
			return "";
		}
	}

	private void checkBox_answer1_CheckedChanged(object sender, System.EventArgs e)
	{
	}
}
