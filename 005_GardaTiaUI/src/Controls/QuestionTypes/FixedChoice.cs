namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Fixed choice question: as many choice rows as MaxChoices, none may be left blank.
    /// </summary>
    public class FixedChoice : QuestionTypeBase
    {
        public FixedChoice()
        {
            this.Name = "FixedChoice";
            btnAdd.Visible = false;
        }

        protected override int MinRows
        {
            get { return MaxChoices; }
        }

        protected override bool Deletable
        {
            get { return false; }
        }

        /// <summary>
        /// The editor refuses the question with its blank-choice message.
        /// </summary>
        protected override void BlankRow(System.Windows.Forms.Control row)
        {
            BlankChoice = true;
        }
    }
}
