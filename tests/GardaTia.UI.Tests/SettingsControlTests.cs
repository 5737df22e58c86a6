using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using GardaTia.UI.Controls;
using Xunit;

// libgdiplus measures text through Pango, which does not take two threads at once.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GardaTia.UI.Tests
{
    public class SettingsControlTests
    {
        // The core pack's template in the install image.
        private static XmlDocument LoadTemplate()
        {
            DirectoryInfo dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "setup")))
                dir = dir.Parent;
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(dir.FullName, "setup", "YawnBuster Essentials", "Info", "Raise Hands.xml"));
            return doc;
        }

        private static XmlNode Item(XmlDocument doc, string name)
        {
            return doc.SelectSingleNode("//*[@name='" + name + "']");
        }

        // Raises a protected event method (OnLeave, OnClick) as the user's focus change or click would.
        private static void Raise(Control c, string method)
        {
            typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { EventArgs.Empty });
        }

        [Fact]
        public void TabControlBuildsOneTabPerTabWithItsFields()
        {
            BrilanixTabControl tabs = new BrilanixTabControl();
            tabs.XmlData = LoadTemplate().DocumentElement;

            Assert.Equal(new[] { "Questions", "Rounds", "Look" }, tabs.TabPages.Cast<TabPage>().Select(t => t.Text));
            Assert.IsType<QuestionList>(tabs.TabPages[0].Controls[0]);
            Control[] rounds = tabs.TabPages[1].Controls.Cast<Control>().ToArray();
            Assert.Equal(new[] { typeof(Label), typeof(NumericUpDown), typeof(NormalSettings), typeof(SimplePopup), typeof(BriefPopup) }, rounds.Select(c => c.GetType()));
            Control look = tabs.TabPages[2].Controls[0];
            Assert.Equal(new[] { typeof(SuperCombo), typeof(FontDlg), typeof(ColorDlg), typeof(Choice), typeof(StringControl), typeof(ImageControl), typeof(ScenarioType), typeof(MatchPair) },
                look.Controls.Cast<Control>().Skip(2).Select(c => c.GetType()));
        }

        [Fact]
        public void HookedComboAddsAndRemovesItsDependentFields()
        {
            XmlDocument doc = LoadTemplate();
            NormalSettings settings = new NormalSettings();
            int changed = 0;
            settings.Changed += (s, e) => changed++;
            settings.XmlData = doc.SelectSingleNode("//Setting[@name='Rounds']");
            Func<string[]> fields = () => settings.Controls.OfType<StringControl>().Select(c => c.GroupName).ToArray();
            ComboBoxControl combo = settings.Controls.OfType<ComboBoxControl>().Single();

            Assert.Equal(new[] { "Title", "Round 1 Title", "Round 2 Title" }, fields());
            combo.SelectedIndex = 2;
            Assert.Equal(new[] { "Title", "Round 1 Title", "Round 2 Title", "Round 3 Title" }, fields());
            combo.SelectedIndex = 0;
            Assert.Equal(new[] { "Title", "Round 1 Title" }, fields());
            Assert.Equal("1", Item(doc, "Number of Rounds").Attributes["value"].Value);
            Assert.Equal(3, changed);
        }

        [Fact]
        public void PickersWriteThePickedValueIntoTheItemAndRaiseChanged()
        {
            XmlDocument doc = LoadTemplate();
            int changed = 0;
            EventHandler count = (s, e) => changed++;

            BooleanControl sound = new BooleanControl();
            sound.XmlData = Item(doc, "Play Sound");
            sound.Changed += count;
            sound.chkValue.Checked = false;
            Assert.Equal("false", Item(doc, "Play Sound").Attributes["value"].Value);

            Choice timer = new Choice();
            timer.XmlData = Item(doc, "Timer");
            timer.Changed += count;
            timer.Controls[1].Controls.OfType<RadioButton>().Single(r => r.Text == "60 s").Checked = true;
            Assert.Equal("60 s", Item(doc, "Timer").Attributes["value"].Value);

            ColorDlg color = new ColorDlg();
            color.XmlData = Item(doc, "Question Color");
            color.Changed += count;
            color.pnlColor.BackColor = Color.FromArgb(255, 128, 0);
            Assert.Equal("#FF8000", Item(doc, "Question Color").Attributes["value"].Value);

            FontDlg font = new FontDlg();
            font.XmlData = Item(doc, "Question Font");
            font.Changed += count;
            font.lblDispFont.Font = new Font(font.lblDispFont.Font.FontFamily, 14, FontStyle.Bold);
            Assert.Equal(font.lblDispFont.Font.Name + "*14*Bold", Item(doc, "Question Font").Attributes["value"].Value);

            Assert.Equal(4, changed);
        }

        [Fact]
        public void TypedTextIsWrittenOnLeavingTheBox()
        {
            XmlDocument doc = LoadTemplate();
            TextBoxControl text = new TextBoxControl();
            bool changed = false;
            text.Changed += (s, e) => changed = true;
            text.XmlData = Item(doc, "Instructions");

            Assert.Equal("Raise your hand as soon as you know the answer.", text.txtText.Text);
            text.txtText.Text = "  Hands up!  ";
            Raise(text.txtText, "OnLeave");
            Assert.Equal("Hands up!", Item(doc, "Instructions").InnerText);
            Assert.True(changed);
        }

        [Fact]
        public void PickingAStyleTileSetsTheSuperComboValue()
        {
            XmlDocument doc = LoadTemplate();
            SuperCombo combo = new SuperCombo();
            combo.XmlData = Item(doc, "Board Style");
            bool changed = false;
            combo.Changed += (s, e) => changed = true;

            Panel tiles = (Panel)typeof(SuperCombo).GetField("pnl", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(combo);
            FlashWrapper chalk = tiles.Controls.OfType<FlashWrapper>().Single(t => t.Style == "Chalk Style");
            Raise(chalk, "OnClick");
            Assert.Equal("Chalk", Item(doc, "Board Style").Attributes["value"].Value);
            Assert.True(changed);
        }
    }
}
