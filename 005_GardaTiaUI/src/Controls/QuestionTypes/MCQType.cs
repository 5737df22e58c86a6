namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Multiple choice question: choices with one correct answer.
    /// </summary>
    public class MCQType : QuestionTypeBase
    {
        public MCQType()
        {
            this.Name = "MCQType";
        }
    }
}
