namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Feedback question: only the question text; it has no choices and no answer.
    /// </summary>
    public class FeedbackType : QuestionTypeBase
    {
        public FeedbackType()
        {
            this.Name = "FeedbackType";
            lblChoices.Visible = false;
            pnlChoices.Visible = false;
            btnAdd.Visible = false;
        }

        protected override int MinRows
        {
            get { return 0; }
        }
    }
}
