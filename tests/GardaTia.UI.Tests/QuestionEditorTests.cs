/*
 * Tests the question list control and the editor it opens against the XML Setting the list is
 * bound to: adding each question type, refusing incomplete questions, editing, cancelling,
 * deleting and reordering. Open builds a Setting holding two questions and installs the template
 * for new ones. Run clicks a button and hands each dialog that comes on top to the next scripted
 * step. Message records a message box's text, and Fill and Cancel act on the editor.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;
using GardaTia.UI;
using GardaTia.UI.Controls;
using Xunit;

namespace GardaTia.UI.Tests
{
    /// <summary>
    /// Question editing through QuestionList on a questionlist Setting: the modal editor and its
    /// message boxes are driven by a timer.
    /// </summary>
    public class QuestionEditorTests
    {
        /// <summary>
        /// The pipe-separated types the Setting accepts, one for each case of
        /// AddStoresQuestionOfEachType.
        /// </summary>
        const string Types = "Multiple Choice Question|Multiple Choice Multiple Answer Question|True or False Question|Fun Family Question|Text Input|Descriptive Answer|Fixed Choice|Sequencing Question|Feedback Question";
        /// <summary>
        /// Four empty CDATA sections of 12 characters each. Substring(12) drops the first, so a
        /// stored question has three filled sections plus three empty ones, six in all, as the
        /// template has.
        /// </summary>
        const string Empty = "<![CDATA[]]><![CDATA[]]><![CDATA[]]><![CDATA[]]>";

        XmlElement setting;
        QuestionList list;
        readonly List<string> messages = new List<string>();

        void Open(string extra = "")
        {
            XmlDocument doc = new XmlDocument();
            // min='2' is the least number of questions Delete allows, and extra adds attributes
            // such as showScore='true'. Each question holds text, then choices joined by $$||$$,
            // then 1/0 answers joined the same way.
            doc.LoadXml("<Activity><Tab name='Questions'><Setting type='questionlist' name='Questions' min='2' maxChoices='3' questionCompatibility='" + Types + "' " + extra + ">" +
                "<Question genre='questionitem' type='Multiple Choice Question' showLookup='false' showHint='false' showFeedback='false'><![CDATA[Q1]]><![CDATA[A$$||$$B]]><![CDATA[1$$||$$0]]>" + Empty.Substring(12) + "</Question>" +
                "<Question genre='questionitem' type='True or False Question' showLookup='false' showHint='false' showFeedback='false'><![CDATA[Q2]]><![CDATA[True$$||$$False]]><![CDATA[0$$||$$1]]>" + Empty.Substring(12) + "</Question>" +
                "</Setting></Tab></Activity>");
            setting = (XmlElement)doc.GetElementsByTagName("Setting")[0];
            XmlDocument template = new XmlDocument();
            template.LoadXml("<Questions><Question genre='questionitem' type='Multiple Choice Question' showLookup='false' showHint='false' showFeedback='false' answerText='' answerTextLength='100' QuestionScore='' DifficultyLevel=''><![CDATA[]]><![CDATA[]]>" + Empty + "</Question></Questions>");
            // Added questions are checked for an answerText attribute, which only this template
            // carries.
            ResourceHandler.QuestionTemplate = template.DocumentElement;
            // The host stays open: the editor's owner window is looked up once and kept.
            Form host = new Form();
            list = new QuestionList();
            host.Controls.Add(list);
            host.Show();
            // The data is bound after the host is shown, and the list's edits are written straight
            // into setting.
            list.XmlData = setting;
        }

        static T Find<T>(Control parent, string name) where T : Control
        {
            // Searches all descendants and takes the first match; a missing name throws.
            return (T)parent.Controls.Find(name, true)[0];
        }

        /// <summary>
        /// Clicks the list's button (or the given control's), then hands each form that comes on
        /// top to the next step.
        /// </summary>
        void Run(string button, params Action<Form>[] steps)
        {
            Run(list, button, steps);
        }

        /// <summary>
        /// PerformClick blocks inside the dialog's own message loop, where the timer still ticks
        /// every 50 ms.
        /// </summary>
        void Run(Control owner, string button, params Action<Form>[] steps)
        {
            int next = 0;
            Form last = null;
            Exception failure = null;
            Timer timer = new Timer();
            timer.Interval = 50;
            timer.Tick += delegate
            {
                Form top = null;
                // The last visible form in OpenForms is taken as the one on top.
                foreach (Form f in Application.OpenForms)
                    if (f.Visible) top = f;
                // A tick does nothing once all steps are used, when the top form is the one last
                // handed over, or when it is not the editor, the settings dialog or a message box
                // (matched by type name). A form counts again once another was on top, so the
                // editor, a box and the editor again can take three steps in a row.
                if (next >= steps.Length || top == null || top == last || !(top is frmQuestionEditor || top is frmQASettings || top.GetType().Name == "MessageBoxForm"))
                    return;
                last = top;
                Action<Form> step = steps[next++];
                // Run from the message loop: a step that opens a message box must not hold up
                // the timer. A failed step closes its form so the test ends.
                top.BeginInvoke((MethodInvoker)delegate
                {
                    try { step(top); }
                    catch (Exception ex) { failure = ex; top.DialogResult = DialogResult.Abort; }
                });
            };
            timer.Start();
            Find<Button>(owner, button).PerformClick();
            // When the click returns, every dialog has closed. A failed step is rethrown, and the
            // count check fails a test in which an expected dialog never showed.
            timer.Stop();
            if (failure != null) throw failure;
            Assert.Equal(steps.Length, next);
        }

        void Message(Form box)
        {
            // The text comes from the box form's private msgbox_text field; OK closes the box so
            // the code that opened it goes on.
            messages.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
            box.DialogResult = DialogResult.OK;
        }

        static IQuestionType Question(Form editor)
        {
            // The type's editor is the control in grpMain that implements IQuestionType; null if
            // there is none.
            foreach (Control c in Find<Panel>(editor, "grpMain").Controls)
                if (c is IQuestionType) return (IQuestionType)c;
            return null;
        }

        /// <summary>
        /// Picks the type, fills "A=1;B=0" style choices and clicks OK.
        /// </summary>
        static Action<Form> Fill(string type, string text, string choices)
        {
            return editor =>
            {
                Find<ComboBox>(editor, "cmbQuestionType").SelectedItem = type;
                IQuestionType q = Question(editor);
                q.QuestionText = text;
                Dictionary<string, bool> items = new Dictionary<string, bool>();
                // "A=1;B=0" gives A true and B false, and "$5=1" gives $5 true. An empty string
                // gives no entries, as for Descriptive Answer and Feedback Question. A repeated
                // choice name throws on Add.
                foreach (string item in choices.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                    items.Add(item.Split('=')[0], item.Split('=')[1] == "1");
                q.OptionsAndAnswers = items;
                // The answer text is set for every type, but only Descriptive Answer stores it.
                q.AnswerText = "Model answer";
                Find<Button>(editor, "btnOk").PerformClick();
            };
        }

        static void Cancel(Form editor)
        {
            Find<Button>(editor, "btnCancel").PerformClick();
        }

        // The delete button of the second choice's row.
        static void DeleteSecondChoice(Form editor)
        {
            // Controls[1] is the second row; every button in it is clicked, so this relies on the
            // row holding one button.
            foreach (Control c in Find<Panel>(editor, "pnlChoices").Controls[1].Controls)
                if (c is Button) ((Button)c).PerformClick();
        }

        /// <summary>
        /// Each case gives the type, the choices filled, and the choices and answers expected in
        /// storage. The second case keeps $ and | inside choices as typed; Text Input stores answer
        /// 1 though filled with 0.
        /// </summary>
        [Theory]
        [InlineData("Multiple Choice Question", "A=1;B=0", "A$$||$$B", "1$$||$$0")]
        [InlineData("Multiple Choice Question", "$5=1;10|=0", "$5$$||$$10|", "1$$||$$0")]
        [InlineData("Multiple Choice Multiple Answer Question", "A=1;B=1;C=0", "A$$||$$B$$||$$C", "1$$||$$1$$||$$0")]
        [InlineData("True or False Question", "True=0;False=1", "True$$||$$False", "0$$||$$1")]
        [InlineData("Fun Family Question", "Red*__*A*__*5=0;Blue*__*B*__*3=0", "Red*__*A*__*5$$||$$Blue*__*B*__*3", "0$$||$$0")]
        [InlineData("Text Input", "Paris=0", "Paris", "1")]
        [InlineData("Descriptive Answer", "", "", "")]
        [InlineData("Fixed Choice", "X=0;Y=1;Z=0", "X$$||$$Y$$||$$Z", "0$$||$$1$$||$$0")]
        [InlineData("Sequencing Question", "One=0;Two=0;Three=0", "One$$||$$Two$$||$$Three", "0$$||$$0$$||$$0")]
        [InlineData("Feedback Question", "", "", "")]
        public void AddStoresQuestionOfEachType(string type, string fill, string choices, string answers)
        {
            Open();
            Run("btnAdd", Fill(type, "New question", fill));
            // The new question is appended after the two from Open; its first three child nodes
            // are the text, choice and answer sections.
            XmlNode added = setting.ChildNodes[2];
            Assert.Equal(type, added.Attributes["type"].Value);
            Assert.Equal("New question", added.ChildNodes[0].Value);
            Assert.Equal(choices, added.ChildNodes[1].Value);
            Assert.Equal(answers, added.ChildNodes[2].Value);
            Assert.Equal(type == "Descriptive Answer" ? "Model answer" : "", added.Attributes["answerText"].Value);
        }

        [Theory]
        [InlineData("", "Multiple Choice Question", "", "A=1;B=0", "Please enter the Question Text.")]
        [InlineData("", "Multiple Choice Question", "Q", "A=1", "Please provide atleast 2 choices and correct answer for this question.")]
        [InlineData("", "Multiple Choice Question", "Q", "A=0;B=0", "Please select the correct answer for this question.")]
        [InlineData("", "Fixed Choice", "Q", "X=0;Y=1", "A choice may not be blank.")]
        [InlineData("showScore='true'", "Multiple Choice Question", "Q", "A=1;B=0", "Please provide the question score for this question.")]
        public void EditorRefusesIncompleteQuestion(string extra, string type, string text, string fill, string message)
        {
            Open(extra);
            // OK is refused with one box, which Message records, and the editor, on top again, is
            // cancelled, so the Setting keeps its two questions.
            Run("btnAdd", Fill(type, text, fill), Message, Cancel);
            Assert.Equal(new[] { message }, messages);
            Assert.Equal(2, setting.ChildNodes.Count);
        }

        [Fact]
        public void EditShowsStoredQuestionAndWritesChanges()
        {
            Open();
            ((ListView)list.Controls.Find("lvQuestions", true)[0]).Items[0].Selected = true;
            // Item 0 is selected first so Edit opens Q1, whose stored answers 1$$||$$0 mark A as
            // correct.
            Run("btnEdit", editor =>
            {
                IQuestionType q = Question(editor);
                Assert.Equal("Q1", q.QuestionText);
                Assert.True(q.OptionsAndAnswers["A"]);
                q.QuestionText = "Q1 changed";
                q.OptionsAndAnswers = new Dictionary<string, bool> { { "A", false }, { "B", true } };
                Find<Button>(editor, "btnOk").PerformClick();
            });
            Assert.Equal("Q1 changed", setting.ChildNodes[0].ChildNodes[0].Value);
            // Making B the correct answer writes 0$$||$$1 to the answer section.
            Assert.Equal("0$$||$$1", setting.ChildNodes[0].ChildNodes[2].Value);
        }

        [Fact]
        public void CancelRestoresEditedQuestion()
        {
            Open();
            ((ListView)list.Controls.Find("lvQuestions", true)[0]).Items[0].Selected = true;
            Run("btnEdit", editor =>
            {
                // Deleting a row writes the question at once; Cancel puts the stored one back.
                DeleteSecondChoice(editor);
                Assert.Equal("A", setting.ChildNodes[0].ChildNodes[1].Value);
                Cancel(editor);
            });
            Assert.Equal("A$$||$$B", setting.ChildNodes[0].ChildNodes[1].Value);
        }

        [Fact]
        public void CloseAfterRefusedOkAsksToSaveAndStaysOpenWhileRefused()
        {
            Open();
            ((ListView)list.Controls.Find("lvQuestions", true)[0]).Items[0].Selected = true;
            // The editor deletes a choice, blanks the text and clicks OK, and the refusal is
            // recorded. The editor is then closed with Cancel, and the box that follows is
            // answered Yes, which is refused with the same text. Finally the editor is cancelled.
            Run("btnEdit", editor =>
            {
                DeleteSecondChoice(editor);
                Question(editor).QuestionText = "";
                Find<Button>(editor, "btnOk").PerformClick();
                // Then the close box, which on Windows closes a dialog with the result Cancel.
            }, Message, editor => editor.DialogResult = DialogResult.Cancel, box => box.DialogResult = DialogResult.Yes, Message, Cancel);
            Assert.Equal(new[] { "Please enter the Question Text.", "Please enter the Question Text." }, messages);
            // The choice deleted during the edit is back after the final Cancel.
            Assert.Equal("A$$||$$B", setting.ChildNodes[0].ChildNodes[1].Value);
        }

        [Fact]
        public void AssistiveSettingsShowLookupAndFeedbackFromTheirChildren()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<Question genre='questionitem' type='Text Input' showLookup='true' showHint='false' showFeedback='true'><![CDATA[Q]]><![CDATA[Paris]]><![CDATA[1]]><![CDATA[Look it up]]><![CDATA[]]><![CDATA[Well done]]></Question>");
            AssistiveSettings settings = new AssistiveSettings();
            // The six sections are text, choices, answers, lookup, an empty one and feedback; the
            // dialog shows the fourth and sixth.
            settings.XmlData = doc.DocumentElement;
            Form host = new Form();
            host.Controls.Add(settings);
            host.Show();
            frmQASettings shown = null;
            // This overload clicks a button on the given control instead of the list; the captured
            // dialog is cancelled and read after it closes.
            Run(settings, "btnSetting", dialog => { shown = (frmQASettings)dialog; dialog.DialogResult = DialogResult.Cancel; });
            Assert.Equal("Look it up", shown.LookupText);
            Assert.Equal("Well done", shown.FeedbackText);
        }

        [Fact]
        public void DeleteRefusedAtMinimum()
        {
            Open();
            ((ListView)list.Controls.Find("lvQuestions", true)[0]).Items[0].Selected = true;
            Run("btnDelete", Message);
            // The min value stands between two spaces on each side, and nothing is deleted.
            Assert.Equal(new[] { "You need to have at least  2  question(s) for this Group Activity." }, messages);
            Assert.Equal(2, setting.ChildNodes.Count);
        }

        [Fact]
        public void MoveUpAndDownReordersQuestions()
        {
            Open();
            ListView lv = (ListView)list.Controls.Find("lvQuestions", true)[0];
            // Up moves the selected second question to first place in both the Setting and the
            // list view, and Down moves it back. FirstChild is the question text section.
            lv.Items[1].Selected = true;
            Find<Button>(list, "btnUp").PerformClick();
            Assert.Equal("Q2", setting.ChildNodes[0].FirstChild.Value);
            Assert.Equal("Q2", lv.Items[0].Text);
            lv.Items[0].Selected = true;
            Find<Button>(list, "btnDown").PerformClick();
            Assert.Equal("Q1", setting.ChildNodes[0].FirstChild.Value);
        }
    }
}
