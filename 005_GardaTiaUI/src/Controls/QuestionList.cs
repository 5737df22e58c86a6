/*
 * Shows the question elements under one XML container node as a list in a Windows Forms user
 * control, and lets the user add, edit, delete and reorder those questions. Assigning XmlData runs
 * Parse, which fills the list and reads limits and options from the container's attributes. Each
 * edit changes the list row and the XML child at the same index, so row i and child i always refer
 * to the same question. New and changed questions go through a modal question editor form, and the
 * Changed event is raised after a delete or after a successful add or edit.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using GardaTia.Resources;

namespace GardaTia.UI.Controls
{
	public class QuestionList : UserControl
	{
		#region Controls

		private System.Windows.Forms.Label lblQuestions;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.ListView lvQuestions;
		private System.Windows.Forms.Button btnUp;
		private System.Windows.Forms.Button btnDown;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnEdit;
		private System.Windows.Forms.Button btnImport;
		private System.Windows.Forms.Button btnExport;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.ColumnHeader clmnQuestionText;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.Panel panel2;

		#endregion

		#region Instance Variables

		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// The container node whose child nodes are the questions. Its attributes carry max, min,
		/// question types, difficulty levels and editor options, and all handlers except Import and
		/// Export dereference it, so XmlData must be set first.
		/// </summary>
		private XmlNode _xmlData = null;
		private List<string> _questionTypes = null;
		private List<string> _questionDiffLevel = null;
		/// <summary>
		/// Default limits. Parse replaces these only with positive values read from the max and min
		/// attributes.
		/// </summary>
		private int _maxNumberOfQuestions = 100;
		private int _minNumberOfQuestions = 1;
		/// <summary>
		/// These flags are recalculated only in Parse, in the Delete handler and in AddQuestion.
		/// The Add and Delete buttons read the value from the last recalculation.
		/// </summary>
		private Boolean _hasMinimumLimitReached = false;
		private Boolean _hasMaximumLimitReached = false;
		private Boolean _quesSetScore = false;
        /// <summary>
        /// The raw split of questionDifficultyLevel, duplicates included. Its length is the end
        /// point used by the RemoveRange that trims difficulty levels.
        /// </summary>
        string[] qDiffLevel = null;
        int totalDiffLevels = 0;

		#endregion

		/// <summary>
		/// Outlives the ListView's own selection. ItemSelectionChanged sets it whenever any item is
		/// selected or deselected, so Edit and Delete still act on the last item touched after the
		/// list loses its selection.
		/// </summary>
		private ListViewItem SelectedItem = null;

		//Constructor
		public QuestionList()
		{
			// Delete is wired inside InitializeComponent and so is left out here. Wiring it again
			// would run the delete handler twice per click.
			InitializeComponent();
			btnExport.Click += new EventHandler(btnExport_Click);
			btnImport.Click += new EventHandler(btnImport_Click);
			btnEdit.Click += new EventHandler(btnEdit_Click);
			btnAdd.Click += new EventHandler(btnAdd_Click);
			btnUp.Click += new EventHandler(btnUp_Click);
			btnDown.Click += new EventHandler(btnDown_Click);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.lblQuestions = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.lvQuestions = new System.Windows.Forms.ListView();
			this.clmnQuestionText = new System.Windows.Forms.ColumnHeader();
			this.btnExport = new System.Windows.Forms.Button();
			this.btnImport = new System.Windows.Forms.Button();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.btnEdit = new System.Windows.Forms.Button();
			this.btnDown = new System.Windows.Forms.Button();
			this.btnUp = new System.Windows.Forms.Button();
			this.panel2 = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// lblQuestions
			// 
			this.lblQuestions.AutoSize = true;
			this.lblQuestions.ForeColor = System.Drawing.Color.Brown;
			this.lblQuestions.Location = new System.Drawing.Point(-1, 3);
			this.lblQuestions.Name = "lblQuestions";
			this.lblQuestions.Size = new System.Drawing.Size(55, 13);
			this.lblQuestions.TabIndex = 0;
			this.lblQuestions.Text = "Questions";
			// 
			// panel1
			// 
			this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
			| System.Windows.Forms.AnchorStyles.Right)));
			this.panel1.BackColor = System.Drawing.SystemColors.ControlDark;
			this.panel1.Location = new System.Drawing.Point(61, 10);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(314, 1);
			this.panel1.TabIndex = 1;
			// 
			// lvQuestions
			// 
			this.lvQuestions.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
			| System.Windows.Forms.AnchorStyles.Right)));
			this.lvQuestions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
			this.clmnQuestionText});
			this.lvQuestions.FullRowSelect = true;
			this.lvQuestions.Location = new System.Drawing.Point(0, 21);
			this.lvQuestions.MultiSelect = false;
			this.lvQuestions.Name = "lvQuestions";
			this.lvQuestions.Size = new System.Drawing.Size(350, 107);
			this.lvQuestions.TabIndex = 3;
			this.lvQuestions.UseCompatibleStateImageBehavior = false;
			this.lvQuestions.View = System.Windows.Forms.View.Details;
			this.lvQuestions.SelectedIndexChanged += new System.EventHandler(this.lvQuestions_SelectedIndexChanged);
			this.lvQuestions.DoubleClick += new System.EventHandler(this.lvQuestions_DoubleClick);
			this.lvQuestions.Leave += new System.EventHandler(this.lvQuestions_Leave);
			this.lvQuestions.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lvQuestions_ItemSelectionChanged);
			this.lvQuestions.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lvQuestions_KeyUp);
			this.lvQuestions.Click += new System.EventHandler(this.lvQuestions_Click);
			// 
			// clmnQuestionText
			// 
			this.clmnQuestionText.Text = "Question Text";
			this.clmnQuestionText.Width = 319;
			// 
			// btnExport
			// 
			this.btnExport.Location = new System.Drawing.Point(295, 137);
			this.btnExport.Name = "btnExport";
			this.btnExport.Size = new System.Drawing.Size(61, 23);
			this.btnExport.TabIndex = 1;
			this.btnExport.Text = "E&xport";
			this.btnExport.UseVisualStyleBackColor = true;
			this.btnExport.Visible = false;
			// 
			// btnImport
			// 
			this.btnImport.Location = new System.Drawing.Point(235, 137);
			this.btnImport.Name = "btnImport";
			this.btnImport.Size = new System.Drawing.Size(61, 23);
			this.btnImport.TabIndex = 2;
			this.btnImport.Text = "&Import";
			this.btnImport.UseVisualStyleBackColor = true;
			this.btnImport.Visible = false;
			// 
			// btnAdd
			// 
			this.btnAdd.BackColor = System.Drawing.Color.Transparent;
			this.btnAdd.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
			this.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnAdd.ForeColor = System.Drawing.Color.Black;
			this.btnAdd.Location = new System.Drawing.Point(0, 135);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(70, 25);
			this.btnAdd.TabIndex = 4;
			this.btnAdd.Text = "&Add";
			this.toolTip1.SetToolTip(this.btnAdd, "Add new question");
			this.btnAdd.UseVisualStyleBackColor = false;
			// 
			// btnDelete
			// 
			this.btnDelete.BackColor = System.Drawing.Color.Transparent;
			this.btnDelete.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
			this.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnDelete.ForeColor = System.Drawing.Color.Black;
			this.btnDelete.Location = new System.Drawing.Point(150, 135);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(70, 25);
			this.btnDelete.TabIndex = 0;
			this.btnDelete.Text = "&Delete";
			this.toolTip1.SetToolTip(this.btnDelete, "Delete selected question");
			this.btnDelete.UseVisualStyleBackColor = false;
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnEdit
			// 
			this.btnEdit.BackColor = System.Drawing.Color.Transparent;
			this.btnEdit.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.buttonbg70x25;
			this.btnEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnEdit.ForeColor = System.Drawing.Color.Black;
			this.btnEdit.Location = new System.Drawing.Point(75, 135);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Size = new System.Drawing.Size(70, 25);
			this.btnEdit.TabIndex = 3;
			this.btnEdit.Text = "&Edit";
			this.toolTip1.SetToolTip(this.btnEdit, "Edit selected question");
			this.btnEdit.UseVisualStyleBackColor = false;
			// 
			// btnDown
			// 
			this.btnDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnDown.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.bottomarrow;
			this.btnDown.Location = new System.Drawing.Point(355, 79);
			this.btnDown.Name = "btnDown";
			this.btnDown.Size = new System.Drawing.Size(20, 20);
			this.btnDown.TabIndex = 5;
			this.toolTip1.SetToolTip(this.btnDown, "Move down");
			this.btnDown.UseVisualStyleBackColor = true;
			// 
			// btnUp
			// 
			this.btnUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.btnUp.BackgroundImage = global::GardaTia.UI.Controls.Properties.Resources.toparrow;
			this.btnUp.Location = new System.Drawing.Point(355, 58);
			this.btnUp.Name = "btnUp";
			this.btnUp.Size = new System.Drawing.Size(20, 20);
			this.btnUp.TabIndex = 4;
			this.toolTip1.SetToolTip(this.btnUp, "Move up");
			this.btnUp.UseVisualStyleBackColor = true;
			// 
			// panel2
			// 
			this.panel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
			| System.Windows.Forms.AnchorStyles.Right)));
			this.panel2.BackColor = System.Drawing.SystemColors.ControlDark;
			this.panel2.Location = new System.Drawing.Point(0, 165);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(375, 1);
			this.panel2.TabIndex = 6;
			// 
			// QuestionList
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnEdit);
			this.Controls.Add(this.btnDown);
			this.Controls.Add(this.btnUp);
			this.Controls.Add(this.btnImport);
			this.Controls.Add(this.btnExport);
			this.Controls.Add(this.lvQuestions);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.lblQuestions);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Name = "QuestionList";
			this.Size = new System.Drawing.Size(380, 170);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion

		#region Events

		public event EventHandler Changed;

		[Category("Brilanix Events")]
		public event EventHandler DeleteClick;

		[Category("Brilanix Events")]
		public event EventHandler ExportClick;

		[Category("Brilanix Events")]
		public event EventHandler ImportClick;

		#endregion

		#region Properties

		/// <summary>
		/// When true, the editor is told to hide score and difficulty-level options, whatever the
		/// XML attributes say.
		/// </summary>
		public Boolean ShowQuesSetScore
		{
			get { return _quesSetScore; }
			set { _quesSetScore = value; }
		}

		#endregion

		#region Events

		private void btnEdit_Click(object sender, EventArgs e)
		{
			ShowEditor();
		}

		private void btnDown_Click(object sender, EventArgs e)
		{
			// Swaps the selected row with the one below it and moves the matching XML child the
			// same way, which keeps row/child indexes aligned. Nothing happens on the last row.
			if (lvQuestions.SelectedItems.Count > 0)
			{
				 SelectedItem = lvQuestions.SelectedItems[0];
				if (SelectedItem != null)
				{
					int index = SelectedItem.Index;
					ListViewItem tempLvi = lvQuestions.Items[index];
					if (index < lvQuestions.Items.Count - 1)
					{
						lvQuestions.Items.RemoveAt(index);
						lvQuestions.Items.Insert(index + 1, tempLvi);
						// Once the node is removed, ChildNodes[index] is the former next sibling,
						// and inserting after it puts the node at index+1. For example, moving
						// index 2 of 5 puts the old child 3 at 2 and this node at 3.
						XmlNode node = _xmlData.RemoveChild(_xmlData.ChildNodes[index]);
						_xmlData.InsertAfter(node, _xmlData.ChildNodes[index]);
					}
				}
			}
		}

		private void btnUp_Click(object sender, EventArgs e)
		{
			if (lvQuestions.SelectedItems.Count > 0)
			{
				SelectedItem = lvQuestions.SelectedItems[0];
				if (SelectedItem != null)
				{
					int index = SelectedItem.Index;
					ListViewItem tempLvi = lvQuestions.Items[index];
					if (index > 0)
					{
						lvQuestions.Items.RemoveAt(index);
						lvQuestions.Items.Insert(index - 1, tempLvi);
						// After removal, ChildNodes[index-1] is still the previous neighbour, so
						// InsertBefore puts the node at index-1, matching the list row.
						XmlNode node = _xmlData.RemoveChild(_xmlData.ChildNodes[index]);
						_xmlData.InsertBefore(node, _xmlData.ChildNodes[index-1]);
					}
				}
			}
		}
		
		private void btnAdd_Click(object sender, EventArgs e)
		{
			if(_hasMaximumLimitReached)
				MessageBox.Show("You can add up to " + _maxNumberOfQuestions.ToString() + " question(s).", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			else
				AddQuestion();
		}

		/// <summary>
		/// Import and Export only forward the click to subscribers. Loading or saving questions
		/// happens outside this control.
		/// </summary>
		private void btnImport_Click(object sender, EventArgs e)
		{
			if (ImportClick != null)
				ImportClick(sender, e);
		}

		private void btnExport_Click(object sender, EventArgs e)
		{
			if (ExportClick != null)
				ExportClick(sender, e);
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			// The minimum check comes before selection and confirmation. Once the count is at or
			// below min, nothing can be deleted.
			if(_hasMinimumLimitReached)
				MessageBox.Show("You need to have at least  " + _minNumberOfQuestions.ToString() + "  question(s) for this Group Activity.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			else
			{
				if (lvQuestions.SelectedItems.Count > 0)
				{
					SelectedItem = lvQuestions.SelectedItems[0];
				}
				int index = 0;
				// Falls back to the remembered SelectedItem when the ListView currently has no
				// selection.
				if (SelectedItem != null)
				{
					SelectedItem.BackColor = ColorTranslator.FromHtml("#B2B4BF");
					if (MessageBox.Show("Are you sure you want to delete the selected question?", ResourceHandler.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
					{
						index = SelectedItem.Index;
						SelectedItem.Remove();
						// Picks a neighbour to highlight after removal. If the last row was
						// removed, Count equals index and the previous row is chosen. Otherwise
						// the row that moved up into the same index is chosen. With 4 rows,
						// deleting index 3 selects row 2, and deleting index 1 selects the new row
						// 1.
						if (lvQuestions.Items.Count > index - 1)
						{
							if (lvQuestions.Items.Count == index)
							{
								SelectedItem = lvQuestions.Items[index - 1];
								SelectedItem.BackColor = ColorTranslator.FromHtml("#B2B4BF");
							}
							else
							{
								SelectedItem = lvQuestions.Items[index];
								SelectedItem.BackColor = ColorTranslator.FromHtml("#B2B4BF");
							}
						}
						// Removes the XML child at the old row index, which keeps rows and
						// children aligned.
						_xmlData.RemoveChild(_xmlData.ChildNodes[index]);
						if (Changed != null)
							Changed(this, null);
					}
				}
				else
				{
					MessageBox.Show("Please select the question which you want to delete.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				// The limits are recalculated even when the user cancels or nothing was selected.
				_hasMaximumLimitReached = (lvQuestions.Items.Count >= _maxNumberOfQuestions);
				_hasMinimumLimitReached = (lvQuestions.Items.Count <= _minNumberOfQuestions);
				btnEdit.Enabled = (lvQuestions.Items.Count > 0);
			}
		}

		private void lvQuestions_DoubleClick(object sender, EventArgs e)
		{
			ShowEditor();
		}

		#endregion

		#region Methods
		
		public XmlNode XmlData
		{
			get
			{
				return _xmlData;
			}
			set
			{
				// Setting the property always re-parses. A null value is stored, but Parse leaves
				// the list as it was.
				_xmlData = value;
				Parse(_xmlData);
			}
		}

		/// <summary>
		/// Rebuilds every row from the container's children. The first child of each question
		/// supplies the row text and the type attribute supplies a subitem. A second and third
		/// child, when present, become further subitems with the "$$||$$" marker shown as commas.
		/// </summary>
		private void Parse(XmlNode xmlData)
		{
			
			if (xmlData != null)
			{
                
				lvQuestions.Items.Clear();
				foreach (XmlNode node in xmlData.ChildNodes)
				{
					ListViewItem lvi = new ListViewItem();
					lvi.SubItems[0].Text = node.FirstChild.Value;
					lvi.SubItems.Add(node.Attributes["type"].Value);
					if(node.ChildNodes.Count > 1)
                        lvi.SubItems.Add(node.ChildNodes[1].Value.Replace("$$||$$", ","));
					if (node.ChildNodes.Count > 2)
                        lvi.SubItems.Add(node.ChildNodes[2].Value.Replace("$$||$$", ","));
					lvQuestions.Items.Add(lvi);
				}
				int count = 0;
                
                // A missing, non-numeric or zero max leaves count at 0, so the earlier maximum
                // stays. With max="10" and 10 questions, the add limit is reached.
                if (((XmlElement)xmlData).HasAttribute("max"))
                    int.TryParse(xmlData.Attributes["max"].Value, out count);
                
				if (count > 0)
					_maxNumberOfQuestions = count;

                count = 0;
                if (((XmlElement)xmlData).HasAttribute("min"))
                    int.TryParse(xmlData.Attributes["min"].Value, out count);

				if (count > 0)
					_minNumberOfQuestions = count;

                // These flags and the Edit button state follow the freshly rebuilt row count.
                _hasMaximumLimitReached = (lvQuestions.Items.Count >= _maxNumberOfQuestions);
                _hasMinimumLimitReached = (lvQuestions.Items.Count <= _minNumberOfQuestions);
                btnEdit.Enabled = (lvQuestions.Items.Count > 0);
                
				// set the question types
				string[] qts = _xmlData.Attributes["questionCompatibility"].Value.Split("|".ToCharArray());
                _questionTypes = new List<string>();
				foreach (string s in qts)
					if (!_questionTypes.Contains(s)) _questionTypes.Add(s);

                // Without this attribute, _questionDiffLevel keeps whatever list it held before.
                if (((XmlElement)_xmlData).HasAttribute("questionDifficultyLevel"))
                {
                    string[] qDiff = _xmlData.Attributes["questionDifficultyLevel"].Value.Split("|".ToCharArray());
                    _questionDiffLevel = new List<string>();
                    foreach (string s in qDiff)
                        if (!_questionDiffLevel.Contains(s)) _questionDiffLevel.Add(s);
                }

                if (((XmlElement)_xmlData).HasAttribute("alternateQuestionText"))
                {
                    lblQuestions.Text = _xmlData.Attributes["alternateQuestionText"].Value;
                }

                if (((XmlElement)_xmlData).HasAttribute("alternateQuestionListText"))
                {
                    lvQuestions.Columns[0].Text = _xmlData.Attributes["alternateQuestionListText"].Value;
                }
			}
		}

		/// <summary>
		/// Opens the editor on the question at the selected row's index. It uses the live selection
		/// if there is one, otherwise the remembered SelectedItem, and shows a message when there
		/// is neither.
		/// </summary>
		private void ShowEditor()
		{
			if (lvQuestions.SelectedItems.Count > 0)
			{
				SelectedItem = lvQuestions.SelectedItems[0];
				SelectedItem.BackColor = ColorTranslator.FromHtml("#B2B4BF");
			}
			if (SelectedItem != null)
			{
				SelectedItem.BackColor = ColorTranslator.FromHtml("#B2B4BF");
				//Retrieve the group names from the xml
				List<String> groups = new List<String>();

				// Group names come from every Setting element in the whole owner document whose
				// name attribute equals "group name", ignoring case. Each child of such an element
				// contributes its name attribute.
				XmlNodeList settingsList = _xmlData.OwnerDocument.GetElementsByTagName("Setting");
				foreach (XmlNode settingsNode in settingsList)
					if (settingsNode.Attributes["name"].Value.ToLower().Equals("group name"))
					{
						foreach (XmlNode groupNode in settingsNode.ChildNodes)
							groups.Add(groupNode.Attributes["name"].Value);
					}

				frmQuestionEditor fqe = new frmQuestionEditor();
				if (ShowQuesSetScore)
				{
					fqe.ShowQuesSetScore = true;
				}
				else
				{
					fqe.ShowQuesSetScore = false;
				}
				fqe.QuestionTypes = _questionTypes;
				if (((XmlElement)_xmlData).HasAttribute("questionDifficultyLevel"))
				{
					qDiffLevel = _xmlData.Attributes["questionDifficultyLevel"].Value.Split("|".ToCharArray());
					totalDiffLevels = qDiffLevel.Length;
					_questionDiffLevel = new List<string>();

					foreach (string s in qDiffLevel)
						if (!_questionDiffLevel.Contains(s)) _questionDiffLevel.Add(s);
				}
				if (((XmlElement)_xmlData).HasAttribute("hookId"))
				{
					// When this container shares a hookId with its previous sibling, difficulty
					// levels from the sibling's value index to the end are dropped. With
					// "Easy|Medium|Hard" and value 2, RemoveRange(2, 1) leaves Easy and Medium. If
					// hookId is present but does not match, QuestionDifficultyLevel is never
					// assigned.
					if (_xmlData.Attributes["hookId"].Value == _xmlData.PreviousSibling.Attributes["hookId"].Value)
					{
						_questionDiffLevel.RemoveRange(Convert.ToInt32(_xmlData.PreviousSibling.Attributes["value"].Value), totalDiffLevels - Convert.ToInt32(_xmlData.PreviousSibling.Attributes["value"].Value));
						fqe.QuestionDifficultyLevel = _questionDiffLevel;
					}
				}
				else
				{
					fqe.QuestionDifficultyLevel = _questionDiffLevel;
				}
				fqe.Groups = groups;

				// An absent or empty markAnswer means true. Otherwise only a case-insensitive
				// "true" gives true.
				if (((XmlElement)_xmlData).HasAttribute("markAnswer") && !String.IsNullOrEmpty(_xmlData.Attributes["markAnswer"].Value))
					fqe.MarkAnswer = _xmlData.Attributes["markAnswer"].Value.ToLower().Equals("true") ? true : false;
				else
					fqe.MarkAnswer = true;

				if (((XmlElement)_xmlData).HasAttribute("showScore") && !String.IsNullOrEmpty(_xmlData.Attributes["showScore"].Value) && !ShowQuesSetScore)
				{
					fqe.ShowScore = _xmlData.Attributes["showScore"].Value.ToLower().Equals("true") ? true : false;

					if (((XmlElement)_xmlData).HasAttribute("QuestionScoreText"))
					{
						fqe.QuestionScoreText = _xmlData.Attributes["QuestionScoreText"].Value;
					}
				}
				else
				{
					fqe.ShowScore = false;
				}

				if (((XmlElement)_xmlData).HasAttribute("questionDifficultyLevel") && !ShowQuesSetScore)
				{
					fqe.ShowQuesDifflevel = true;

					if (((XmlElement)_xmlData).HasAttribute("DifficultyLevelText"))
					{
						fqe.DifficultyLevelText = _xmlData.Attributes["DifficultyLevelText"].Value;
					}
				}
				else
				{
					fqe.ShowQuesDifflevel = false;
				}

				if (((XmlElement)_xmlData).HasAttribute("ShowQuestionType") && !String.IsNullOrEmpty(_xmlData.Attributes["ShowQuestionType"].Value))
					fqe.ShowQuestionType = _xmlData.Attributes["ShowQuestionType"].Value.ToLower().Equals("true") ? true : false;

				// The default is 5 choices. A positive maxChoices replaces it, and an unparsable
				// value makes TryParse write 0, so 5 is kept.
				fqe.MaxChoices = 5;
				int maxChoices = 5;
				if (((XmlElement)_xmlData).HasAttribute("maxChoices") && !String.IsNullOrEmpty(_xmlData.Attributes["maxChoices"].Value))
				{
					int.TryParse(_xmlData.Attributes["maxChoices"].Value, out maxChoices);
				}
				if (maxChoices > 0)
					fqe.MaxChoices = maxChoices;

				// The editor receives the existing question node at the row's index, not a copy
				// made here. On OK the whole container is re-parsed so the list shows the edited
				// node.
				fqe.XmlData = _xmlData.ChildNodes[SelectedItem.Index];
				fqe.StartPosition = FormStartPosition.CenterScreen;
				if (fqe.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) == DialogResult.OK)
				{
					Parse(XmlData);
					if (Changed != null)
						Changed(this, null);
				}
				fqe.Dispose();
				// Cleared so a later Edit or Delete needs a new selection.
				SelectedItem = null;
			}
			else
			{
				MessageBox.Show("Please select the question which you want to edit.", ResourceHandler.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		private void AddQuestion()
		{
			// Recalculated before the editor opens, because this is the path through which the Add
			// button's maximum flag first gets a value when Parse has not run.
			_hasMaximumLimitReached = (lvQuestions.Items.Count >= _maxNumberOfQuestions);
			_hasMinimumLimitReached = (lvQuestions.Items.Count <= _minNumberOfQuestions);
			btnEdit.Enabled = (lvQuestions.Items.Count > 0);

			//Retrieve the group names from the xml
			List<String> groups = new List<String>();
			XmlNodeList settingsList = _xmlData.OwnerDocument.GetElementsByTagName("Setting");
			foreach (XmlNode settingsNode in settingsList)
				if (settingsNode.Attributes["name"].Value.ToLower().Equals("group name"))
				{
					foreach (XmlNode groupNode in settingsNode.ChildNodes)
						groups.Add(groupNode.Attributes["name"].Value);
				}

			frmQuestionEditor fqe = new frmQuestionEditor();
			fqe.Groups = groups;

			if (((XmlElement)_xmlData).HasAttribute("markAnswer") && !String.IsNullOrEmpty(_xmlData.Attributes["markAnswer"].Value))
				fqe.MarkAnswer = _xmlData.Attributes["markAnswer"].Value.ToLower().Equals("true") ? true : false;
			else
				fqe.MarkAnswer = true;

			if (((XmlElement)_xmlData).HasAttribute("showScore") && !String.IsNullOrEmpty(_xmlData.Attributes["showScore"].Value) && !ShowQuesSetScore)
			{
				fqe.ShowScore = _xmlData.Attributes["showScore"].Value.ToLower().Equals("true") ? true : false;

				if (((XmlElement)_xmlData).HasAttribute("QuestionScoreText"))
				{
					fqe.QuestionScoreText = _xmlData.Attributes["QuestionScoreText"].Value;
				}
			}
			else
			{
				fqe.ShowScore = false;
			}

			if (((XmlElement)_xmlData).HasAttribute("questionDifficultyLevel") && !ShowQuesSetScore)
			{
				fqe.ShowQuesDifflevel =  true;

				if (((XmlElement)_xmlData).HasAttribute("DifficultyLevelText"))
				{
					fqe.DifficultyLevelText = _xmlData.Attributes["DifficultyLevelText"].Value;
				}
			}
			else
			{
				fqe.ShowQuesDifflevel = false;
			}

			if (((XmlElement)_xmlData).HasAttribute("ShowQuestionType") && !String.IsNullOrEmpty(_xmlData.Attributes["ShowQuestionType"].Value))
				fqe.ShowQuestionType = _xmlData.Attributes["ShowQuestionType"].Value.ToLower().Equals("true") ? true : false;

			fqe.MaxChoices = 5;
			int maxChoices = 0;
			if (((XmlElement)_xmlData).HasAttribute("maxChoices") && !String.IsNullOrEmpty(_xmlData.Attributes["maxChoices"].Value))
			{ 
				int.TryParse(_xmlData.Attributes["maxChoices"].Value, out maxChoices); 
			}
			if (maxChoices > 0)
				fqe.MaxChoices = maxChoices;

			fqe.QuestionTypes = _questionTypes;
			if (((XmlElement)_xmlData).HasAttribute("questionDifficultyLevel"))
			{
				qDiffLevel = _xmlData.Attributes["questionDifficultyLevel"].Value.Split("|".ToCharArray());
			    totalDiffLevels = qDiffLevel.Length;
				_questionDiffLevel = new List<string>();

				foreach (string s in qDiffLevel)
					if (!_questionDiffLevel.Contains(s)) _questionDiffLevel.Add(s);
			}
			if (((XmlElement)_xmlData).HasAttribute("hookId"))
			{
				if (_xmlData.Attributes["hookId"].Value == _xmlData.PreviousSibling.Attributes["hookId"].Value)
				{
					_questionDiffLevel.RemoveRange(Convert.ToInt32(_xmlData.PreviousSibling.Attributes["value"].Value), totalDiffLevels - Convert.ToInt32(_xmlData.PreviousSibling.Attributes["value"].Value));
					fqe.QuestionDifficultyLevel = _questionDiffLevel;
				}
			}
			else
			{
				fqe.QuestionDifficultyLevel = _questionDiffLevel;
			}
			fqe.StartPosition = FormStartPosition.CenterScreen;

			//Clear up the contents of the xml so that all fields in the Editor are default values
			XmlNode questionTemplatesNode = ResourceHandler.QuestionTemplate; 
			// Every CDATA child of the shared template has its value blanked, so the editor opens
			// with empty fields instead of text left over from an earlier add.
			if (questionTemplatesNode.ChildNodes.Count > 0)
			{
				foreach (XmlNode node in questionTemplatesNode.ChildNodes)
				{
					if (node.NodeType == XmlNodeType.CDATA)
						node.Value = "";
				}
			}

			fqe.QuestionTemplatesNode = questionTemplatesNode;
			if (fqe.ShowDialog(ResourceHandler.GetPowerPointIWin32Window()) == DialogResult.OK)
			{
				// The editor's DummyNode comes from another document, so it must be imported into
				// this container's document before AppendChild will accept it. The deep import
				// copies its children too.
				_xmlData.AppendChild(_xmlData.OwnerDocument.ImportNode(fqe.DummyNode, true));
				Parse(_xmlData);
				if (Changed != null)
					Changed(this, null);
				// The limits are recalculated only on OK, because a cancelled dialog leaves the
				// count unchanged.
				_hasMaximumLimitReached = (lvQuestions.Items.Count >= _maxNumberOfQuestions);
				_hasMinimumLimitReached = (lvQuestions.Items.Count <= _minNumberOfQuestions);
				btnEdit.Enabled = (lvQuestions.Items.Count > 0);
			    SelectedItem = null;
			}
			fqe.Dispose();
		}

		#endregion

        private void lvQuestions_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Resets the custom highlight on every row. ItemSelectionChanged is where the chosen row
        /// gets highlighted again.
        /// </summary>
        private void lvQuestions_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < lvQuestions.Items.Count; i++)
            {
                lvQuestions.Items[i].BackColor = Color.White;
            }
        }

        private void lvQuestions_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            for (int i = 0; i < lvQuestions.Items.Count; i++)
            {
                lvQuestions.Items[i].BackColor = Color.White;
            }
            // Item back colours stand in as the visible selection marker, so the highlight stays
            // after the ListView loses focus.
            e.Item.BackColor = ColorTranslator.FromHtml("#B2B4BF");
            SelectedItem = e.Item;
        }

        private void lvQuestions_KeyUp(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Delete:
                    // The Delete key goes through the button, so the same minimum-limit check,
                    // confirmation and XML removal apply.
                    btnDelete.PerformClick();
                    break;
            }
        }

        private void lvQuestions_Leave(object sender, EventArgs e)
        {
        }
    }
}
