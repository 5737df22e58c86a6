using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Multiple choice multiple answer question: any number of choices may be marked correct.
    /// </summary>
    public class MCMAType : QuestionTypeBase
    {
        public MCMAType()
        {
            this.Name = "MCMAType";
        }

        protected override ButtonBase CreateMark()
        {
            return new CheckBox();
        }
    }
}
