using System;
using System.Drawing;
using System.Windows.Forms;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// Fun family question: each choice is its text, label and score, stored joined by "*__*".
    /// </summary>
    public class FamilyQuestion : QuestionTypeBase
    {
        private static readonly string[] ChoiceSplitter = new string[] { "*__*" };

        public FamilyQuestion()
        {
            this.Name = "FamilyQuestion";
            lblChoices.Text = "Choice / Label / Score";
        }

        protected override Control CreateRow(string choice, bool answer)
        {
            Panel row = NewRow();
            string[] parts = choice.Split(ChoiceSplitter, StringSplitOptions.None);
            string[] names = new string[] { "txtChoice", "txtLabel", "txtScore" };
            int[] widths = new int[] { 200, 60, 50 };
            int left = 0;
            for (int i = 0; i < names.Length; i++)
            {
                TextBox txt = new TextBox();
                txt.Name = names[i];
                txt.Location = new Point(left, 0);
                txt.Size = new Size(widths[i], 20);
                txt.Text = i < parts.Length ? parts[i] : string.Empty;
                txt.Leave += new EventHandler(control_Changed);
                row.Controls.Add(txt);
                left += widths[i] + 4;
            }
            return row;
        }

        protected override string RowChoice(Control row)
        {
            return row.Controls["txtChoice"].Text + ChoiceSplitter[0] + row.Controls["txtLabel"].Text + ChoiceSplitter[0] + row.Controls["txtScore"].Text;
        }

        /// <summary>
        /// Only a row with all three parts empty is left out; a part left blank is refused by the
        /// editor.
        /// </summary>
        protected override bool RowIsBlank(Control row)
        {
            return RowChoice(row).Replace(ChoiceSplitter[0], string.Empty).Trim().Length == 0;
        }
    }
}
