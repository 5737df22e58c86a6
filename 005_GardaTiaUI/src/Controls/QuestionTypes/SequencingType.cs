/*
 * Edits a sequencing question by filling in QuestionTypeBase's row hooks with SequencingChoice
 * rows. Each row carries only its text and reports false as its answer. A blank row is flagged
 * both on the row and on the question. A ChoiceChanged from any row made here is passed up as a
 * question change.
 */
using System;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Sequencing question: SequencingChoice rows in their right order. A blank row stops the
    /// question with the editor's blank-choice message.
    /// </summary>
    public class SequencingType : QuestionTypeBase
    {
        public SequencingType()
        {
            this.Name = "SequencingType";
        }

        public string ChoicesHeaderText
        {
            get { return lblChoices.Text; }
            set { lblChoices.Text = value; }
        }

        public string HelpMessage
        {
            get { return lblHelp.Text; }
            set
            {
                lblHelp.Text = value;
                // An empty or null message hides the label rather than showing a blank one.
                lblHelp.Visible = !string.IsNullOrEmpty(value);
            }
        }

        protected override Control CreateRow(string choice, bool answer)
        {
            // The answer argument is not used, because a sequencing row has no correct mark.
            SequencingChoice row = new SequencingChoice();
            row.Choice = choice;
            row.ChoiceChanged += new EventHandler(row_ChoiceChanged);
            return row;
        }

        protected override string RowChoice(Control row)
        {
            // The "as" cast yields null for any other control and the property read then throws,
            // so only rows made by CreateRow can be passed here.
            return (row as SequencingChoice).Choice;
        }

        protected override bool RowAnswer(Control row)
        {
            return false;
        }

        protected override void BlankRow(Control row)
        {
            (row as SequencingChoice).BlankChoice = true;
            BlankChoice = true;
            DoneChecking = false;
        }

        private void row_ChoiceChanged(object sender, EventArgs e)
        {
            // A deleted row has already left the panel.
            if ((sender as Control).Parent == null)
                LayoutRows();
            OnQuestionChanged();
        }
    }
}
