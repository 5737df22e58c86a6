using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Text input question: the rows are the answers accepted as typed; each is correct.
    /// </summary>
    public class TextInput : QuestionTypeBase
    {
        public TextInput()
        {
            this.Name = "TextInput";
            lblChoices.Text = "Answers";
        }

        protected override int MinRows
        {
            get { return 1; }
        }

        protected override ButtonBase CreateMark()
        {
            return null;
        }

        protected override bool RowAnswer(Control row)
        {
            return true;
        }
    }
}
