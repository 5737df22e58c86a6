/*
 * Edits one question: a text box for the question over a scrolling panel of choice rows, each row
 * a Panel holding a "txtChoice" box, a "chkAnswer" mark and a delete button. Subclasses change the
 * rows through the virtual row members. Setting Choices, OptionsAndAnswers or MaxChoices rebuilds
 * the rows through ShowChoices and AddRow, and GatherQuestionData reads them back into Choices,
 * Answer and OptionsAndAnswers. Edits to the question, a choice or a mark and row deletion raise
 * QuestionChanged; Add raises ChoiceAdded.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Layout and data shared by the question-type controls: the question box over a list of
    /// choice rows. Each row is a choice text with, by type, a mark for the correct answer and a
    /// delete button.
    /// </summary>
    public class QuestionTypeBase : UserControl, IQuestionType, IBrilanixControl
    {
        /// <summary>
        /// Height of each row panel and the step between rows, so the third row sits at y = 48
        /// before scrolling.
        /// </summary>
        protected const int RowHeight = 24;

        protected Label lblQuestion;
        protected TextBox txtQuestion;
        protected Label lblChoices;
        protected Panel pnlChoices;
        protected Button btnAdd;
        protected Label lblHelp;

        private XmlNode _xmlData = null;
        private List<string> _choices = new List<string>();
        private List<string> _answer = new List<string>();
        private Dictionary<string, bool> _optionsAndAnswers = new Dictionary<string, bool>();
        private string _answerText = string.Empty;
        private int _answerTextLength = 0;
        /// <summary>
        /// Default limit of five rows for the Add button.
        /// </summary>
        private int _maxChoices = 5;
        /// <summary>
        /// Only stored and returned; nothing in this class uses it.
        /// </summary>
        private int _tabIndex1 = 12;
        private bool _markCorrectAnswer = true;
        private bool _editMode = false;
        private bool _checkForAnswer = false;
        /// <summary>
        /// Nothing here sets this to false; GatherQuestionData resets it to true.
        /// </summary>
        private bool _doneChecking = true;
        private bool _blankChoice = false;
        /// <summary>
        /// Only stored and returned through CancelCliked.
        /// </summary>
        private bool _cancelClicked = false;

        public QuestionTypeBase()
        {
            InitializeComponent();
            btnAdd.Click += new EventHandler(btnAdd_Click);
            txtQuestion.Leave += new EventHandler(control_Changed);
            // Runs inside the base constructor, so a subclass's MinRows and CreateRow overrides
            // run before its own constructor body; FixedChoice therefore gets five empty rows from
            // the default MaxChoices.
            ShowChoices(new Dictionary<string, bool>());
        }

        private void InitializeComponent()
        {
            this.lblQuestion = new System.Windows.Forms.Label();
            this.txtQuestion = new System.Windows.Forms.TextBox();
            this.lblChoices = new System.Windows.Forms.Label();
            this.pnlChoices = new System.Windows.Forms.Panel();
            this.btnAdd = new System.Windows.Forms.Button();
            this.lblHelp = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblQuestion
            // 
            this.lblQuestion.AutoSize = true;
            this.lblQuestion.ForeColor = System.Drawing.Color.Brown;
            this.lblQuestion.Location = new System.Drawing.Point(4, 4);
            this.lblQuestion.Name = "lblQuestion";
            this.lblQuestion.Text = "Question Text";
            // 
            // txtQuestion
            // 
            this.txtQuestion.Location = new System.Drawing.Point(4, 21);
            this.txtQuestion.MaxLength = 300;
            this.txtQuestion.Multiline = true;
            this.txtQuestion.Name = "txtQuestion";
            this.txtQuestion.Size = new System.Drawing.Size(370, 60);
            this.txtQuestion.TabIndex = 0;
            // 
            // lblChoices
            // 
            this.lblChoices.AutoSize = true;
            this.lblChoices.ForeColor = System.Drawing.Color.Brown;
            this.lblChoices.Location = new System.Drawing.Point(4, 88);
            this.lblChoices.Name = "lblChoices";
            this.lblChoices.Text = "Choices";
            // 
            // pnlChoices
            // 
            this.pnlChoices.AutoScroll = true;
            this.pnlChoices.Location = new System.Drawing.Point(4, 105);
            this.pnlChoices.Name = "pnlChoices";
            this.pnlChoices.Size = new System.Drawing.Size(370, 175);
            this.pnlChoices.TabIndex = 1;
            // 
            // btnAdd
            // 
            this.btnAdd.BackColor = System.Drawing.Color.Transparent;
            this.btnAdd.BackgroundImage = Properties.Resources.buttonbg70x25;
            this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAdd.ForeColor = System.Drawing.Color.Black;
            this.btnAdd.Location = new System.Drawing.Point(4, 285);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(70, 25);
            this.btnAdd.TabIndex = 2;
            this.btnAdd.Text = "&Add";
            this.btnAdd.UseVisualStyleBackColor = false;
            // 
            // lblHelp
            // 
            this.lblHelp.Location = new System.Drawing.Point(80, 283);
            this.lblHelp.Name = "lblHelp";
            this.lblHelp.Size = new System.Drawing.Size(294, 30);
            this.lblHelp.Visible = false;
            // 
            // QuestionTypeBase
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblHelp);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.pnlChoices);
            this.Controls.Add(this.lblChoices);
            this.Controls.Add(this.txtQuestion);
            this.Controls.Add(this.lblQuestion);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "QuestionTypeBase";
            this.Size = new System.Drawing.Size(378, 314);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #region Events

        [Category("Brilanix Control")]
        public event EventHandler QuestionChanged;

        /// <summary>
        /// Raised after the Add button has added a row.
        /// </summary>
        [Category("Brilanix Control")]
        public event EventHandler ChoiceAdded;

        #endregion

        #region Properties

        public XmlNode XmlData
        {
            // The editor reads and writes the node itself; the control only keeps it.
            get { return _xmlData; }
            set { _xmlData = value; }
        }

        public string QuestionText
        {
            get { return txtQuestion.Text; }
            set { txtQuestion.Text = value; }
        }

        /// <summary>
        /// Choices, Answer and OptionsAndAnswers hold what was set or what GatherQuestionData last
        /// read. Setting Choices or OptionsAndAnswers rebuilds the rows.
        /// </summary>
        public List<string> Choices
        {
            get { return _choices; }
            set
            {
                // A null list becomes empty; every row is shown unmarked because Choices carries
                // no answers.
                _choices = value ?? new List<string>();
                List<KeyValuePair<string, bool>> items = new List<KeyValuePair<string, bool>>();
                foreach (string choice in _choices)
                    items.Add(new KeyValuePair<string, bool>(choice, false));
                ShowChoices(items);
            }
        }

        public List<string> Answer
        {
            get { return _answer; }
            // Setting Answer does not touch the rows.
            set { _answer = value ?? new List<string>(); }
        }

        public Dictionary<string, bool> OptionsAndAnswers
        {
            get { return _optionsAndAnswers; }
            set
            {
                _optionsAndAnswers = value ?? new Dictionary<string, bool>();
                // Rows are rebuilt with each key as the text and its value as the mark.
                ShowChoices(_optionsAndAnswers);
            }
        }

        public virtual string AnswerText
        {
            get { return _answerText; }
            set { _answerText = value; }
        }

        public virtual int AnswerTextLength
        {
            get { return _answerTextLength; }
            set { _answerTextLength = value; }
        }

        /// <summary>
        /// The Add button stops at this many rows.
        /// </summary>
        public int MaxChoices
        {
            get { return _maxChoices; }
            set
            {
                _maxChoices = value;
                // Current row texts and marks are read first so the rebuild keeps them; rows above
                // a lowered limit stay, and only Add is disabled by LayoutRows.
                ShowChoices(ReadRows());
            }
        }

        public int TabIndex1
        {
            get { return _tabIndex1; }
            set { _tabIndex1 = value; }
        }

        /// <summary>
        /// Shows or hides the answer marks of the rows.
        /// </summary>
        public bool MarkCorrectAnswer
        {
            get { return _markCorrectAnswer; }
            set
            {
                _markCorrectAnswer = value;
                // Rows without a "chkAnswer" control, such as FamilyQuestion rows, are skipped.
                foreach (Control row in pnlChoices.Controls)
                    if (row.Controls["chkAnswer"] != null)
                        row.Controls["chkAnswer"].Visible = value;
            }
        }

        public bool EditMode
        {
            get { return _editMode; }
            set { _editMode = value; }
        }

        public bool CheckForAnswer
        {
            get { return _checkForAnswer; }
            set { _checkForAnswer = value; }
        }

        public bool DoneChecking
        {
            get { return _doneChecking; }
            set { _doneChecking = value; }
        }

        public bool BlankChoice
        {
            get { return _blankChoice; }
            set { _blankChoice = value; }
        }

        public bool CancelCliked
        {
            get { return _cancelClicked; }
            set { _cancelClicked = value; }
        }

        #endregion

        #region Rows

        /// <summary>
        /// Rows shown when fewer choices are given.
        /// </summary>
        protected virtual int MinRows
        {
            // Types without choices override this with 0 so no empty rows are padded in.
            get { return frmQuestionEditor.DefaultOptionCount; }
        }

        /// <summary>
        /// The answer mark of a row: a RadioButton (one answer), a CheckBox (several) or none.
        /// </summary>
        protected virtual ButtonBase CreateMark()
        {
            // One correct answer by default; mark_CheckedChanged keeps only one radio checked
            // across rows.
            return new RadioButton();
        }

        protected virtual bool Deletable
        {
            get { return true; }
        }

        /// <summary>
        /// A row with its delete button; the caller adds the fields.
        /// </summary>
        protected Panel NewRow()
        {
            Panel row = new Panel();
            row.Size = new Size(350, RowHeight);
            Button btnDelete = new Button();
            btnDelete.Image = Properties.Resources.delete;
            btnDelete.Location = new Point(326, 0);
            btnDelete.Size = new Size(19, 20);
            // Types with a fixed row count hide it, so rows can only be emptied, not removed.
            btnDelete.Visible = Deletable;
            btnDelete.Click += new EventHandler(btnDelete_Click);
            row.Controls.Add(btnDelete);
            return row;
        }

        protected virtual Control CreateRow(string choice, bool answer)
        {
            Panel row = NewRow();
            TextBox txtChoice = new TextBox();
            txtChoice.Name = "txtChoice";
            txtChoice.Location = new Point(22, 0);
            txtChoice.Size = new Size(300, 20);
            txtChoice.Text = choice;
            txtChoice.Leave += new EventHandler(control_Changed);
            row.Controls.Add(txtChoice);
            // A subclass may return null for no mark; RowAnswer then reads the row as not correct.
            ButtonBase mark = CreateMark();
            if (mark != null)
            {
                mark.Name = "chkAnswer";
                mark.Location = new Point(3, 2);
                mark.Size = new Size(16, 16);
                mark.Visible = _markCorrectAnswer;
                // Any mark that is not a RadioButton is handled as a CheckBox.
                if (mark is RadioButton)
                {
                    (mark as RadioButton).Checked = answer;
                    (mark as RadioButton).CheckedChanged += new EventHandler(mark_CheckedChanged);
                }
                else
                {
                    (mark as CheckBox).Checked = answer;
                    (mark as CheckBox).CheckedChanged += new EventHandler(mark_CheckedChanged);
                }
                row.Controls.Add(mark);
            }
            return row;
        }

        protected virtual string RowChoice(Control row)
        {
            return row.Controls["txtChoice"].Text;
        }

        protected virtual bool RowAnswer(Control row)
        {
            // A missing mark gives null, which fails both type tests, so the answer is false.
            Control mark = row.Controls["chkAnswer"];
            if (mark is RadioButton)
                return (mark as RadioButton).Checked;
            return (mark is CheckBox) && (mark as CheckBox).Checked;
        }

        protected virtual bool RowIsBlank(Control row)
        {
            // Whitespace-only text counts as blank.
            return RowChoice(row).Trim().Length == 0;
        }

        /// <summary>
        /// A blank row is left out of the choices. Types that refuse blanks override this.
        /// </summary>
        protected virtual void BlankRow(Control row)
        {
        }

        /// <summary>
        /// Rebuilds the rows from the given choices, padded with empty rows up to MinRows.
        /// </summary>
        protected virtual void ShowChoices(IEnumerable<KeyValuePair<string, bool>> items)
        {
            // Clearing first means the given items fully replace the current rows.
            pnlChoices.Controls.Clear();
            foreach (KeyValuePair<string, bool> item in items)
                AddRow(item.Key, item.Value);
            // With MinRows 4 and two items, two empty rows are added, giving four.
            while (pnlChoices.Controls.Count < MinRows)
                AddRow(string.Empty, false);
        }

        protected Control AddRow(string choice, bool answer)
        {
            Control row = CreateRow(choice, answer);
            // Tab order follows the order in which rows were added.
            row.TabIndex = pnlChoices.Controls.Count;
            pnlChoices.Controls.Add(row);
            // Laid out after each row so positions and the Add button's state stay current.
            LayoutRows();
            return row;
        }

        private List<KeyValuePair<string, bool>> ReadRows()
        {
            List<KeyValuePair<string, bool>> items = new List<KeyValuePair<string, bool>>();
            // Unlike GatherQuestionData, blank and repeated rows are kept.
            foreach (Control row in pnlChoices.Controls)
                items.Add(new KeyValuePair<string, bool>(RowChoice(row), RowAnswer(row)));
            return items;
        }

        protected void LayoutRows()
        {
            for (int i = 0; i < pnlChoices.Controls.Count; i++)
                pnlChoices.Controls[i].Location = new Point(0, i * RowHeight + pnlChoices.AutoScrollPosition.Y);
            // Add stays enabled only while there are fewer rows than MaxChoices.
            btnAdd.Enabled = pnlChoices.Controls.Count < _maxChoices;
        }

        #endregion

        public virtual void GatherQuestionData()
        {
            // Fresh collections, so lists handed out earlier by the getters are left as they were.
            _choices = new List<string>();
            _answer = new List<string>();
            _optionsAndAnswers = new Dictionary<string, bool>();
            _doneChecking = true;
            _blankChoice = false;
            foreach (Control row in pnlChoices.Controls)
            {
                if (RowIsBlank(row))
                {
                    // Hook for types that refuse blanks; FixedChoice sets BlankChoice here.
                    BlankRow(row);
                    continue;
                }
                // The choices become dictionary keys, so a repeated choice is kept once.
                string choice = RowChoice(row);
                // Rows "A", "B", "A" give the choices "A" and "B"; the third row's mark is
                // ignored.
                if (_optionsAndAnswers.ContainsKey(choice))
                    continue;
                bool answer = RowAnswer(row);
                _choices.Add(choice);
                // Answer gets "1" or "0" at the same index as the choice in Choices.
                _answer.Add(answer ? "1" : "0");
                _optionsAndAnswers.Add(choice, answer);
            }
        }

        protected void OnQuestionChanged()
        {
            if (QuestionChanged != null)
                QuestionChanged(this, EventArgs.Empty);
        }

        protected void control_Changed(object sender, EventArgs e)
        {
            OnQuestionChanged();
        }

        private void mark_CheckedChanged(object sender, EventArgs e)
        {
            // Rows sit in separate panels, so a checked radio clears the others itself.
            if (sender is RadioButton && (sender as RadioButton).Checked)
                foreach (Control row in pnlChoices.Controls)
                {
                    // Unchecking another radio raises its own CheckedChanged and so another
                    // QuestionChanged; that radio is not checked, so the clearing loop does not
                    // run again.
                    RadioButton mark = row.Controls["chkAnswer"] as RadioButton;
                    if (mark != null && mark != sender)
                        mark.Checked = false;
                }
            OnQuestionChanged();
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            // The sender is the delete button, whose Parent is its row panel.
            pnlChoices.Controls.Remove((sender as Control).Parent);
            // Relayout closes the gap left by the row and can re-enable Add.
            LayoutRows();
            OnQuestionChanged();
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // Guards a click even though LayoutRows disables Add at the limit.
            if (pnlChoices.Controls.Count >= _maxChoices)
                return;
            Control row = AddRow(string.Empty, false);
            // Focus goes to the row's first TextBox, which is the choice text.
            foreach (Control c in row.Controls)
                if (c is TextBox)
                {
                    c.Focus();
                    break;
                }
            // Adding a row raises only ChoiceAdded, not QuestionChanged.
            if (ChoiceAdded != null)
                ChoiceAdded(this, e);
        }
    }
}
