/*
 * Tests the settings controls against the core pack's Raise Hands template. Each test loads the
 * template as an XmlDocument, binds a control or one of its nodes through XmlData, and edits it as
 * a user would. It then checks that the edit is written into that same document and that Changed
 * is raised. Protected On* methods, private fields and a timer that closes modal dialogs stand in
 * for the mouse, the keyboard and the user's answers to dialogs. The tests run one at a time.
 */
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
    /// <summary>
    /// Each test loads its own copy of the template, so edits never carry over from one test to the
    /// next.
    /// </summary>
    public class SettingsControlTests
    {
        // The core pack's template in the install image.
        private static XmlDocument LoadTemplate()
        {
            // Climbs from the test binaries towards the root until a folder holding setup is
            // found; nothing stops the climb at the root, so the run must start somewhere below
            // such a folder.
            DirectoryInfo dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "setup")))
                dir = dir.Parent;
            XmlDocument doc = new XmlDocument();
            doc.Load(Path.Combine(dir.FullName, "setup", "YawnBuster Essentials", "Info", "Raise Hands.xml"));
            return doc;
        }

        private static XmlNode Item(XmlDocument doc, string name)
        {
            // Matches any element with that name attribute and returns the first in document
            // order; a name holding a single quote would end the XPath literal early.
            return doc.SelectSingleNode("//*[@name='" + name + "']");
        }

        // Raises a protected event method (OnLeave, OnClick) as the user's focus change or click would.
        private static void Raise(Control c, string method)
        {
            // Looked up on Control rather than on the runtime type, so the same call works for a
            // TextBox, a Button or a custom control.
            typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { EventArgs.Empty });
        }

        // Runs the action while a timer closes each dialog or message box that comes up with OK.
        private static void AnsweringOk(Action action)
        {
            // A Windows Forms timer ticks on the UI thread, so it also fires inside a modal
            // dialog's own message loop while action is blocked in ShowDialog.
            Timer timer = new Timer();
            timer.Interval = 50;
            timer.Tick += delegate
            {
                // The forms are copied to an array first, because closing a modal form by setting
                // its DialogResult takes it out of OpenForms during the loop.
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToArray())
                    f.DialogResult = DialogResult.OK;
            };
            timer.Start();
            try { action(); }
            finally { timer.Stop(); }
        }

        [Fact]
        public void TabControlBuildsOneTabPerTabWithItsFields()
        {
            BrilanixTabControl tabs = new BrilanixTabControl();
            tabs.XmlData = LoadTemplate().DocumentElement;

            // Tabs follow the order of the template's Tab elements.
            Assert.Equal(new[] { "Questions", "Rounds", "Look" }, tabs.TabPages.Cast<TabPage>().Select(t => t.Text));
            Assert.IsType<QuestionList>(tabs.TabPages[0].Controls[0]);
            Control[] rounds = tabs.TabPages[1].Controls.Cast<Control>().ToArray();
            Assert.Equal(new[] { typeof(Label), typeof(NumericUpDown), typeof(NormalSettings), typeof(SimplePopup), typeof(BriefPopup) }, rounds.Select(c => c.GetType()));
            Control look = tabs.TabPages[2].Controls[0];
            // The first two child controls of the Look page are left unchecked; only the field
            // controls after them are compared, in template order.
            Assert.Equal(new[] { typeof(SuperCombo), typeof(FontDlg), typeof(ColorDlg), typeof(Choice), typeof(StringControl), typeof(ImageControl), typeof(ScenarioType), typeof(MatchPair) },
                look.Controls.Cast<Control>().Skip(2).Select(c => c.GetType()));
        }

        [Fact]
        public void TabControlWritesUpDownAndBriefPopupEditsIntoTheTemplate()
        {
            // Popup elements in lower case, which the parsing accepts.
            XmlDocument doc = new XmlDocument();
            // The assertion at the end looks the node up as //popup, so it passes only if the
            // lower-case element is the one the control parsed.
            doc.LoadXml(LoadTemplate().OuterXml.Replace("<Popup ", "<popup ").Replace("</Popup>", "</popup>"));
            BrilanixTabControl tabs = new BrilanixTabControl();
            tabs.XmlData = doc.DocumentElement;
            int changed = 0;
            tabs.Changed += (s, e) => changed++;
            Form host = new Form();
            host.Controls.Add(tabs);
            host.Show();

            // A NumericUpDown writes to defaultvalue, not value, and raises Changed once for one
            // edit.
            tabs.TabPages[1].Controls.OfType<NumericUpDown>().Single().Value = 4;
            Assert.Equal("4", Item(doc, "Number of Teams").Attributes["defaultvalue"].Value);
            Assert.Equal(1, changed);

            BriefPopup scoring = tabs.TabPages[1].Controls.OfType<BriefPopup>().Single();
            // The BriefPopup's only button opens a dialog that AnsweringOk confirms; afterwards
            // the control must still point at the document's own node, not at a copy.
            AnsweringOk(() => Raise(scoring.Controls.OfType<Button>().Single(), "OnClick"));
            Assert.Same(scoring.XmlData, doc.SelectSingleNode("//popup[@name='Scoring']"));
            Assert.Equal(2, changed);
            host.Dispose();
        }

        [Fact]
        public void HookedComboAddsAndRemovesItsDependentFields()
        {
            XmlDocument doc = LoadTemplate();
            // A combo that is no dependent stays, whatever its caption.
            XmlDocumentFragment timer = doc.CreateDocumentFragment();
            // This combo has no hookId, so it is not the combo whose selection adds and removes
            // fields.
            timer.InnerXml = "<Item type=\"combo\" name=\"Start Timer\" value=\"No\"><![CDATA[Yes|No]]></Item>";
            Item(doc, "Number of Rounds").ParentNode.InsertBefore(timer, Item(doc, "Number of Rounds"));
            NormalSettings settings = new NormalSettings();
            int changed = 0;
            settings.Changed += (s, e) => changed++;
            settings.XmlData = doc.SelectSingleNode("//Setting[@name='Rounds']");
            Func<string[]> fields = () => settings.Controls.OfType<StringControl>().Select(c => c.GroupName)
                .Concat(settings.Controls.OfType<ComboBoxControl>().Select(c => c.XmlData.Attributes["name"].Value)).ToArray();
            // Exactly one combo in the Rounds setting carries hookId.
            ComboBoxControl combo = settings.Controls.OfType<ComboBoxControl>().Single(c => c.XmlData.Attributes["hookId"] != null);

            // fields lists the StringControls first, then the combos, so new round titles appear
            // before the combos.
            Assert.Equal(new[] { "Title", "Round 1 Title", "Round 2 Title", "Start Timer", "Number of Rounds" }, fields());
            // Index 2 gives three round titles, so index i shows i+1 of them; going from index 1
            // to 2 adds "Round 3 Title".
            combo.SelectedIndex = 2;
            Assert.Equal(new[] { "Title", "Round 1 Title", "Round 2 Title", "Round 3 Title", "Start Timer", "Number of Rounds" }, fields());
            // Going back to index 0 removes titles 2 and 3 and stores "1" in the Number of Rounds
            // value.
            combo.SelectedIndex = 0;
            Assert.Equal(new[] { "Title", "Round 1 Title", "Start Timer", "Number of Rounds" }, fields());
            Assert.Equal("1", Item(doc, "Number of Rounds").Attributes["value"].Value);
            // Each combo raises Changed once as it loads, then on each selection.
            Assert.Equal(4, changed);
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
            // The box is unticked by setting the CheckBox directly; the value is stored in lower
            // case.
            sound.chkValue.Checked = false;
            Assert.Equal("false", Item(doc, "Play Sound").Attributes["value"].Value);

            Choice timer = new Choice();
            timer.XmlData = Item(doc, "Timer");
            timer.Changed += count;
            // The radio buttons sit in the Choice's second child control, and the caption of the
            // one picked is stored as the value.
            timer.Controls[1].Controls.OfType<RadioButton>().Single(r => r.Text == "60 s").Checked = true;
            Assert.Equal("60 s", Item(doc, "Timer").Attributes["value"].Value);

            ColorDlg color = new ColorDlg();
            color.XmlData = Item(doc, "Question Color");
            color.Changed += count;
            // Stored as #RRGGBB in upper-case hex: 255, 128, 0 becomes FF, 80, 00, giving #FF8000.
            color.pnlColor.BackColor = Color.FromArgb(255, 128, 0);
            Assert.Equal("#FF8000", Item(doc, "Question Color").Attributes["value"].Value);

            FontDlg font = new FontDlg();
            font.XmlData = Item(doc, "Question Font");
            font.Changed += count;
            font.lblDispFont.Font = new Font(font.lblDispFont.Font.FontFamily, 14, FontStyle.Bold);
            // Stored as name*size*style; a bold 14-point font gives Name*14*Bold.
            Assert.Equal(font.lblDispFont.Font.Name + "*14*Bold", Item(doc, "Question Font").Attributes["value"].Value);

            // Each of the four pickers raised Changed once for its single edit.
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

            // The box starts from the Instructions element's inner text.
            Assert.Equal("Raise your hand as soon as you know the answer.", text.txtText.Text);
            text.txtText.Text = "  Hands up!  ";
            Raise(text.txtText, "OnLeave");
            // The text is trimmed and stored as InnerText only when focus leaves the box; Changed
            // is then raised.
            Assert.Equal("Hands up!", Item(doc, "Instructions").InnerText);
            Assert.True(changed);

            // A cleared number box whose range holds 0 shows and stores the minimum.
            XmlElement time = (XmlElement)Item(doc, "Time per Question");
            time.SetAttribute("min", "0");
            StringControl number = new StringControl();
            number.XmlData = time;
            number.txtString.Text = "";
            // Leaving the box may bring up a message box, which AnsweringOk closes.
            AnsweringOk(() => Raise(number.txtString, "OnLeave"));
            Assert.Equal("0", number.txtString.Text);
            Assert.Equal("0", time.GetAttribute("value"));
        }

        [Fact]
        public void PickingAStyleTileSetsTheSuperComboValue()
        {
            XmlDocument doc = LoadTemplate();
            // Replaces the option list held in the item's first child node with three styles.
            Item(doc, "Board Style").FirstChild.Value = "Classic|Chalk|Steel";
            SuperCombo combo = new SuperCombo();
            combo.XmlData = Item(doc, "Board Style");
            bool changed = false;
            combo.Changed += (s, e) => changed = true;

            // The tiles are kept in the private pnl panel; each tile's Style is its option
            // followed by " Style".
            Panel tiles = (Panel)typeof(SuperCombo).GetField("pnl", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(combo);
            FlashWrapper chalk = tiles.Controls.OfType<FlashWrapper>().Single(t => t.Style == "Chalk Style");
            Raise(chalk, "OnClick");
            // The stored value is the bare option, without " Style".
            Assert.Equal("Chalk", Item(doc, "Board Style").Attributes["value"].Value);
            Assert.True(changed);
            // A style spelt with the suffix's letters keeps them.
            Raise(tiles.Controls.OfType<FlashWrapper>().Single(t => t.Style == "Steel Style"), "OnClick");
            Assert.Equal("Steel", Item(doc, "Board Style").Attributes["value"].Value);
        }

        [Fact]
        public void StyleButtonOpensTheTilesOnlyOnceTheyAreBuilt()
        {
            // Before any data there are no tiles to show.
            SuperCombo combo = new SuperCombo();
            // Clicking before any XmlData is set must not throw and shows nothing.
            Raise(combo.btnPopup, "OnClick");

            XmlDocument doc = LoadTemplate();
            ((XmlElement)Item(doc, "Board Style")).RemoveAttribute("suffix");
            combo.XmlData = Item(doc, "Board Style");
            Raise(combo.btnPopup, "OnClick");
            Popup popup = (Popup)typeof(SuperCombo).GetField("popup", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(combo);
            Assert.True(popup.Visible);
            // Hidden again so that no popup window outlives the test.
            popup.Hide();
        }
    }
}
