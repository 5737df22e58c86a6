/*
 * Turns the question control into one with a free-text answer: the choice list is hidden and a
 * multiline box of the same place and size takes its place, with AnswerText and AnswerTextLength
 * mapped onto that box's text and MaxLength.
 */
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Descriptive answer question: the question and its model answer, kept in the answerText
    /// attribute; answerTextLength limits the answer's length.
    /// </summary>
    public class DescriptiveAnswer : QuestionTypeBase
    {
        private TextBox txtAnswer;

        public DescriptiveAnswer()
        {
            this.Name = "DescriptiveAnswer";
            lblChoices.Text = "Answer Text";
            pnlChoices.Visible = false;
            btnAdd.Visible = false;
            txtAnswer = new TextBox();
            txtAnswer.Location = pnlChoices.Location;
            txtAnswer.Multiline = true;
            txtAnswer.Name = "txtAnswer";
            txtAnswer.Size = pnlChoices.Size;
            txtAnswer.TabIndex = 1;
            // Leaving the box raises QuestionChanged like the other fields.
            txtAnswer.Leave += new System.EventHandler(control_Changed);
            this.Controls.Add(txtAnswer);
        }

        protected override int MinRows
        {
            // Zero keeps ShowChoices from padding the hidden panel with empty rows.
            get { return 0; }
        }

        public override string AnswerText
        {
            get { return txtAnswer.Text; }
            set { txtAnswer.Text = value; }
        }

        public override int AnswerTextLength
        {
            get { return txtAnswer.MaxLength; }
            set { txtAnswer.MaxLength = value; }
        }
    }
}
