/*
 * An editor window that binds to one question XML element and changes it in place. The element is
 * either an existing question handed in through XmlData or a template picked from
 * QuestionTemplatesNode. The type chosen in cmbQuestionType decides which question control
 * CreateControls places in grpMain. GetQuestionDataFromXml then lays out the side fields and
 * copies the node's attributes and CDATA children (text, choices, answers, lookup, hint, feedback)
 * into that control and the text boxes. Edits go back through cntrl_QuestionChanged and
 * btnOk_Click into FixQuestion and UpdateNode, which write straight into the bound node, so Cancel
 * restores it from the deep clone taken in Load. Option properties read during the build only
 * count if they are set before XmlData, because the XmlData setter builds the control at once.
 */
namespace GardaTia.UI
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Xml;
    using GardaTia.UI.Controls;
    using GardaTia.Resources;

    /// <summary>
    /// Represents the question editor window.
    /// </summary>
    public partial class frmQuestionEditor : Form
    {
        /// <summary>
        /// Represents the data to load for question text in case of editing the existing question.
        /// </summary>
        private XmlNode _xmlData = null;

        /// <summary>
        /// Template element used when no existing question is bound. It is chosen in
        /// frmQuestionEditor_Load, fed to the new control in CreateControls, and is the node
        /// FixQuestion writes to when _xmlData is null.
        /// </summary>
        private XmlNode _dummyNode = null;

        private List<string> questionTypes = null;

        /// <summary>
        /// Deep clone of _xmlData taken at load. CancelChanges copies its values back over the live
        /// node, because edits are written into _xmlData while the form is open.
        /// </summary>
        private XmlNode _originalNode = null;

        public static int DefaultOptionCount = 2;

        private List<string> _groups = null;

        /// <summary>
        /// Holds template children, each with a "type" attribute. It must be set whenever _xmlData
        /// is null, because frmQuestionEditor_Load walks its children without a null check.
        /// </summary>
        private XmlNode _questionTemplatesNode = null;
        /// <summary>
        /// When false, GetQuestionDataFromXml hides the feedback, hint and lookup fields and
        /// reflows the form, and btnOk_Click skips the "select the correct answer" check.
        /// </summary>
        private bool _markAnswer = true;
        private bool _showScore = false;
        private bool _showQuesDiff = false;
        private bool _quesSetScore = false;
        private bool _showQuestionType = true;
        /// <summary>
        /// Caption that replaces lblDiffLevel's text when it is not empty; applied at the end of
        /// GetQuestionDataFromXml.
        /// </summary>
        private string _DifficultyLevelText = string.Empty;
        /// <summary>
        /// Caption that replaces lblQuesScore's text when it is not empty; applied the same way as
        /// the difficulty caption.
        /// </summary>
        private string _QuestionScoreText = string.Empty;
        /// <summary>
        /// One-shot layout flag. CreateControls sets it when it builds a FamilyQuestion, and
        /// GetQuestionDataFromXml clears it after using it, so it affects only that one build.
        /// </summary>
        private bool _isFunFamily = false;
        private string _activityName = string.Empty;
        /// <summary>
        /// Last question type accepted by cmbQuestionType_SelectedIndexChanged. QuestionTypeChanged
        /// selects it again when a switch away from an unfinished question is refused.
        /// </summary>
        string SelectedItem = string.Empty;
        /// <summary>
        /// Guards the re-entry that happens when QuestionTypeChanged sets
        /// cmbQuestionType.SelectedItem itself. While false, the nested change event skips
        /// gathering data a second time.
        /// </summary>
        bool checkAgain = true;
        /// <summary>
        /// Null until cntrl_QuestionChanged first gathers data. QuestionTypeChanged treats null as
        /// permission to rebuild the editor.
        /// </summary>
        private bool? _doneChecking = null;
        /// <summary>
        /// Set in the same step as _doneChecking, so it has a value whenever _doneChecking has one.
        /// </summary>
        private bool? _blankChoice = null;
        /// <summary>
        /// Decides whether FormClosing asks to save. It is cleared by a passing OK and by the
        /// Cancel handler, so only other closes with a Cancel result show the prompt.
        /// </summary>
        private bool _checkForClose = true;
        /// <summary>
        /// Set once a node is bound (Parse, or a template chosen in Load). After that, a type
        /// switch first pushes the current control's data into the node.
        /// </summary>
        private bool updateQuestion = false;
        /// <summary>
        /// Passed to every question control built by CreateControls. Changing it later has no
        /// effect until the next rebuild.
        /// </summary>
        private int _maxChoices = 5;

        public frmQuestionEditor()
        {
            // Builds the designer controls and wires the Load, FormClosing, HelpButtonClicked,
            // button and text box handlers that the rest of the class depends on.
            this.InitializeComponent();
            // On Mono a button's DialogResult closes the form before its Click handler runs, so
            // FormClosing would ask to save before btnCancel_Click clears _checkForClose; the
            // handler sets the result itself.
            this.btnCancel.DialogResult = DialogResult.None;
        }

        /// <summary>
        /// Runs after XmlData or QuestionTemplatesNode has been set. It configures help, relabels
        /// the form for the ExpressBrainstorm activity, disables type switching where it is not
        /// allowed, and either snapshots the existing node or picks a template for a new question.
        /// </summary>
        private void frmQuestionEditor_Load(object sender, EventArgs e)
        {
            // The help file path is the common path, a Help folder, and the file name from the
            // Help_File resource; frmQuestionEditor_HelpButtonClicked opens a topic in it.
            hlpBrilanix.HelpNamespace = ResourceHandler.CommonPath + "\\Help\\" + ResourceHandler.GetString("Help_File");

            // Activity names are compared by lowercased prefix, so any CurrentActivity that begins
            // with the ExpressBrainstorm resource text matches, whatever its case.
            if (ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
            {
                // Controls[4] is grpMain, by the order in which the designer adds controls, and
                // Controls[0] inside it is the question control. Its sixth child gets the
                // alternate question wording plus " Text".
                this.Controls[4].Controls[0].Controls[5].Text = ResourceHandler.GetString("AlternateQuesText") + " Text";
                this.Text = ResourceHandler.GetString("AlternateQuesText") + " Editor";
            }

            // With zero or one type in the list there is nothing to switch to, so the handler is
            // detached and later selection changes no longer rebuild the editor.
            if (!(cmbQuestionType.Items.Count > 1))
            {
                // Removing a newly built delegate works because delegates compare equal by target
                // and method, so this detaches the handler the designer attached.
                this.cmbQuestionType.SelectedIndexChanged -= new EventHandler(this.cmbQuestionType_SelectedIndexChanged);
            }

            // ItDepends activities also keep their first question type. The handler is detached
            // here as well, so changing the selection does nothing.
            if (ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ItDepends").ToLower()))
            {
                this.cmbQuestionType.SelectedIndexChanged -= new EventHandler(this.cmbQuestionType_SelectedIndexChanged);
            }

            // A bound question means editing; otherwise a template is chosen and becomes the node
            // that edits are written into.
            if (this._xmlData != null)
            {
                // XmlNode.Clone copies the node and its whole subtree, so the CDATA children and
                // attributes can be restored later by CancelChanges.
                this._originalNode = this._xmlData.Clone(); // Clone created to implement the cancel button implementation
            }
            else
            {
                // cmbQuestionType.SelectedItem must be non-null here, since its text is split to
                // find the template.
                foreach (XmlNode templateNode in this._questionTemplatesNode.ChildNodes)
                {
                    // Matches on the first word of the selected type. For example, "Sequencing
                    // Question" gives "Sequencing", and a template whose type begins with it is
                    // taken. The loop does not stop, so the last match in document order wins.
                    if (templateNode.Attributes["type"].Value.StartsWith(this.cmbQuestionType.SelectedItem.ToString().Split(" ".ToCharArray())[0]))
                        _dummyNode = templateNode;
                }

                // Fallback when no type matched. _dummyNode is null only on the first pass, so the
                // first template child is kept and later ones are skipped.
                foreach (XmlNode templateNode in this._questionTemplatesNode.ChildNodes)
                {
                    if (this._dummyNode == null)
                    {
                        this._dummyNode = templateNode;
                    }
                }
                // Marks the template as bound, so a later type switch saves the current control's
                // data into it before the control is replaced.
                this.updateQuestion = true;
            }
        }

        /// <summary>
        /// The new type is stored only after QuestionTypeChanged returns, so during that call
        /// SelectedItem still holds the previous type and can be used to revert.
        /// </summary>
        private void cmbQuestionType_SelectedIndexChanged(object sender, EventArgs e)
        {
            this.QuestionTypeChanged();
            SelectedItem = this.cmbQuestionType.SelectedItem.ToString();
        }

        /// <summary>
        /// Switches the editor to the selected type. If a node is bound, it first asks the current
        /// control to check its answer and pushes its data into the node. The old control is then
        /// replaced only if the gathered state allows it; otherwise the previous type is selected
        /// again.
        /// </summary>
        private void QuestionTypeChanged()
        {
            if (updateQuestion)
            {
                foreach (Control control in this.grpMain.Controls)
                {
                    // CheckForAnswer is set on the outgoing control before its data is gathered,
                    // so its DoneChecking and BlankChoice reflect a full check.
                    if (control is IQuestionType)
                        (control as IQuestionType).CheckForAnswer = true;
                }
                // Skipped during the nested change event raised by the revert below, so data is
                // not gathered twice for one refused switch.
                if (checkAgain)
                    cntrl_QuestionChanged(null, null);
            }
            // Rebuild when nothing has been gathered yet, when the control reports it is done, or
            // when it reports a blank choice. _blankChoice.Value is read only when _doneChecking
            // has a value and is false, and both are set together.
            if (!_doneChecking.HasValue || _doneChecking.Value || _blankChoice.Value)
            {
                foreach (Control control in this.grpMain.Controls)
                {
                    // The outgoing control is detached from the panel and disposed before
                    // CreateControls adds the control for the new type.
                    this.grpMain.Controls.Remove(control);
                    control.Dispose();
                }
                this.CreateControls(this.grpMain);
                // Restored in case a nested revert left it false.
                checkAgain = true;
            }
            else
            {
                // Cleared so that the change event raised by setting SelectedItem below does not
                // call cntrl_QuestionChanged again.
                checkAgain = false;
                // Selecting the stored type raises SelectedIndexChanged once more. The nested call
                // again finds the control not done, and its own revert is a no-op because that
                // item is already selected.
                cmbQuestionType.SelectedItem = SelectedItem;
                checkAgain = true;
            }
        }

        /// <summary>
        /// Shared Leave handler of the feedback, hint, lookup and score text boxes. Leaving one
        /// writes the current state into the bound node at once.
        /// </summary>
        private void txt_Leave(object sender, EventArgs e)
        {
            cntrl_QuestionChanged(null, null);
        }

        /// <summary>
        /// Live save path, used by the control's QuestionChanged event, by text box Leave and by
        /// type switches. It gathers data from a question control of the four listed types, records
        /// the check state, writes it through FixQuestion and raises Changed. Other question types
        /// are written only when OK is pressed.
        /// </summary>
        private void cntrl_QuestionChanged(object sender, EventArgs e)
        {
            foreach (Control control in this.grpMain.Controls)
            {
                if (control is IQuestionType)
                {
                    IQuestionType question = control as IQuestionType;
                    if (question is MCMAType || question is MCQType || question is TrueOrFalse || question is FamilyQuestion)
                    {
                        question.GatherQuestionData();
                        // Stored so that QuestionTypeChanged can decide whether the user may
                        // switch away from this question.
                        _doneChecking = question.DoneChecking;
                        _blankChoice = question.BlankChoice;
                        this.FixQuestion(question);
                        // Raised after every live write, with null event arguments, once per
                        // matching control in the panel.
                        if (Changed != null)
                            Changed(this, null);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the node data for question editor control.
        /// </summary>
        public XmlNode OriginalNode
        {
            // Exposes the load-time clone. Replacing it changes what CancelChanges restores.
            get { return this._originalNode; }
            set { this._originalNode = value; }
        }

        /// <summary>
        /// Gets or sets the template node data which is used for updation of question template node
        /// </summary>
        public XmlNode DummyNode
        {
            get { return _dummyNode; }
            set { _dummyNode = value; }
        }

        public bool MarkAnswer
        {
            get { return _markAnswer; }
            set { _markAnswer = value; }
        }

        public bool ShowScore
        {
            get { return _showScore; }
            set { _showScore = value; }
        }

        public bool ShowQuesDifflevel
        {
            get { return _showQuesDiff; }
            set { _showQuesDiff = value; }
        }

        public bool ShowQuesSetScore
        {
            get { return _quesSetScore; }
            set { _quesSetScore = value; }
        }

        public string DifficultyLevelText
        {
            get { return _DifficultyLevelText; }
            set { _DifficultyLevelText = value; }
        }

        public string QuestionScoreText
        {
            get { return _QuestionScoreText; }
            set { _QuestionScoreText = value; }
        }

        public bool ShowQuestionType
        {
            get { return _showQuestionType; }
            set { _showQuestionType = value; }
        }

        public XmlNode QuestionTemplatesNode
        {
            get { return _questionTemplatesNode; }
            set { _questionTemplatesNode = value; }
        }

        public List<string> Groups
        {
            get { return _groups; }
            set { _groups = value; }
        }

        /// <summary>
        /// Raised from cntrl_QuestionChanged after the bound node has been updated.
        /// </summary>
        public event EventHandler Changed;

        public XmlNode XmlData
        {
            get { return this._xmlData; }
            // Null is ignored and the previous node is kept. A non-null node is parsed at once,
            // which selects its type and builds the matching control.
            set
            {
                // Parse reads the "genre" attribute without a check, so the node must carry it.
                if (value != null)
                {
                    this._xmlData = value;
                    this.Parse();
                }
            }
        }

        /// <summary>
        /// Reads back the combo's data source. It returns null if the source was never set or is
        /// not a List&lt;string&gt;.
        /// </summary>
        public List<string> QuestionTypes
        {
            get
            {
                return this.cmbQuestionType.DataSource as List<string>;
            }

            set
            {
                // Binding a new data source can raise SelectedIndexChanged and so build a control.
                // Null instead hides the combo and leaves its items as they were.
                if (value != null)
                    this.cmbQuestionType.DataSource = value;
                else cmbQuestionType.Visible = false;
            }
        }

        public List<string> QuestionDifficultyLevel
        {
            get
            {
                return this.cmbQuesDiffLevel.DataSource as List<string>;
            }

            set
            {
                // Same rule as QuestionTypes. Null hides the difficulty combo, and UpdateNode then
                // writes DifficultyLevel only if an item is selected.
                if (value != null)
                    this.cmbQuesDiffLevel.DataSource = value;
                else cmbQuesDiffLevel.Visible = false;
            }
        }

        /// <summary>
        /// Copied into the question control in CreateControls, so it must be set before XmlData or
        /// before the type is selected to take effect.
        /// </summary>
        public int MaxChoices
        {
            get
            {
                return this._maxChoices;
            }
            set
            {
                this._maxChoices = value;
            }
        }

        /// <summary>
        /// Validates the question control and, if it passes, writes it into the bound node and
        /// closes with OK. Only the first IQuestionType in the panel is checked; every path through
        /// it ends in a break. A failed check shows a message, sets doneChecking to false and
        /// leaves the form open.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Starts true so that a panel holding no question control closes with OK without
            // writing anything.
            bool doneChecking = true;
            bool blankChoice = false;

            foreach (Control control in this.grpMain.Controls)
            {
                if (control is IQuestionType)
                {
                    IQuestionType question = control as IQuestionType;
                    // GatherQuestionData must run first; the properties read below are only
                    // refreshed by it.
                    question.GatherQuestionData();
                    doneChecking = question.DoneChecking;
                    blankChoice = question.BlankChoice;

                    // When the control reports it is not done, the field checks are skipped and
                    // only the blank-choice test below can add a message. The form stays open
                    // either way.
                    if (doneChecking)
                    {
                        if (string.IsNullOrEmpty(question.QuestionText.Trim()))
                        {
                            MessageBox.Show("Please enter the Question Text.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                            doneChecking = false;
                            break;
                        }

                        if (question is DescriptiveAnswer)
                        {
                            if (string.IsNullOrEmpty(question.AnswerText.Trim()))
                            {
                                MessageBox.Show("Please enter the Answer Text.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                doneChecking = false;
                                break;
                            }
                        }

                        // Choice-based types need at least two options. For example, an
                        // OptionsAndAnswers with one entry fails here before the answer check is
                        // reached.
                        if (question is MCMAType || question is MCQType || question is TrueOrFalse)
                        {
                            if (!(question.OptionsAndAnswers.Count > 1))
                            {
                                MessageBox.Show("Please provide atleast 2 choices and correct answer for this question.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                doneChecking = false;
                                break;
                            }
                            // Answer holds one "0" or "1" per choice, so ["0","0","0"] fails while
                            // ["0","1","0"] passes. The check applies only when MarkAnswer is
                            // true.
                            if (!question.Answer.Contains("1") && _markAnswer)
                            {
                                MessageBox.Show("Please select the correct answer for this question.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                doneChecking = false;
                                break;
                            }
                        }

                        if (question is FamilyQuestion)
                        {
                            if (!(question.Choices.Count > 1))
                            {
                                MessageBox.Show("Please provide atleast 2 choices for this question.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                doneChecking = false;
                                break;
                            }
                            // FamilyQuestion choices carry three parts joined by "*__*": text,
                            // label and score. For example, "Red*__*A*__*3" splits into "Red", "A"
                            // and "3".
                            string[] choiceSplitter = new string[] { "*__*" };
                            // Stops at the first incomplete choice and reports its 1-based
                            // position, so a blank label on the second choice gives "choice 2".
                            for (int i = 0; i < question.Choices.Count; i++)
                            {
                                string[] choiceParts = question.Choices[i].Split(choiceSplitter, StringSplitOptions.None);
                                if (choiceParts[0].Trim().Equals(string.Empty))
                                {
                                    MessageBox.Show("Please provide choice text for choice " + (i + 1) + ".", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                    doneChecking = false;
                                    break;
                                }
                                if (choiceParts[1].Trim().Equals(string.Empty))
                                {
                                    MessageBox.Show("Please provide choice label for choice " + (i + 1) + ".", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                    doneChecking = false;
                                    break;
                                }
                                if (choiceParts[2].Trim().Equals(string.Empty))
                                {
                                    MessageBox.Show("Please provide choice score for choice " + (i + 1) + ".", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                    doneChecking = false;
                                    break;
                                }
                            }
                        }

                        // Sequencing questions need two or more items, but no correct answer is
                        // marked.
                        if (question is SequencingType)
                        {
                            if (!(question.OptionsAndAnswers.Count > 1))
                            {
                                MessageBox.Show("Please provide atleast 2 choices for this question.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                doneChecking = false;
                                break;
                            }
                        }

                        // A FixedChoice with an empty choice is refused. blankChoice is cleared so
                        // the message after this block is not shown a second time.
                        if (question is FixedChoice)
                        {
                            if (blankChoice)
                            {
                                MessageBox.Show(ResourceHandler.GetString("BlankChoice"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                blankChoice = false;
                                doneChecking = false;
                                break;
                            }
                        }

                        // The score box is required only when ShowScore is on. Its KeyPress
                        // handler already limits typed input to digits, with at most 3 characters.
                        if (ShowScore)
                        {
                            if (string.IsNullOrEmpty(txtQuesScore.Text))
                            {
                                MessageBox.Show("Please provide the question score for this question.", ResourceHandler.ApplicationName, MessageBoxButtons.OK);
                                txtQuesScore.Focus();
                                doneChecking = false;
                                break;
                            }
                        }

                        // All checks passed, so the gathered data is written into _xmlData, or
                        // into the template when no node was bound. The break ends the scan after
                        // this first control.
                        this.FixQuestion(question);
                        break;
                    }

                    // Reached when the control reported it was not done. A blank choice gets its
                    // own message; otherwise the form simply stays open.
                    if (blankChoice)
                    {
                        MessageBox.Show(ResourceHandler.GetString("BlankChoice"), ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        blankChoice = false;
                        doneChecking = false;
                        break;
                    }
                }
            }

            if (doneChecking)
            {
                // This is cleared only when the checks pass, so that the Close call below does not
                // bring up the save prompt in FormClosing, while a refused OK still leaves it.
                this._checkForClose = false;
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        /// <summary>
        /// Restores the bound node from the load-time clone, then closes and disposes the form.
        /// _originalNode is set only when an existing node was bound, so for a new question the
        /// restore does nothing.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.CancelChanges(this._originalNode);
            // Cleared before DialogResult and Dispose, so FormClosing does not ask to save while
            // the form goes down.
            this._checkForClose = false;
            this.DialogResult = DialogResult.Cancel;
            this.Dispose();
            GC.Collect();
        }

        /// <summary>
        /// Called from the XmlData setter. Nodes whose genre is "questionitem", in any case, select
        /// their type and get a fresh question control. Other genres are stored but build nothing.
        /// </summary>
        private void Parse()
        {
            if ((this._xmlData.Attributes["genre"].Value).ToLower().Equals("questionitem"))
            {
                // The type attribute must equal one of the combo's items for the selection to
                // change. Setting it may already raise SelectedIndexChanged and build a control
                // before updateQuestion is set.
                this.cmbQuestionType.SelectedItem = this._xmlData.Attributes["type"].Value;
                // Set after the selection so that any change event raised above did not push the
                // empty starting state into the node.
                this.updateQuestion = true;

                foreach (Control control in this.grpMain.Controls)
                {
                    this.grpMain.Controls.Remove(control);
                }
                // Builds the control for the selected type with _xmlData now set, so it is filled
                // from the node's content.
                this.CreateControls(this.grpMain);
            }
        }

        /// <summary>
        /// Builds the question control for the selected type, feeds it the bound node or the
        /// template, fills it through GetQuestionDataFromXml and resizes the panel and form to fit.
        /// An unknown type leaves the panel empty.
        /// </summary>
        private void CreateControls(Panel parent)
        {
            lock (this)
            {
                SequencingType sequencingType = null;
                IQuestionType cntrl = null;

                // The case labels are lowercase, so the comparison ignores the case of the combo
                // item's text.
                switch (this.cmbQuestionType.SelectedItem.ToString().ToLower())
                {
                    case "multiple choice question":
                        // In the ItDepends, LetsOpine, BrainstormAndSequence and ExpressBrainstorm
                        // activities, this type and the true-or-false, fun family and text input
                        // types below are all built as a SequencingType headed "Choices".
                        if (!ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ItDepends").ToLower()) &&
                            !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("LetsOpine").ToLower()) &&
                            !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("BrainstormAndSequence").ToLower()) &&
                            !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
                        {
                            cntrl = new MCQType();
                            (cntrl as MCQType).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        }
                        else
                        {
                            cntrl = new SequencingType();
                            sequencingType = cntrl as SequencingType;
                            sequencingType.ChoicesHeaderText = "Choices";
                            sequencingType.HelpMessage = ResourceHandler.GetString("SequencingTypeHelpMessage");
                        }
                        break;

                    case "multiple choice multiple answer question":
                        if (!ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ItDepends").ToLower()) &&
                            !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("LetsOpine").ToLower()) &&
                            !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("BrainstormAndSequence").ToLower()) &&
                            !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
                        {
                            cntrl = new MCMAType();
                            (cntrl as MCMAType).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        }
                        else
                        {
                            cntrl = new SequencingType();
                            sequencingType = cntrl as SequencingType;
                            sequencingType.ChoicesHeaderText = "Choices";
                            sequencingType.HelpMessage = ResourceHandler.GetString("SequencingTypeHelpMessage");
                        }
                        break;

                    // Sequencing questions show "Correct Sequence" above their items, except in
                    // RaiseHands activities, where the header is "Choices".
                    case "sequencing question":
                        cntrl = new SequencingType();
                        sequencingType = cntrl as SequencingType;
                        if (ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("RaiseHands").ToLower()))
                            sequencingType.ChoicesHeaderText = "Choices";
                        else
                            sequencingType.ChoicesHeaderText = "Correct Sequence";
                        sequencingType.HelpMessage = ResourceHandler.GetString("SequencingTypeHelpMessage");
                        break;

                    case "true or false question":
                        if (!ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ItDepends").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("LetsOpine").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("BrainstormAndSequence").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
                        {
                            cntrl = new TrueOrFalse();
                            (cntrl as TrueOrFalse).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        }
                        else
                        {
                            cntrl = new SequencingType();
                            sequencingType = cntrl as SequencingType;
                            sequencingType.ChoicesHeaderText = "Choices";
                            sequencingType.HelpMessage = ResourceHandler.GetString("SequencingTypeHelpMessage");
                        }
                        break;
                       // Sets _isFunFamily so that GetQuestionDataFromXml uses the layout that
                       // hides the type selector for this build.
                       case "fun family question":
                        if (!ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ItDepends").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("LetsOpine").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("BrainstormAndSequence").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
                        {
                            cntrl = new FamilyQuestion();
                            _isFunFamily = true;
                            (cntrl as FamilyQuestion).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        }
                        else
                        {
                            cntrl = new SequencingType();
                            sequencingType = cntrl as SequencingType;
                            sequencingType.ChoicesHeaderText = "Choices";
                            sequencingType.HelpMessage = ResourceHandler.GetString("SequencingTypeHelpMessage");
                        }
                        break;
                    case "text input":
                        if (!ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ItDepends").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("LetsOpine").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("BrainstormAndSequence").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
                        {
                            cntrl = new TextInput();
                            (cntrl as TextInput).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        }
                        else
                        {
                            cntrl = new SequencingType();
                            sequencingType = cntrl as SequencingType;
                            sequencingType.ChoicesHeaderText = "Choices";
                            sequencingType.HelpMessage = ResourceHandler.GetString("SequencingTypeHelpMessage");
                        }
                        break;
                    // Feedback questions get no ChoiceAdded handler, so the form's tab order is
                    // never renumbered for them.
                    case "feedback question":
                        cntrl = new FeedbackType();
                        break;
                    case "descriptive answer":
                        cntrl = new DescriptiveAnswer();
                        (cntrl as DescriptiveAnswer).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        break;
                    case "fixed choice":
                        cntrl = new FixedChoice();
                        (cntrl as FixedChoice).ChoiceAdded += new EventHandler(frmQuestionEditor_ChoiceAdded);
                        break;
                    // Any other type text leaves cntrl null, and no control is added.
                    default:
                        break;
                }

                if (cntrl != null)
                {
                    cntrl.MaxChoices = this._maxChoices;
                    IBrilanixControl iControl = cntrl as IBrilanixControl;
                    // An existing node takes priority. A template is used only for new questions,
                    // and EditMode is set so its sample content loads into the control.
                    if (this._xmlData != null)
                        iControl.XmlData = this._xmlData;
                    else if (this._dummyNode != null)
                    {
                        iControl.XmlData = this._dummyNode;
                        cntrl.EditMode = true;
                    }

                    // Layout and field data are applied before QuestionChanged is attached, so
                    // filling the control does not trigger a live write.
                    this.GetQuestionDataFromXml(cntrl);
                    cntrl.QuestionChanged += new EventHandler(cntrl_QuestionChanged);

                    Control control = (Control)cntrl;
                    control.Location = new System.Drawing.Point(0, 0);
                    parent.Controls.Add(control);
                    // The panel and form follow the control's height. For example, a control 314
                    // high in a panel at top 12 gives a form height of 314 + 12 + 75 = 401.
                    this.grpMain.Height = control.Height;
                    this.Height = this.grpMain.Height + this.grpMain.Top + 75;
                }
            }
        }

        /// <summary>
        /// Keeps the form's tab order after the question control's own inputs. TabIndex1 is the
        /// first free index, and the six form fields take it and the following numbers.
        /// </summary>
        private void frmQuestionEditor_ChoiceAdded(object sender, EventArgs e)
        {
            int index = 0;
            if (sender is IQuestionType)
            {
                IQuestionType question = sender as IQuestionType;
                index = question.TabIndex1;
                // Post-increment gives the combo TabIndex1 itself. For example, TabIndex1 = 12
                // gives combo 12, feedback 13, hint 14, lookup 15, OK 16 and Cancel 17.
                cmbQuestionType.TabIndex = index++;
                txtFeedback.TabIndex = index++;
                txtHint.TabIndex = index++;
                txtLookup.TabIndex = index++;
                btnOk.TabIndex = index++;
                btnCancel.TabIndex = index++;
            }
        }

        /// <summary>
        /// First lays out the side fields according to the option flags and activity, then copies
        /// the bound node, or else the template, into the control and the text boxes. Later layout
        /// blocks overwrite the positions set by earlier ones, so their order decides the result.
        /// </summary>
        private void GetQuestionDataFromXml(IQuestionType cntrl)
        {
            // Choices and answers are stored in CDATA as lists joined by this separator, the same
            // one UpdateNode writes.
            string[] splitter = new string[] { "$$||$$" };

            cntrl.MarkCorrectAnswer = _markAnswer;
            // With answer marking off, the assistive fields are hidden and the question panel is
            // moved to use their space.
            if (!_markAnswer)
            {
                lblFeedback.Visible = _markAnswer;
                lblHint.Visible = _markAnswer;
                lblLookup.Visible = _markAnswer;
                txtFeedback.Visible = _markAnswer;
                txtHint.Visible = _markAnswer;
                txtLookup.Visible = _markAnswer;
                if (!ResourceHandler.CurrentActivity.ToLower().StartsWith("sequencing") && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("LetsOpine").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("RaiseHands").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("BrainstormAndSequence").ToLower()) && !ResourceHandler.CurrentActivity.ToLower().StartsWith(ResourceHandler.GetString("ExpressBrainstorm").ToLower()))
                {
                    // The panel's top is computed from the combo's current position, before the
                    // combo is moved. For example, a combo at top 33 and 21 high puts the panel at
                    // 59.
                    grpMain.Location = new System.Drawing.Point(grpMain.Left, cmbQuestionType.Top + cmbQuestionType.Height + 5);
                    lblQuestionType.Location = new System.Drawing.Point(grpMain.Left + 4, 12);
                    cmbQuestionType.Location = new System.Drawing.Point(grpMain.Left + 4, lblQuestionType.Top + lblQuestionType.Height + 5);
                }
                else
                {
                    grpMain.Location = new System.Drawing.Point(grpMain.Left, 12);
                }
                // The width mirrors the left margin on both sides. For example, Left 8 and Width
                // 380 give 2 * 8 + 380 + 8 = 404.
                this.Size = new System.Drawing.Size(2 * grpMain.Left + grpMain.Width + 8, grpMain.Height + 55);

            }

            // Showing the score moves the feedback, hint and lookup fields down to make room. If
            // difficulty is also shown, the combined block further down overrides these positions.
            if (_showScore)
            {
                lblQuesScore.Visible = _showScore;
                txtQuesScore.Visible = _showScore;
                lblQuesScore.Location = new System.Drawing.Point(400, 70);
                txtQuesScore.Location = new System.Drawing.Point(526, 65);
                lblFeedback.Location = new System.Drawing.Point(400, 95);
                txtFeedback.Location = new System.Drawing.Point(400, 113);
                lblHint.Location = new System.Drawing.Point(400, 173);
                txtHint.Location = new System.Drawing.Point(400, 191);
                lblLookup.Location = new System.Drawing.Point(400, 254);
                txtLookup.Location = new System.Drawing.Point(400, 272);
            }
            if (_showQuesDiff)
            {
                lblDiffLevel.Visible = _showQuesDiff;
                cmbQuesDiffLevel.Visible = _showQuesDiff;
                lblDiffLevel.Location = new System.Drawing.Point(400, 70);
                cmbQuesDiffLevel.Location = new System.Drawing.Point(526, 65);
                lblFeedback.Location = new System.Drawing.Point(400, 95);
                txtFeedback.Location = new System.Drawing.Point(400, 113);
                lblHint.Location = new System.Drawing.Point(400, 173);
                txtHint.Location = new System.Drawing.Point(400, 191);
                lblLookup.Location = new System.Drawing.Point(400, 254);
                txtLookup.Location = new System.Drawing.Point(400, 272);
            }
            // Without the type selector, the feedback, hint and lookup fields move up to the top
            // of the right column.
            if (!_showQuestionType)
            {
                lblQuestionType.Visible = false;
                cmbQuestionType.Visible = false;
                lblFeedback.Location = new System.Drawing.Point(400, 16);
                txtFeedback.Location = new System.Drawing.Point(400, 34);
                lblHint.Location = new System.Drawing.Point(400, 95);
                txtHint.Location = new System.Drawing.Point(400, 113);
                lblLookup.Location = new System.Drawing.Point(400, 175);
                txtLookup.Location = new System.Drawing.Point(400, 193);
            }
            // When both score and difficulty are shown, they are stacked at 59 and 85 and the text
            // fields start at 108. This replaces the positions set by the two single blocks above.
            if (_showScore && _showQuesDiff)
            {
                lblQuesScore.Location = new System.Drawing.Point(400, 64);
                txtQuesScore.Location = new System.Drawing.Point(526, 59);
                lblDiffLevel.Location = new System.Drawing.Point(400, 88);
                cmbQuesDiffLevel.Location = new System.Drawing.Point(526, 85);
                lblFeedback.Location = new System.Drawing.Point(400, 108);
                txtFeedback.Location = new System.Drawing.Point(400, 126);
                lblHint.Location = new System.Drawing.Point(400, 181);
                txtHint.Location = new System.Drawing.Point(400, 199);
                lblLookup.Location = new System.Drawing.Point(400, 254);
                txtLookup.Location = new System.Drawing.Point(400, 272);
            }
            // This is the default layout, used when only the type selector is shown.
            if (!_showScore && !_showQuesDiff && _showQuestionType)
            {
                lblFeedback.Location = new System.Drawing.Point(400, 75);
                txtFeedback.Location = new System.Drawing.Point(400, 94);
                lblHint.Location = new System.Drawing.Point(400, 164);
                txtHint.Location = new System.Drawing.Point(400, 183);
                lblLookup.Location = new System.Drawing.Point(400, 253);
                txtLookup.Location = new System.Drawing.Point(400, 272);
            }

            if (_isFunFamily)
            {
                lblQuestionType.Visible = false;
                cmbQuestionType.Visible = false;
                lblFeedback.Location = new System.Drawing.Point(400, 34);
                txtFeedback.Location = new System.Drawing.Point(400, 52);
                lblHint.Location = new System.Drawing.Point(400, 113);
                txtHint.Location = new System.Drawing.Point(400, 131);
                lblLookup.Location = new System.Drawing.Point(400, 193);
                txtLookup.Location = new System.Drawing.Point(400, 211);
                // Cleared here so that a later rebuild for another type does not inherit this
                // layout.
                _isFunFamily = false;
            }

            // A "rapid" activity name prefix hides the feedback fields and lifts hint and lookup
            // into their place.
            if (ResourceHandler.CurrentActivity.ToLower().StartsWith("rapid"))
            {
                lblFeedback.Visible = false;
                txtFeedback.Visible = false;
                lblHint.Location = new System.Drawing.Point(400, 113);
                txtHint.Location = new System.Drawing.Point(400, 131);
                lblLookup.Location = new System.Drawing.Point(400, 193);
                txtLookup.Location = new System.Drawing.Point(400, 211);
            }

            // The bound node's children are read by position: 0 question text, 1 choices, 2
            // answers, 3 lookup, 4 hint, 5 feedback. Each child is used only if it is a CDATA
            // section.
            if (this._xmlData != null)
            {
                cntrl.EditMode = true;
                if (_showScore)
                {
                    if (QuestionScoreText != string.Empty)
                    {
                        lblQuesScore.Text = QuestionScoreText;
                    }
                    // The QuestionScore attribute must exist whenever ShowScore is on, since it is
                    // read without a check.
                    txtQuesScore.Text = this._xmlData.Attributes["QuestionScore"].Value;
                }
                if (_showQuesDiff)
                {
                    if (DifficultyLevelText != string.Empty)
                    {
                        lblDiffLevel.Text = DifficultyLevelText;
                    }
                    // The stored level is selected only if it matches an item in the difficulty
                    // list.
                    cmbQuesDiffLevel.SelectedItem = this._xmlData.Attributes["DifficultyLevel"].Value;
                }

                if (this._xmlData.ChildNodes.Count > 0)
                    if (this._xmlData.ChildNodes[0].NodeType == XmlNodeType.CDATA)
                        cntrl.QuestionText = this._xmlData.ChildNodes[0].Value;

                if (this._xmlData.ChildNodes.Count > 1)
                    if (this._xmlData.ChildNodes[1].NodeType == XmlNodeType.CDATA)
                    {
                        List<string> temp = new List<string>();
                        // RemoveEmptyEntries drops empty pieces. For example,
                        // "Red$$||$$$$||$$Blue" gives "Red" and "Blue".
                        string[] splitData = this._xmlData.ChildNodes[1].Value.Split(splitter, StringSplitOptions.RemoveEmptyEntries);
                        foreach (string item in splitData)
                        {
                            // Repeated choices are dropped here, which keeps the Dictionary.Add
                            // below from throwing on a repeated key.
                            if (!temp.Contains(item))
                                temp.Add(item);
                        }
                        cntrl.Choices = temp;
                    }

                if (this._xmlData.ChildNodes.Count > 2)
                    if (this._xmlData.ChildNodes[2].NodeType == XmlNodeType.CDATA)
                    {
                        List<string> temp = new List<string>();
                        string[] splitData = this._xmlData.ChildNodes[2].Value.Split(splitter, StringSplitOptions.RemoveEmptyEntries);
                        foreach (string item in splitData)
                        {
                            temp.Add(item);
                        }
                        cntrl.Answer = temp;

                        // Choices and answers are paired by position. For example, choices
                        // "Red$$||$$Blue" with answers "0$$||$$1" give Red false and Blue true.
                        Dictionary<string, bool> optionsAndAnswers = new Dictionary<string, bool>();
                        int i = 0;
                        foreach (string item in cntrl.Choices)
                        {
                            // Only "0", after trimming, counts as wrong; any other text, such as
                            // "1", counts as correct.
                            bool value = cntrl.Answer[i].Trim() == "0" ? false : true;
                            optionsAndAnswers.Add(item, value);
                            i++;
                        }
                        cntrl.OptionsAndAnswers = optionsAndAnswers;
                    }

                // The lookup text is loaded only when showLookup is "true" in any case. Otherwise
                // the box keeps its designer default. UpdateNode writes the flag as "True" or
                // "False", which is why the comparison lowercases it.
                if (this._xmlData.ChildNodes.Count > 3)
                    if (this._xmlData.ChildNodes[3].NodeType == XmlNodeType.CDATA)
                        if (this._xmlData.Attributes["showLookup"].Value.ToLower().Equals("true"))
                        {
                            this.txtLookup.Text = this._xmlData.ChildNodes[3].Value;
                        }

                // The hint follows the same rule as the lookup, gated by showHint.
                if (this._xmlData.ChildNodes.Count > 4)
                    if (this._xmlData.ChildNodes[4].NodeType == XmlNodeType.CDATA)
                        if (this._xmlData.Attributes["showHint"].Value.ToLower().Equals("true"))
                        {
                            this.txtHint.Text = this._xmlData.ChildNodes[4].Value;
                        }

                // The feedback follows the same rule, gated by showFeedback.
                if (this._xmlData.ChildNodes.Count > 5)
                    if (this._xmlData.ChildNodes[5].NodeType == XmlNodeType.CDATA)
                        if (this._xmlData.Attributes["showFeedback"].Value.ToLower().Equals("true"))
                        {
                            this.txtFeedback.Text = this._xmlData.ChildNodes[5].Value;
                        }

                // The answer text and its length go only to a DescriptiveAnswer control.
                // answerTextLength must then be present and hold an integer, or Convert.ToInt32
                // throws.
                if (((XmlElement)this._xmlData).HasAttribute("answerText"))
                    if (this._xmlData.Attributes["answerText"].Value != null)
                    {
                        if (cntrl is DescriptiveAnswer)
                        {
                            cntrl.AnswerText = this._xmlData.Attributes["answerText"].Value;
                            cntrl.AnswerTextLength = Convert.ToInt32(this._xmlData.Attributes["answerTextLength"].Value);
                        }
                    }

                // The hintText, feedbackText and lookupText attributes replace the captions of the
                // labels, not the text box contents.
                if (((XmlElement)this._xmlData).HasAttribute("hintText"))
                    if (this._xmlData.Attributes["hintText"].Value != null)
                    {
                        this.lblHint.Text = this._xmlData.Attributes["hintText"].Value;
                    }

                if (((XmlElement)this._xmlData).HasAttribute("feedbackText"))
                    if (this._xmlData.Attributes["feedbackText"].Value != null)
                    {
                        this.lblFeedback.Text = this._xmlData.Attributes["feedbackText"].Value;
                    }

                if (((XmlElement)this._xmlData).HasAttribute("lookupText"))
                    if (this._xmlData.Attributes["lookupText"].Value != null)
                    {
                        this.lblLookup.Text = this._xmlData.Attributes["lookupText"].Value;
                    }
            }
            else
            {
                // With no bound node and no template, the control starts empty and not in edit
                // mode.
                cntrl.EditMode = false;
                if (this._dummyNode != null)
                {
                    cntrl.EditMode = true;
                    if (_showScore)
                    {
                        if (QuestionScoreText != string.Empty)
                        {
                            lblQuesScore.Text = QuestionScoreText;
                        }
                        txtQuesScore.Text = this._dummyNode.Attributes["QuestionScore"].Value;
                    }
                    if (_showQuesDiff)
                    {
                        if (DifficultyLevelText != string.Empty)
                        {
                            lblDiffLevel.Text = DifficultyLevelText;
                        }
                        cmbQuesDiffLevel.SelectedItem = this._dummyNode.Attributes["DifficultyLevel"].Value;
                    }
                    // The template is read with the same child layout as a bound node.
                    if (this._dummyNode.ChildNodes.Count > 0)
                        if (this._dummyNode.ChildNodes[0].NodeType == XmlNodeType.CDATA)
                            cntrl.QuestionText = this._dummyNode.ChildNodes[0].Value;

                    if (this._dummyNode.ChildNodes.Count > 1)
                        if (this._dummyNode.ChildNodes[1].NodeType == XmlNodeType.CDATA)
                        {
                            List<string> temp = new List<string>();
                            // Unlike the bound-node path, repeated template choices are kept. The
                            // pairing below is guarded by the count check instead.
                            string[] splitData = this._dummyNode.ChildNodes[1].Value.Split(splitter, StringSplitOptions.RemoveEmptyEntries);
                            foreach (string item in splitData)
                            {
                                temp.Add(item);
                            }
                            cntrl.Choices = temp;
                        }

                    if (this._dummyNode.ChildNodes.Count > 2)
                        if (this._dummyNode.ChildNodes[2].NodeType == XmlNodeType.CDATA)
                        {
                            List<string> temp = new List<string>();
                            string[] splitData = this._dummyNode.ChildNodes[2].Value.Split(splitter, StringSplitOptions.RemoveEmptyEntries);
                            foreach (string item in splitData)
                            {
                                temp.Add(item);
                            }
                            cntrl.Answer = temp;

                            // Answers are paired with choices only when both lists have the same
                            // length. Otherwise OptionsAndAnswers is left as the control had it.
                            if (cntrl.Choices.Count == cntrl.Answer.Count)
                            {
                                Dictionary<string, bool> optionsAndAnswers = new Dictionary<string, bool>();
                                int i = 0;
                                foreach (string item in cntrl.Choices)
                                {
                                    bool value = cntrl.Answer[i].Trim() == "0" ? false : true;
                                    optionsAndAnswers.Add(item, value);
                                    i++;
                                }
                                cntrl.OptionsAndAnswers = optionsAndAnswers;
                            }
                        }

                    // The template's lookup, hint and feedback texts follow the same show-flag
                    // rules as for a bound node.
                    if (this._dummyNode.ChildNodes.Count > 3)
                        if (this._dummyNode.ChildNodes[3].NodeType == XmlNodeType.CDATA)
                            if (this._dummyNode.Attributes["showLookup"].Value.ToLower().Equals("true"))
                            {
                                this.txtLookup.Text = this._dummyNode.ChildNodes[3].Value;
                            }

                    if (this._dummyNode.ChildNodes.Count > 4)
                        if (this._dummyNode.ChildNodes[4].NodeType == XmlNodeType.CDATA)
                            if (this._dummyNode.Attributes["showHint"].Value.ToLower().Equals("true"))
                            {
                                this.txtHint.Text = this._dummyNode.ChildNodes[4].Value;
                            }

                    if (this._dummyNode.ChildNodes.Count > 5)
                        if (this._dummyNode.ChildNodes[5].NodeType == XmlNodeType.CDATA)
                            if (this._dummyNode.Attributes["showFeedback"].Value.ToLower().Equals("true"))
                            {
                                this.txtFeedback.Text = this._dummyNode.ChildNodes[5].Value;
                            }

                    // For a template, the answer text is passed to any control type, and the
                    // answer length is not read.
                    if (((XmlElement)this._dummyNode).HasAttribute("answerText"))
                        if (this._dummyNode.Attributes["answerText"].Value != null)
                        {
                            cntrl.AnswerText = this._dummyNode.Attributes["answerText"].Value;
                        }

                    if (((XmlElement)this._dummyNode).HasAttribute("hintText"))
                        if (this._dummyNode.Attributes["hintText"].Value != null)
                        {
                            this.lblHint.Text = this._dummyNode.Attributes["hintText"].Value;
                        }

                    if (((XmlElement)this._dummyNode).HasAttribute("feedbackText"))
                        if (this._dummyNode.Attributes["feedbackText"].Value != null)
                        {
                            this.lblFeedback.Text = this._dummyNode.Attributes["feedbackText"].Value;
                        }

                    if (((XmlElement)this._dummyNode).HasAttribute("lookupText"))
                        if (this._dummyNode.Attributes["lookupText"].Value != null)
                        {
                            this.lblLookup.Text = this._dummyNode.Attributes["lookupText"].Value;
                        }
                }
            }
            // The caption overrides are applied again on every path, including new questions with
            // no template.
            if (QuestionScoreText != string.Empty)
            {
                lblQuesScore.Text = QuestionScoreText;
            }
            if (DifficultyLevelText != string.Empty)
            {
                lblDiffLevel.Text = DifficultyLevelText;
            }

        }

        /// <summary>
        /// Writes the control's state into whichever node is bound: the existing question first,
        /// otherwise the template. With neither, nothing is written.
        /// </summary>
        private void FixQuestion(IQuestionType q)
        {
            if (this._xmlData != null)
                this.UpdateNode(q, this._xmlData);
            else if (this._dummyNode != null)
                this.UpdateNode(q, this._dummyNode);
        }

        /// <summary>
        /// Copies the question control and the side fields back into the node. It writes the type
        /// attribute, the text, choice and answer CDATA children, the show flags with their texts,
        /// and the score, difficulty and answer-text attributes when they exist. A child is written
        /// only if it exists at its expected position and is a CDATA section.
        /// </summary>
        private void UpdateNode(IQuestionType q, XmlNode xmlData)
        {
            // The type attribute must already exist on the node; only its value is replaced.
            if (cmbQuestionType.SelectedItem != null)
                xmlData.Attributes["type"].Value = cmbQuestionType.SelectedItem.ToString();
            string seperator = @"$$||$$";
            // The child layout matches the one GetQuestionDataFromXml reads: 0 text, 1 choices, 2
            // answers, 3 lookup, 4 hint, 5 feedback.
            if (xmlData.ChildNodes.Count > 0)
                if (xmlData.ChildNodes[0].NodeType == XmlNodeType.CDATA)
                {
                    xmlData.ChildNodes[0].Value = q.QuestionText;
                }

            if (xmlData.ChildNodes.Count > 1)
                if (xmlData.ChildNodes[1].NodeType == XmlNodeType.CDATA)
                {
                    string temp = string.Empty;
                    // With no OptionsAndAnswers, the choices child becomes empty.
                    if (q.OptionsAndAnswers != null)
                    {
                        foreach (var _choice in q.OptionsAndAnswers)
                        {
                            temp += _choice.Key + seperator;
                        }
                    }
                    // Only the trailing separator is cut off: "A$$||$$B$$||$$" becomes "A$$||$$B",
                    // and a choice that begins or ends with '$' or '|' keeps it.
                    xmlData.ChildNodes[1].Value = temp.Substring(0, Math.Max(0, temp.Length - seperator.Length));
                }

            // Answers are written from the same dictionary and in the same order as the choices,
            // so position n in both lists refers to the same option.
            if (xmlData.ChildNodes.Count > 2)
                if (xmlData.ChildNodes[2].NodeType == XmlNodeType.CDATA)
                {
                    string temp = string.Empty;
                    if (q.OptionsAndAnswers != null)
                    {
                        foreach (var _choice in q.OptionsAndAnswers)
                        {
                            // Convert.ToInt32 turns true into 1 and false into 0. For example, Red
                            // false and Blue true give "0$$||$$1$$||$$".
                            temp += (Convert.ToInt32(_choice.Value).ToString()) + seperator;
                        }
                    }
                    // Trimming the separator's characters, '$' and '|', from both ends removes the
                    // trailing separator. Answers are digits only, so "0$$||$$1$$||$$" becomes
                    // "0$$||$$1".
                    xmlData.ChildNodes[2].Value = temp.Trim(seperator.ToCharArray());
                }
            if (xmlData.ChildNodes.Count > 3)
                if (xmlData.ChildNodes[3].NodeType == XmlNodeType.CDATA)
                {
                    // The show flag is derived from the text. For example, an empty hint box
                    // writes showHint "False" and an empty CDATA child.
                    xmlData.Attributes["showLookup"].Value = (!string.IsNullOrEmpty(this.txtLookup.Text)).ToString();
                    xmlData.ChildNodes[3].Value = this.txtLookup.Text;
                }

            if (xmlData.ChildNodes.Count > 4)
                if (xmlData.ChildNodes[4].NodeType == XmlNodeType.CDATA)
                {
                    xmlData.Attributes["showHint"].Value = (!string.IsNullOrEmpty(this.txtHint.Text)).ToString();
                    xmlData.ChildNodes[4].Value = this.txtHint.Text;
                }

            if (xmlData.ChildNodes.Count > 5)
                if (xmlData.ChildNodes[5].NodeType == XmlNodeType.CDATA)
                {
                    xmlData.Attributes["showFeedback"].Value = (!string.IsNullOrEmpty(this.txtFeedback.Text)).ToString();
                    xmlData.ChildNodes[5].Value = this.txtFeedback.Text;
                }
            // The score is written only when the box has text and the node already has a
            // QuestionScore attribute; an empty box leaves the stored score as it was.
            if (!string.IsNullOrEmpty(txtQuesScore.Text))
            {
                if (((XmlElement)xmlData).HasAttribute("QuestionScore"))
                {
                    xmlData.Attributes["QuestionScore"].Value = this.txtQuesScore.Text;
                }
            }
            // The difficulty is written only when an item is selected and the attribute already
            // exists.
            if (cmbQuesDiffLevel.SelectedItem != null)
            {
                if (((XmlElement)xmlData).HasAttribute("DifficultyLevel"))
                {
                    xmlData.Attributes["DifficultyLevel"].Value = this.cmbQuesDiffLevel.SelectedItem.ToString();
                }
            }
            // The answer text comes from a DescriptiveAnswer control in the panel. With no such
            // control, the attribute is left as it was.
            if (((XmlElement)xmlData).HasAttribute("answerText"))
            {
                foreach (Control control in this.grpMain.Controls)
                {
                    if (control is IQuestionType)
                    {
                        IQuestionType question = control as IQuestionType;
                        if (question is DescriptiveAnswer)
                        {
                            xmlData.Attributes["answerText"].Value = question.AnswerText;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The type attribute, the CDATA children and the DifficultyLevel, QuestionScore,
        /// showLookup, showHint, showFeedback and answerText attributes are copied back.
        /// </summary>
        private void CancelChanges(XmlNode tempNode)
        {
            // A null snapshot means a new question was being edited, and the method changes
            // nothing.
            if (tempNode != null)
            {
                this._xmlData.Attributes["type"].Value = tempNode.Attributes["type"].Value;
                // Children are matched by index between the live node and its clone. The clone was
                // taken from this same node, and UpdateNode changes only values, so both have the
                // same children.
                for (int i = 0; i < this._xmlData.ChildNodes.Count; i++)
                {
                    if (this._xmlData.ChildNodes[i].NodeType == XmlNodeType.CDATA)
                        this._xmlData.ChildNodes[i].Value = tempNode.ChildNodes[i].Value;
                }
                if (((XmlElement)tempNode).HasAttribute("DifficultyLevel"))
                {
                    this._xmlData.Attributes["DifficultyLevel"].Value = tempNode.Attributes["DifficultyLevel"].Value;
                }
                if (((XmlElement)tempNode).HasAttribute("QuestionScore"))
                {
                    this._xmlData.Attributes["QuestionScore"].Value = tempNode.Attributes["QuestionScore"].Value;
                }
                // Each of these attributes is restored only if the clone has it.
                foreach (string name in new string[] { "showLookup", "showHint", "showFeedback", "answerText" })
                {
                    if (((XmlElement)tempNode).HasAttribute(name))
                        this._xmlData.Attributes[name].Value = tempNode.Attributes[name].Value;
                }
            }
        }

        /// <summary>
        /// Opens the "Customizing Questions.htm" topic in the help file set in
        /// frmQuestionEditor_Load.
        /// </summary>
        private void frmQuestionEditor_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                hlpBrilanix.SetShowHelp(this, true);
                hlpBrilanix.SetHelpKeyword(this, "Customizing Questions.htm");
                // Any exception from opening the help file is caught and dropped, so a missing or
                // unreadable file leaves the editor open.
                Help.ShowHelp(this, hlpBrilanix.HelpNamespace, HelpNavigator.Topic, "Customizing Questions.htm");
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// The prompt appears only for closes that do not go through a passing OK or the Cancel
        /// handler, since both of those clear _checkForClose.
        /// </summary>
        private void frmQuestionEditor_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A form shown modally gets DialogResult Cancel when closed from the title bar, so
            // those closes reach the prompt while _checkForClose is still set.
            if ((this.DialogResult == DialogResult.Cancel) && (_checkForClose))
            {
                switch (MessageBox.Show("Do you want to save the changes?", ResourceHandler.ApplicationName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question))
                {
                    // Yes runs the OK validation. If it fails, DialogResult is not OK and the
                    // close is cancelled, so the user can correct the question.
                    case DialogResult.Yes:
                        this.btnOk.PerformClick();
                        e.Cancel = (this.DialogResult != DialogResult.OK);
                        break;
                    case DialogResult.No:
                        // No goes through the Cancel handler, which restores the node from the
                        // clone and disposes the form.
                        this.btnCancel.PerformClick();
                        break;
                    case DialogResult.Cancel:
                        // Cancel keeps the editor open with its changes.
                        e.Cancel = true; break;
                }
            }
        }

        /// <summary>
        /// To check the numeric value is given in the TextBox or not.
        /// </summary>
        private void txtQuesScore_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Control characters such as Backspace are allowed through, so typed digits can still
            // be deleted.
            if (!Char.IsDigit(e.KeyChar) && !Char.IsControl(e.KeyChar))
                e.Handled = true;
        }
    }
}
