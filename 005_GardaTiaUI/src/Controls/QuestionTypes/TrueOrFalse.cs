using System.Collections.Generic;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// True or false question: the two choices are fixed, one is marked correct.
    /// </summary>
    public class TrueOrFalse : QuestionTypeBase
    {
        public TrueOrFalse()
        {
            this.Name = "TrueOrFalse";
            btnAdd.Visible = false;
        }

        protected override bool Deletable
        {
            get { return false; }
        }

        /// <summary>
        /// Always the rows True and False; a stored flag is kept for the choice of the same name.
        /// </summary>
        protected override void ShowChoices(IEnumerable<KeyValuePair<string, bool>> items)
        {
            Dictionary<string, bool> answers = new Dictionary<string, bool>();
            foreach (KeyValuePair<string, bool> item in items)
                answers[item.Key] = item.Value;
            pnlChoices.Controls.Clear();
            foreach (string choice in new string[] { "True", "False" })
            {
                Control row = AddRow(choice, answers.ContainsKey(choice) && answers[choice]);
                (row.Controls["txtChoice"] as TextBox).ReadOnly = true;
            }
        }
    }
}
