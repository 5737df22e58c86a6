/*
 * Runs the activity gallery dialog: it reads pack and category XML, shows each pack as a tab, each
 * category as an icon and each activity of a chosen category as a tile with a preview movie, then
 * hands the chosen activity to frmProperties. Load calls FillPackDetails (only when the Packs
 * folder exists), then FillActivityDetails, which fills CategoryList and ActivityListArray in
 * step, then LoadAllPacks, which builds the tabs and calls LoadCategories. A category click turns
 * one ActivityListArray entry into TotalActivities for LoadAllActivities. The static
 * SelectedPackName is the shared key: every asset, sample and info path goes through
 * PacksRecord.GetPackPath with it, and being static it carries over to the next instance of the
 * form. Selecting a tile sets OutPutFile to the activity name, and OK uses that name to load the
 * activity's info XML before showing frmProperties and copying its results into the static Swf
 * properties.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using GardaTia.Logging;
using GardaTia.XmlManager;
using GardaTia.Resources;
using GardaTia.UI;
using GardaTia.UI.Controls;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Drawing.Drawing2D;
using System.Collections;


namespace GardaTia
{
    public partial class frmActivityGallery : Form
    {
        /// <summary>
        /// CommonPath
        /// </summary>
        string commonPath;

        /// <summary>
        /// Name of the packs
        /// </summary>
        private static string _PackName = string.Empty;

        /// <summary>
        /// Description of an Activity
        /// </summary>
        private static string _ActivityDescription = string.Empty;

        /// <summary>
        /// SWF Name
        /// </summary>
        public static string _swfname = string.Empty;

        /// <summary>
        /// SWF Width
        /// </summary>
        public static string _swfwidth = string.Empty;

        /// <summary>
        /// SWF Height
        /// </summary>
        public static string _swfheight = string.Empty;

        #region "Member Variables"

        /// <summary>
        /// The Slide Count
        /// </summary>
        private int _slideNo = 0;        

        /// <summary>
        /// Variable to store the SWF that is added currently
        /// </summary>
        private string _activityOnCurrentSlide = string.Empty;

        /// <summary>
        /// Variable to store the list of SWF added
        /// </summary>
        private List<string> _activities = null;

        /// <summary>
        /// Variable to store the Name of the Swf user wants to create
        /// </summary>
        private string _outPutFile = string.Empty;

        /// <summary>
        /// Variable to store the Description of the selected Activity
        /// </summary>
        private string _EssentialPackDescription = string.Empty;

        /// <summary>
        /// Creation of Generic List to store the list of Packs Instance
        /// </summary>
        private List<Packs> TotalPacks = new List<Packs>();

        /// <summary>
        /// One list of Activity nodes per category, in the same order as CategoryList, so index i
        /// of both describes the same category. FillActivityDetails replaces it on every pack load;
        /// CategoryPic_Click, AllActLabel_Click and SearchObjInit read activities from it rather
        /// than from the XML file.
        /// </summary>
        private XmlNodeList[] ActivityListArray;

        /// <summary>
        /// Creation of Generic List to store the list of Activity Instance
        /// </summary>
        private List<Activities> TotalActivities = new List<Activities>();
        
        /// <summary>
        /// Creation of Generic List to store the list of Activity Instances for a Pack
        /// </summary>
        private List<Activities> TotalPackActivities = new List<Activities>();
        
        /// <summary>
        /// The Category nodes of the pack loaded last. PackLabel_Click uses its Count to walk the
        /// category tiles, which works because LoadCategories adds exactly one tile per category.
        /// </summary>
        private XmlNodeList Categories;
        
        /// <summary>
        /// A variable to store the File path after any changes is made through frmProperties           
        /// </summary>
        private string _flashoutPutFile = string.Empty;

        // Instance of hashtable which stores the activity name as Key and keywords as the value
        Hashtable activityKeywords = new Hashtable();

        

        // Temp variables
        Category CategoryInstance;
        /// <summary>
        /// Category objects in document order; it must stay as long as ActivityListArray, since
        /// LoadCategories indexes CategoryList with the array's positions.
        /// </summary>
        List<Category> CategoryList = new List<Category>();
        /// <summary>
        /// Every activity of the loaded pack, filled by SearchObjInit; btnGo_Click finds a search
        /// hit's image, sample and description here by exact name.
        /// </summary>
        List<Activities> TotalActivitiesForSearch = new List<Activities>();
        /// <summary>
        /// Cleared by btnCancel_Click just before the form disposes itself.
        /// </summary>
        bool _checkForClose = true;
        /// <summary>
        /// One tab label per entry of TotalPacks, at the same index; handlers switch a tab between
        /// the highlighted and the disabled image by that index.
        /// </summary>
        Label[] GalleryTitles;
        /// <summary>
        /// The breadcrumb label naming the current pack in pnlNavigationLinks. It is replaced, not
        /// updated, on every pack click, and AllActLabel_Click looks its text up in TotalPacks to
        /// find which tab to keep lit.
        /// </summary>
        Label PackLabel;


        #endregion

        /// <summary>
        /// Constructor
        /// </summary>
        public frmActivityGallery()
        {
            // Sets the cursor indicating that certain operations are ongoing and the user must wait.
            Cursor.Current = Cursors.WaitCursor;

            // Loads all the controls on the form and initializes them
            InitializeComponent();

            // HelpNamespace is the help file the Help button handler opens; it is fixed here at
            // construction from the common path, a Help folder and the file name taken from
            // resources.
            hlpBrilanix.HelpNamespace = ResourceHandler.CommonPath + "\\Help\\" + ResourceHandler.GetString("Help_File");
        }

        #region "Properties"

        /// <summary>
        /// Gets or sets name of the current activity on current slide
        /// </summary>
        public string ActivityOnCurrentSlide
        {
            get
            {
                return _activityOnCurrentSlide;
            }
            set
            {
                _activityOnCurrentSlide = value;
            }
        }

        /// <summary>
        /// Gets or sets name of the activities
        /// </summary>
        public List<string> Activities
        {
            // Nothing in this class assigns _activities, so this reads null until a caller sets
            // it.
            get
            {
                return _activities;
            }
            set
            {
                _activities = value;
            }
        }

        /// <summary>
        /// Gets or sets OutPutFile
        /// </summary>
        public string OutPutFile
        {
            // Holds the selected activity's name, not a file path: the selection handlers set it
            // and PropertiesForm appends it to the pack's Info and Default Background folders.
            get
            {
                return _outPutFile;
            }
            set
            {
                _outPutFile = value;
            }
        }

        /// <summary>
        /// Gets or sets the Slide No
        /// </summary>
        public int SlideNumber
        {
            // Passed unchanged to frmProperties.SlideNumber when OK is pressed; the gallery itself
            // never reads it otherwise.
            get
            {
                return _slideNo;
            }
            set
            {
                _slideNo = value;
            }
        }

        /// <summary>
        /// Gets or sets FlashOutPutFile
        /// </summary>
        public string FlashOutPutFile
        {
            // Filled from frmProperties.OutPutFile only when that dialog returns OK; otherwise it
            // keeps its last value.
            get
            {
                return _flashoutPutFile;
            }
            set
            {
                _flashoutPutFile = value;
            }
        }

        /// <summary>
        /// Gets or sets the selected pack name
        /// </summary>
        public static string SelectedPackName
        {
            // Being static, this value is shared by all gallery instances and outlives the form.
            // It is set from the first pack at load and from the clicked tab or breadcrumb,
            // emptied by AllActLabel_Click, and replaced by the EssentialPackName resource when
            // LoadAllActivities finds it empty.
            get
            {
                return _PackName;
            }
            set
            {
                _PackName = value;
            }
        }

        /// <summary>
        /// Gets or sets Description of Essential Pack
        /// </summary>
        public string EssentialPackDescription
        {
            // Holds the Description attribute of the root Pack element read last by
            // FillActivityDetails; AllActLabel_Click restores the pack description label from it.
            get
            {
                return _EssentialPackDescription;
            }
            set
            {
                _EssentialPackDescription = value;
            }
        }

        /// <summary>
        /// Gets or sets the activity description
        /// </summary>
        public static string ActivityDescription
        {
            // Static, so it carries the description of the last selected activity or clicked
            // category across instances; PropertiesForm passes it to frmProperties.
            get
            {
                return _ActivityDescription;
            }
            set
            {
                _ActivityDescription = value;
            }
        }

        /// <summary>
        /// Gets or sets the SWFName
        /// </summary>
        public static string SwfName
        {
            // Like SwfWidth and SwfHeight, set only from an OK result of frmProperties and static,
            // so a cancelled dialog leaves the values of an earlier run in place.
            get
            {
                return _swfname;
            }
            set
            {
                _swfname = value;
            }
        }

        /// <summary>
        /// Gets or sets the SWFWidth
        /// </summary>
        public static string SwfWidth
        {
            get
            {
                return _swfwidth;
            }
            set
            {
                _swfwidth = value;
            }
        }

        /// <summary>
        /// Gets or sets the SWFHeight
        /// </summary>
        public static string SwfHeight
        {
            get
            {
                return _swfheight;
            }
            set
            {
                _swfheight = value;
            }
        }

        #endregion

        #region "Form Events"
        /// <summary>
        /// The Form Load event
        /// </summary>
        /// <param name="sender">Source</param>
        /// <param name="e">Arguments</param>
        private void frmActivityGallery_Load(object sender, System.EventArgs e)
        {
            // Called first so the pack record is set up before any PacksRecord.GetPackPath call
            // made by the fill and load steps below.
            PacksRecord.InitializePackRecord();
            // Sets the Title of the form
            this.Text = ResourceHandler.ApplicationName + " - Group Activity Gallery";

            // FillPackDetails, FillActivityDetails and LoadAllPacks rethrow what they catch, so
            // this one catch logs a failure anywhere in the load and leaves the form open with
            // whatever had been built.
            try
            {               
                // Checks whether any packs have been installed
                if (System.IO.Directory.Exists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + "//" + ResourceHandler.ApplicationName + "//Packs"))
                {
                    // FillPackDetails must run first: it sets SelectedPackName to the first pack,
                    // and FillActivityDetails then opens the activity file of that pack.
                    FillPackDetails();
                    FillActivityDetails();
                }
                // Displays only the default packs as user doesnot have any additional packs
                else
                {
                    // Without the Packs folder TotalPacks stays empty and SelectedPackName keeps
                    // its static value, empty on first use. LoadAllPacks then reads TotalPacks[0],
                    // which throws for an empty list, and the exception lands in the catch below.
                    FillActivityDetails();
                }
                //Loads the activity in the form of Icons in the gallery                
                LoadAllPacks();

                // The preview stays hidden until an activity is selected; SelectActivity and
                // actcntrl_Clicked show it.
                flshObj_ActivityPreview.Visible = false;

                // OK stays disabled until an activity is selected, because PropertiesForm needs
                // OutPutFile to name the info file.
                btnOk.Enabled = false;

                // Shrinks the preview from its designed 260 by 195 to 245 by 183.
                flshObj_ActivityPreview.Size = new Size(245, 183);
                SizeF textSize = new SizeF();
                Size szLabel = lblActivityDescription.Size;
                using (Graphics g = lblActivityDescription.CreateGraphics())
                    textSize = g.MeasureString(lblActivityDescription.Text, lblActivityDescription.Font, szLabel.Width);
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Reads the installed packs file into TotalPacks and makes the first pack the selected
        /// one. The root element must be named Packs and carry a Description attribute; each child
        /// must be an element with Name, Path and Description, or the attribute lookup gives null
        /// and the Value read throws. TotalPacks is never cleared here, so a second call would
        /// append the packs again.
        /// </summary>
        private void FillPackDetails()
        {
            try
            {
                // XMlDocument to read the packs file
                XmlDocument doc = new XmlDocument();
               
                // The packs file lives under the shared application data folder, in the
                // application's Packs directory, with its name taken from the PackFileName
                // resource.
                doc.Load(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +"\\" + ResourceHandler.ApplicationName + "\\Packs\\" + ResourceHandler.GetString("PackFileName"));

                // Selected from the document, Packs matches only a root element of that name; any
                // other root gives null and the next line throws.
                XmlNode PackNode = doc.SelectSingleNode("Packs");
                lblPackDescription.Text = PackNode.Attributes["Description"].Value;
                if (PackNode.HasChildNodes)
                {
                    XmlNodeList PackNodes = PackNode.ChildNodes;
                    Packs PackInstance;
                    for (int i = 0; i < PackNodes.Count; i++)
                    {
                        PackInstance = new Packs();
                        PackInstance.PackName = PackNodes[i].Attributes["Name"].Value;
                        PackInstance.Path = PackNodes[i].Attributes["Path"].Value;
                        PackInstance.Description = PackNodes[i].Attributes["Description"].Value;
                        TotalPacks.Add(PackInstance);
                    }
                }
                // With no child packs TotalPacks is empty and this index throws. Otherwise the
                // first pack's name and description fill the labels in the wide layout, at x 18
                // and 697 pixels across, used while no preview is shown.
                lblActivityName.Text = TotalPacks[0].PackName;
                lblActivityDescription.Text = TotalPacks[0].Description;
                lblActivityName.Location = new Point(18, 285);
                lblActivityDescription.Location = new Point(18, 305);
                lblActivityDescription.Width = 697;
                // This choice decides which activity file FillActivityDetails opens next;
                // LoadAllPacks later repeats the same label settings.
                SelectedPackName = TotalPacks[0].PackName;
            }
            catch (Exception ex)
            {
                // Rethrows to Load, whose catch logs it.
                throw ex;
            }
        }

        /// <summary>
        /// Loads the Activities from the Packs
        /// </summary>
        private void FillActivityDetails()
        {
            // Counts categories as they are read, so each category's activity list lands at the
            // same index in ActivityListArray as its Category in CategoryList.
            int catcount = 0;
            try
            {
                SizeF height;
                Size szTextLabel;
                XmlDocument doc = new XmlDocument();
                                
                //Loads from the selected pack
                doc.Load(PacksRecord.GetPackPath(SelectedPackName) +"\\" + ResourceHandler.GetString("ActivityFileName"));
                
                // The // path finds Category elements under a Pack element at any depth; their
                // count sizes ActivityListArray.
                Categories = doc.SelectNodes("//Pack/Category");
                ActivityListArray = new XmlNodeList[Categories.Count];

                // Cleared because this runs again on every pack click; otherwise categories of
                // earlier packs would stay in front and shift every index against the new
                // ActivityListArray.
                CategoryList.Clear();
                
                // For each category element
                foreach (XmlNode CategoryNode in Categories)
                {
                    // Loads only the categories
                    CategoryInstance = new Category();

                    // Selects all the activities in the category element
                    XmlNodeList ActivityList = CategoryNode.SelectNodes("Activity");
                    ActivityListArray[catcount] = ActivityList;
                    catcount++;
                    // Category attributes use lowercase names (name, description, image, icon),
                    // unlike the capitalised attributes of Activity elements; any missing one
                    // makes the Value read throw.
                    CategoryInstance.CategoryName = CategoryNode.Attributes["name"].Value;
                    CategoryInstance.Description = CategoryNode.Attributes["description"].Value;
                    CategoryInstance.Image = CategoryNode.Attributes["image"].Value;
                    CategoryInstance.Icon = CategoryNode.Attributes["icon"].Value;
                    CategoryList.Add(CategoryInstance);
                }
                // Selected from the document, so the root element must itself be Pack, even though
                // the category search above also accepts deeper Pack elements.
                XmlNode PackNode = doc.SelectSingleNode("Pack");
                EssentialPackDescription = PackNode.Attributes["Description"].Value;
                lblPackDescription.Text = EssentialPackDescription;
                // Fits the pack description label to the height of its text wrapped at the label's
                // current width; the float height is truncated, so 42.7 becomes 42 pixels.
                szTextLabel = lblPackDescription.Size;
                using (Graphics g = lblPackDescription.CreateGraphics())
                    height = g.MeasureString(lblPackDescription.Text, lblPackDescription.Font, szTextLabel.Width);
                lblPackDescription.Height = (int)height.Height; 
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Loads the Activities from the Packs
        /// </summary>
        private void FillPackActivityDetails(string PackName)
        {
            try
            {                
                // XMlDocument to read Activities.xml file
                XmlDocument doc = new XmlDocument();
                // Opens the activity file of the pack passed in, which need not be
                // SelectedPackName.
                doc.Load(PacksRecord.GetPackPath(PackName) + "\\" + ResourceHandler.GetString("ActivityFileName"));

                XmlNode PackNode = doc.SelectSingleNode("Pack");

                // Cleared so the list holds only this pack's activities. Every child node of the
                // root Pack becomes one Activities object from its Name, Path, Image, Swf and
                // Description attributes, with Keywords left unset; each child must carry all
                // five.
                TotalPackActivities.Clear();
                if (PackNode.HasChildNodes)
                {
                    XmlNodeList ActivityNodes = PackNode.ChildNodes;
                    Activities ActivityInstance;
                    for (int i = 0; i < ActivityNodes.Count; i++)
                    {
                        ActivityInstance = new Activities();
                        ActivityInstance.ActivityName = ActivityNodes[i].Attributes["Name"].Value;
                        ActivityInstance.Path = ActivityNodes[i].Attributes["Path"].Value;
                        ActivityInstance.Image = ActivityNodes[i].Attributes["Image"].Value;
                        ActivityInstance.SwfName = ActivityNodes[i].Attributes["Swf"].Value;
                        ActivityInstance.Description = ActivityNodes[i].Attributes["Description"].Value;                        
                        TotalPackActivities.Add(ActivityInstance);
                    }
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        #region "Pack Tabs Related Codes"

        /// <summary>
        /// Loads all the Packs as Tabs
        /// </summary>
        private void LoadAllPacks()
        {
            int i = 0;
            // Each tab starts 165 pixels right of the previous one (200 wide minus a 35 pixel
            // overlap), so tabs sit at x 0, 165, 330 and so on, and the slanted edges drawn by the
            // paint handlers run over each other.
            int left = 0;
            int width = 7;
            try
            {
                GalleryTitles = new Label[TotalPacks.Count];
                for (i = 0; i < TotalPacks.Count; i++)
                {                    
                    GalleryTitles[i] = new Label();
                    // The first tab is painted with a straight left edge by PaintMyLabel_For_First
                    // and the others with the trapezoid of PaintMyLabel; both shapes are set as
                    // the label's Region on each paint.
                    if (i == 0)
                        GalleryTitles[i].Paint += new PaintEventHandler(frmActivityGallery_Paint_For_First_Tab);
                    else
                        GalleryTitles[i].Paint += new PaintEventHandler(frmActivityGallery_Paint);
                    // The two leading spaces keep the left-aligned first name clear of the tab
                    // edge; PackLabel_Click trims the text, so the name still matches TotalPacks.
                    if (i == 0)
                        GalleryTitles[i].Text = "  " + TotalPacks[i].PackName;                        
                    else
                        GalleryTitles[i].Text = TotalPacks[i].PackName;

                    if (i == 0)
                        GalleryTitles[i].TextAlign = ContentAlignment.MiddleLeft;
                    else
                        GalleryTitles[i].TextAlign = ContentAlignment.MiddleCenter;

                    GalleryTitles[i].ForeColor = Color.Black;
                    GalleryTitles[i].Cursor = Cursors.Hand;
                    // Uses the font family of lblSearch at 8 points bold, so tab text follows
                    // whatever font that label has.
                    GalleryTitles[i].Font = new Font(lblSearch.Font.Name, 8, FontStyle.Bold);
                    tooltip.SetToolTip(GalleryTitles[i], TotalPacks[i].PackName);
                    GalleryTitles[i].Location = new Point(left, 0);
                    GalleryTitles[i].Width = 200;
                    GalleryTitles[i].Height = 33;
                    pnlGalleryTop.Controls.Add(GalleryTitles[i]);
                    picGallery_middle.SendToBack();
                    // Tabs and the breadcrumb label share PackLabel_Click, which works from the
                    // sender's trimmed text alone.
                    GalleryTitles[i].Click += new EventHandler(PackLabel_Click);
                    left = left + GalleryTitles[i].Width - 35;
                    // Every tab starts with the disabled image; the first tab is switched to the
                    // highlighted image after the loop.
                    GalleryTitles[i].Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_disable.png");
                    GalleryTitles[i].BackColor = System.Drawing.Color.Transparent;
                    
                }
                // The breadcrumb row is rebuilt from scratch with one label for the first pack;
                // the row stays hidden until a category is opened.
                pnlNavigationLinks.Controls.Clear();
                PackLabel = new Label();                
                PackLabel.Text = TotalPacks[0].PackName;
                PackLabel.TextAlign = ContentAlignment.MiddleLeft;
                PackLabel.ForeColor = Color.White;
                PackLabel.BackColor = System.Drawing.Color.Transparent;
                PackLabel.Cursor = Cursors.Hand;
                PackLabel.Font = new Font(lblSearch.Font.Name, 8, FontStyle.Bold);
                tooltip.SetToolTip(PackLabel, TotalPacks[0].PackName);
                PackLabel.Location = new Point(3, 0);
                PackLabel.Paint += new PaintEventHandler(frmActivityGallery_Paint_For_First_Tab);
                PackLabel.Width = 200;
                PackLabel.Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_over.png");
                PackLabel.Height = 32;
                pnlNavigationLinks.Controls.Add(PackLabel);
                // Clicking the breadcrumb reloads the pack's categories, which is the way back
                // from an activity list.
                PackLabel.Click += new EventHandler(PackLabel_Click);
                // Highlights the first tab to match the first pack being the selected one.
                GalleryTitles[0].Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_over.png");
                GalleryTitles[0].ForeColor = Color.White;
                lblActivityName.Text = TotalPacks[0].PackName;
                lblActivityDescription.Text = TotalPacks[0].Description;
                lblActivityName.Location = new Point(18, 285);
                lblActivityDescription.Location = new Point(18, 305);
                lblActivityDescription.Width = 697;
                SelectedPackName = TotalPacks[0].PackName;
                // LoadCategories reads ActivityListArray and CategoryList, so FillActivityDetails
                // must already have run for the selected pack.
                LoadCategories();
            }        
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Paint handler for every tab after the first.
        /// </summary>
        private void frmActivityGallery_Paint(object sender, PaintEventArgs e)
        {
            PaintMyLabel((Label)sender, e);
        }

        /// <summary>
        /// Paint handler for the first tab and for every breadcrumb pack label.
        /// </summary>
        private void frmActivityGallery_Paint_For_First_Tab(object sender, PaintEventArgs e)
        {
            PaintMyLabel_For_First((Label)sender, e);
        }

        /// <summary>
        /// Shows the category panel, which sits over the same area as pnlActivities and pnlPacks,
        /// and fills it with one CategoryControl per entry of ActivityListArray, taking name, image
        /// and description from CategoryList at the same index. Images come from the Assets folder
        /// of the selected pack.
        /// </summary>
        private void LoadCategories()
        {
            try
            {
                pnlPacks.Visible = false;
                pnlActivities.Visible = false;
                
                pnlCategories.Visible = true;
                
                // Cleared first, so inside the loop i always equals the panel's control count and
                // Controls[i - 1] is the tile placed just before.
                pnlCategories.Controls.Clear();
                for (int i = 0; i < ActivityListArray.Length; i++)
                {
                    CategoryControl cat = new CategoryControl();
                    // The code relies on the tile's first child being its PictureBox; anything
                    // else leaves imgBox null, the next line throws and the exception reaches the
                    // caller through the rethrow.
                    PictureBox imgBox = cat.Controls[0] as PictureBox;
                    imgBox.Image = LoadImage(PacksRecord.GetPackPath(SelectedPackName) + "\\Assets\\" + CategoryList[i].Image);                              
                    tooltip.SetToolTip(cat.Controls[0], CategoryList[i].CategoryName);
                    // Both the tile and its picture carry the Category, because the picture's
                    // click and hover handlers and the tile's Clicked handler each read it from
                    // their own sender.
                    cat.Tag = CategoryList[i];
                    imgBox.Tag = CategoryList[i];
                    // Clicking the picture opens the category's activities; the tile's own Clicked
                    // event, wired below, only selects and describes it.
                    cat.Controls[0].Click += new EventHandler(CategoryPic_Click); 
                    imgBox.MouseEnter += new EventHandler(CategoryPic_MouseEnter);
                    imgBox.MouseLeave += new EventHandler(CategoryPic_MouseLeave);

                    // Tiles go five to a row. The first sits at (15, 15) and the rest of row one
                    // follow 15 pixels apart; later rows start 8 pixels below the tile before,
                    // with 8 pixels between tiles. With tiles w wide the second lands at x = 15 +
                    // w + 15. The branches place up to the 21st tile; from the 22nd on none
                    // matches and the tile keeps its default location.
                    if (pnlCategories.Controls.Count == 0)
                        cat.Location = new Point(15, 15);
                    else if (pnlCategories.Controls.Count < 5)
                        cat.Location = new Point(pnlCategories.Controls[i - 1].Location.X + pnlCategories.Controls[i - 1].Width + 15, 15);
                    else if (pnlCategories.Controls.Count == 5)
                        cat.Location = new Point(15, (pnlCategories.Controls[i - 1].Location.Y + pnlCategories.Controls[i - 1].Height) + 8);
                    else if (pnlCategories.Controls.Count < 10)
                        cat.Location = new Point((pnlCategories.Controls[i - 1].Location.X + pnlCategories.Controls[i - 1].Width) + 8
                            , pnlCategories.Controls[i - 1].Location.Y);
                    else if (pnlCategories.Controls.Count == 10)
                        cat.Location = new Point(15, (pnlCategories.Controls[i - 1].Location.Y + pnlCategories.Controls[i - 1].Height) + 8);

                    else if (pnlCategories.Controls.Count < 15)
                        cat.Location = new Point((pnlCategories.Controls[i - 1].Location.X + pnlCategories.Controls[i - 1].Width) + 8,
                        pnlCategories.Controls[i - 1].Location.Y);

                    else if (pnlCategories.Controls.Count == 15)
                        cat.Location = new Point(15, (pnlCategories.Controls[i - 1].Location.Y + pnlCategories.Controls[i - 1].Height) + 8);

                    else if (pnlCategories.Controls.Count < 20)
                        cat.Location = new Point((pnlCategories.Controls[i - 1].Location.X + pnlCategories.Controls[i - 1].Width) + 8,
                        pnlCategories.Controls[i - 1].Location.Y);

                    else if (pnlCategories.Controls.Count == 20)
                        cat.Location = new Point(15, (pnlCategories.Controls[i - 1].Location.Y + pnlCategories.Controls[i - 1].Height) + 8);

                    // Clicked is the tile's own event; catcntrl_Clicked highlights the tile and
                    // shows its description.
                    cat.Clicked += new EventHandler(catcntrl_Clicked);
                    pnlCategories.Controls.Add(cat);
                }
                
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Loads the acitvities to the Gallery panel
        /// </summary>
        private void LoadAllActivities()
        {
            // Shows pnlActivities in place of the other two panels and fills it with one
            // ActivityControl per entry of TotalActivities, with images from the selected pack's
            // Assets folder. The caller must fill TotalActivities first, as CategoryPic_Click and
            // AllActLabel_Click do.
            try
            {
                pnlPacks.Visible = false;
                pnlCategories.Visible = false;
                pnlActivities.Visible = true;
                pnlActivities.Controls.Clear();
                // An empty pack name, as left by AllActLabel_Click, is replaced by the pack named
                // in the EssentialPackName resource, and the image paths are built from that pack.
                if (SelectedPackName == string.Empty)
                {
                    SelectedPackName = ResourceHandler.GetString("EssentialPackName");
                }
                for (int i = 0; i < TotalActivities.Count; i++)
                {                    
                    ActivityControl activity = new ActivityControl();
                    PictureBox imgBox = activity.Controls[0] as PictureBox;       
                    imgBox.Image = LoadImage(PacksRecord.GetPackPath(SelectedPackName) + "\\Assets\\" + TotalActivities[i].Image);
                    tooltip.SetToolTip(activity.Controls[0], TotalActivities[i].ActivityName);                    
                    activity.Tag = TotalActivities[i];                    
                    imgBox.Tag = TotalActivities[i];

                    // A double-click follows the click that already selected this activity, so
                    // pressing OK here opens the properties dialog for it.
                    imgBox.DoubleClick += new EventHandler(frmActivityGallery_DoubleClick); 

                    // Hovering is wired to the same handler as clicking, so moving the pointer
                    // over a picture already selects that activity and reloads the preview.
                    imgBox.MouseEnter += new EventHandler(picObj_Click);
                    imgBox.Click += new EventHandler(picObj_Click);

                    if (i == 0)  // for first instance of activity
                    {
                        // The first activity is preselected so the preview and OK are ready as
                        // soon as a category opens. This runs before the control is added, so only
                        // earlier icons are reset by SelectActivity.
                        SelectActivity(imgBox);
                    }
                    
                
                    // Same five-per-row layout as LoadCategories: (15, 15) first, 15 pixel gaps in
                    // row one, 8 pixels between later tiles and rows, and no placement from the
                    // 22nd tile on. Controls[i - 1] is the previous tile because the panel was
                    // cleared before the loop.
                    if (pnlActivities.Controls.Count == 0)
                        activity.Location = new Point(15, 15);
                    else if (pnlActivities.Controls.Count < 5)
                        activity.Location = new Point((pnlActivities.Controls[i - 1].Location.X + pnlActivities.Controls[i - 1].Width) + 15, 15);
                    else if (pnlActivities.Controls.Count == 5)
                        activity.Location = new Point(15, (pnlActivities.Controls[i - 1].Location.Y + pnlActivities.Controls[i - 1].Height) + 8);
                    else if (pnlActivities.Controls.Count < 10)
                        activity.Location = new Point((pnlActivities.Controls[i - 1].Location.X + pnlActivities.Controls[i - 1].Width) + 8
                            , pnlActivities.Controls[i - 1].Location.Y);
                    else if (pnlActivities.Controls.Count == 10)
                        activity.Location = new Point(15, (pnlActivities.Controls[i - 1].Location.Y + pnlActivities.Controls[i - 1].Height) + 8);
                    else if (pnlActivities.Controls.Count < 15)
                        activity.Location = new Point((pnlActivities.Controls[i - 1].Location.X + pnlActivities.Controls[i - 1].Width) + 8,
                        pnlActivities.Controls[i - 1].Location.Y);
                    else if (pnlActivities.Controls.Count == 15)
                        activity.Location = new Point(15, (pnlActivities.Controls[i - 1].Location.Y + pnlActivities.Controls[i - 1].Height) + 8);
                    else if (pnlActivities.Controls.Count < 20)
                        activity.Location = new Point((pnlActivities.Controls[i - 1].Location.X + pnlActivities.Controls[i - 1].Width) + 8,
                        pnlActivities.Controls[i - 1].Location.Y);
                    else if (pnlActivities.Controls.Count == 20)
                        activity.Location = new Point(15, (pnlActivities.Controls[i - 1].Location.Y + pnlActivities.Controls[i - 1].Height) + 8);



                    // Selecting through the tile's Clicked event goes to actcntrl_Clicked, which
                    // resets the other tiles to light grey rather than to the control colour
                    // SelectActivity uses.
                    activity.Clicked += new EventHandler(actcntrl_Clicked);
                    pnlActivities.Controls.Add(activity);
                }
                
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// PerformClick runs btnOk_Click as though OK were pressed, opening the properties dialog.
        /// </summary>
        private void frmActivityGallery_DoubleClick(object sender, EventArgs e)
        {
            btnOk.PerformClick();
        }

        /// <summary>
        /// Opens a category from its picture: the Category in the Tag is matched by name against
        /// CategoryList, and the activities at the same index of ActivityListArray become
        /// TotalActivities. Every category with that name contributes, so duplicate names list
        /// their activities together. Each Activity element must carry Name, Path, Image, Swf,
        /// Description and Keywords.
        /// </summary>
        private void CategoryPic_Click(object sender, EventArgs e)
        {
            
            PictureBox imgBox = sender as PictureBox;
            Category catIns = imgBox.Tag as Category;
            // Cleared so only the opened category's activities are listed.
            TotalActivities.Clear();

            for (int i = 0; i < CategoryList.Count; i++)
            {

                if (catIns.CategoryName.Equals(CategoryList[i].CategoryName))
                {
                    foreach (XmlNode Activity in ActivityListArray[i])
                    {
                        Activities ActivityInstance = new Activities();
                        ActivityInstance.ActivityName = Activity.Attributes["Name"].Value;
                        ActivityInstance.Path = Activity.Attributes["Path"].Value;
                        ActivityInstance.Image = Activity.Attributes["Image"].Value;
                        ActivityInstance.SwfName = Activity.Attributes["Swf"].Value;
                        ActivityInstance.Description = Activity.Attributes["Description"].Value;
                        ActivityInstance.Keywords = Activity.Attributes["Keywords"].Value;
                        TotalActivities.Add(ActivityInstance);
                    }
                }
            }

            // Swaps the pack tabs for the breadcrumb row, which holds the pack label and, after
            // this, the category label.
            pnlGalleryTop.Visible = false;

            pnlNavigationLinks.Visible = true;
            
            Label l = new Label();
            l.Text = ">>  " + catIns.CategoryName;
            l.TextAlign = ContentAlignment.MiddleLeft;
            l.ForeColor = Color.Maroon;
            l.BackColor = System.Drawing.Color.Transparent;            
            l.Font = new Font(lblSearch.Font.Name, 8, FontStyle.Bold);
            tooltip.SetToolTip(l, catIns.CategoryName);            
            // The category label sits right after the pack label: x = 3 + 200 = 203 after
            // LoadAllPacks, or 3 + 195 = 198 once PackLabel_Click has rebuilt the pack label at
            // its narrower width.
            l.Location = new Point(PackLabel.Location.X + PackLabel.Width, 5);
            l.Width = 180;
            l.Height = 20;            
            // The label stays until the breadcrumb row is cleared when a pack is chosen.
            pnlNavigationLinks.Controls.Add(l);

            LoadAllActivities();
        }

        /// <summary>
        /// The activity Selection Event
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">The arguments</param>
        private void actcntrl_Clicked(object sender, EventArgs e)
        {
            // Selection through the tile's own Clicked event. It moves the labels to the right of
            // the preview (x 300, 415 wide), enables OK, plays the activity's sample from the
            // pack's Samples folder and records the name in OutPutFile; the clicked tile turns red
            // and all others light grey, the colours the hover handlers compare against.
            try
            {
                // Loads the Preview movie to the flash player                
                flshObj_ActivityPreview.Visible = true;

                lblActivityName.Location = new Point(300, 285);
                lblActivityDescription.Location = new Point(300, 305);
                lblActivityDescription.Width = 415;
                
                btnOk.Enabled = true;
                // Focus on OK lets Enter or the space bar press it right away.
                btnOk.Focus();                

                ActivityControl ctrlSender = sender as ActivityControl;                
                // The tile's Tag was set to its Activities object when it was built; a tile
                // without one makes Ins null and the catch logs the failure.
                Activities Ins = ctrlSender.Tag as Activities;
               
                flshObj_ActivityPreview.Movie = PacksRecord.GetPackPath(SelectedPackName) + "\\Samples\\" + Ins.SwfName;
                flshObj_ActivityPreview.Play();                

                lblActivityName.Text = Ins.ActivityName;
                lblActivityDescription.Text = Ins.Description;
                ActivityDescription = Ins.Description;
                SizeF textSize = new SizeF();
                Size szLabel = lblActivityDescription.Size;
                using (Graphics g = lblActivityDescription.CreateGraphics())
                    textSize = g.MeasureString(lblActivityDescription.Text, lblActivityDescription.Font, szLabel.Width);                

                // PropertiesForm turns this name into paths: an activity named Quiz reads
                // Info\Quiz.xml and Default Background\Quiz.jpg under the pack folder.
                OutPutFile = Ins.ActivityName;                
                for (int i = 0; i < pnlActivities.Controls.Count; i++)
                {
                    pnlActivities.Controls[i].BackColor = System.Drawing.Color.LightGray;
                }
                ctrlSender.BackColor = System.Drawing.Color.Red;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        /// <summary>
        /// The activity Selection Event
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">The arguments</param>
        private void catcntrl_Clicked(object sender, EventArgs e)
        {
            // Selecting a category tile only describes and highlights it; opening the category is
            // done by clicking its picture.
            try
            {
                
                CategoryControl ctrlSender = sender as CategoryControl;
                Category Ins = ctrlSender.Tag as Category;                
                lblActivityName.Text = Ins.CategoryName;                
                lblActivityDescription.Text = Ins.Description;
                ActivityDescription = Ins.Description;
                SizeF textSize = new SizeF();
                Size szLabel = lblActivityDescription.Size;
                using (Graphics g = lblActivityDescription.CreateGraphics())
                    textSize = g.MeasureString(lblActivityDescription.Text, lblActivityDescription.Font, szLabel.Width);                
                // Red marks the chosen tile; all the others go light grey.
                for (int i = 0; i < pnlCategories.Controls.Count; i++)
                {
                    pnlCategories.Controls[i].BackColor = System.Drawing.Color.LightGray;
                }
                ctrlSender.BackColor = System.Drawing.Color.Red;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Loads the acitvities to the Gallery panel
        /// </summary>
        private void LoadPackActivities(string PackName)
        {
            // Fills pnlPacks with plain 120 by 90 pictures for TotalPackActivities, loaded from
            // the Activities\Assets folder of the selected pack rather than its Assets folder. The
            // panel is not cleared first, so a second call adds the pictures after the first set.
            try
            {
                // Make the Duplicate container visible
                pnlPacks.Visible = true;
                pnlActivities.Visible = false;

                for (int i = 0; i < TotalPackActivities.Count; i++)
                {
                    PictureBox img = new PictureBox();
                    //value will be the main location of the packs
                    img.SizeMode = PictureBoxSizeMode.StretchImage;
                    img.Image = LoadImage(PacksRecord.GetPackPath(SelectedPackName) + "\\Activities\\Assets\\" + TotalPackActivities[i].Image);
                    tooltip.SetToolTip(img, TotalPackActivities[i].ActivityName);
                    img.Size = new Size(120, 90);
                    img.Tag = TotalPackActivities[i];
                    // Clicks select through picObj_Click. Pictures go three per row: the first at
                    // (15, 23), the next two at y 30 and 15 pixels apart, so 120 pixel pictures
                    // land at x 15, 150 and 285. Each later row starts 15 pixels below the picture
                    // before it, giving y = 30 + 90 + 15 = 135 for the fourth. From the 14th
                    // picture on no branch matches.
                    img.Click += new EventHandler(picObj_Click); 

                    // For pnlDuplicate
                    if (pnlPacks.Controls.Count == 0)
                        img.Location = new Point(15, 23);
                    else if (pnlPacks.Controls.Count < 3)
                        img.Location = new Point((pnlPacks.Controls[i - 1].Location.X + pnlPacks.Controls[i - 1].Width) + 15, 30);
                    else if (pnlPacks.Controls.Count == 3)
                        img.Location = new Point(15, (pnlPacks.Controls[i - 1].Location.Y + pnlPacks.Controls[i - 1].Height) + 15);
                    else if (pnlPacks.Controls.Count < 6)
                        img.Location = new Point((pnlPacks.Controls[i - 1].Location.X + pnlPacks.Controls[i - 1].Width) + 15
                            , pnlPacks.Controls[i - 1].Location.Y);
                    else if (pnlPacks.Controls.Count == 6)
                        img.Location = new Point(15, (pnlPacks.Controls[i - 1].Location.Y + pnlPacks.Controls[i - 1].Height) + 15);
                    else if (pnlPacks.Controls.Count < 9)
                        img.Location = new Point((pnlPacks.Controls[i - 1].Location.X + pnlPacks.Controls[i - 1].Width) + 15,
                            pnlPacks.Controls[i - 1].Location.Y);
                    else if (pnlPacks.Controls.Count == 9)
                        img.Location = new Point(15, (pnlPacks.Controls[i - 1].Location.Y + pnlPacks.Controls[i - 1].Height) + 15);
                    else if (pnlPacks.Controls.Count < 12)
                        img.Location = new Point((pnlPacks.Controls[i - 1].Location.X + pnlPacks.Controls[i - 1].Width) + 15,
                            pnlPacks.Controls[i - 1].Location.Y);
                    else if (pnlPacks.Controls.Count == 12)
                        img.Location = new Point(15, (pnlPacks.Controls[i - 1].Location.Y + pnlPacks.Controls[i - 1].Height) + 15);

                    // Adds the control to the Duplicate tab
                    pnlPacks.Controls.Add(img);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }


        /// <summary>
        /// Common selection path for picture clicks, hovers and the preselection in
        /// LoadAllActivities. It moves the labels beside the preview, enables and focuses OK, plays
        /// the sample from the pack's Samples folder, copies name and description into OutPutFile
        /// and ActivityDescription, and marks the picture's parent red after returning every
        /// activity tile to the control colour.
        /// </summary>
        private void SelectActivity(object sender)
        {
            try
            {
                // Loads the Preview movie to the flash player                
                flshObj_ActivityPreview.Visible = true;

                lblActivityName.Location = new Point(300, 285);
                lblActivityDescription.Location = new Point(300, 305);
                lblActivityDescription.Width = 415;

                btnOk.Enabled = true;
                btnOk.Focus();
                
                 
                // Only a PictureBox sender whose Tag is an Activities object gets past here;
                // otherwise the following reads throw and the catch logs it, with the labels
                // already moved and OK already enabled.
                PictureBox PicBox = sender as PictureBox;
                Activities Ins = PicBox.Tag as Activities;
               
                // The player is pointed at a blank movie and played before the real sample path is
                // set, so the sample path is assigned fresh on every selection, even when it
                // equals the previous one.
                flshObj_ActivityPreview.Movie = " ";
                flshObj_ActivityPreview.Play();
                flshObj_ActivityPreview.Movie = PacksRecord.GetPackPath(SelectedPackName) + "\\Samples\\" + Ins.SwfName;
                flshObj_ActivityPreview.Play();

                lblActivityName.Text = Ins.ActivityName;
                lblActivityDescription.Text = Ins.Description;
                ActivityDescription = Ins.Description;
                SizeF textSize = new SizeF();
                Size szLabel = lblActivityDescription.Size;
                using (Graphics g = lblActivityDescription.CreateGraphics())
                    textSize = g.MeasureString(lblActivityDescription.Text, lblActivityDescription.Font, szLabel.Width);
                
                OutPutFile = Ins.ActivityName;
                // Every activity tile returns to the control colour before the chosen one turns
                // red. For a bare picture in pnlPacks the parent is pnlPacks itself, so that whole
                // panel turns red.
                for (int i = 0; i < pnlActivities.Controls.Count; i++)
                {
                    pnlActivities.Controls[i].BackColor = System.Drawing.SystemColors.Control;
                }
                (PicBox.Parent).BackColor = System.Drawing.Color.Red;             
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }


        /// <summary>
        /// The Picture box Click Event
        /// </summary>
        /// <param name="sender">Source</param>
        /// <param name="e">Argument</param>
        private void picObj_Click(object sender, EventArgs e)
        {
            try
            {
                // SelectActivity logs its own failures; this catch only sees what escapes it.
                SelectActivity(sender);
            }
            catch (Exception ex)
            {
               LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Hovering a category picture shows its name and description, resets all category tiles to
        /// the control colour and marks this tile red; it also sets the hand cursor, which the
        /// leave handler puts back.
        /// </summary>
        private void CategoryPic_MouseEnter(object sender, EventArgs e)
        {
            try
            {
                PictureBox PicBox = sender as PictureBox;
                PicBox.Cursor = Cursors.Hand;
                Category Ins = PicBox.Tag as Category;
                lblActivityName.Text = Ins.CategoryName;
                lblActivityDescription.Text = Ins.Description;                
                for (int i = 0; i < pnlCategories.Controls.Count; i++)
                {
                    pnlCategories.Controls[i].BackColor = System.Drawing.SystemColors.Control;
                }
                (PicBox.Parent).BackColor = System.Drawing.Color.Red;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        private void CategoryPic_MouseLeave(object sender, EventArgs e)
        {
            try
            {                
                PictureBox PicBox = sender as PictureBox;                
                PicBox.Cursor = Cursors.Default;
            }
            catch (Exception ex)
            {
               LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Hover highlight for activity tiles: yellow unless the tile is the red selected one, so
        /// hovering never hides the selection.
        /// </summary>
        private void picObj_MouseHover(object sender, EventArgs e)
        {
            try
            {
                PictureBox PicBox = sender as PictureBox;
                if ((PicBox.Parent).BackColor != System.Drawing.Color.Red)
                {
                    (PicBox.Parent).BackColor = System.Drawing.Color.Yellow;
                }      
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Restores light grey on leave, again leaving the red selected tile alone.
        /// </summary>
        private void picObj_MouseLeave(object sender, EventArgs e)
        {
            try
            {
                PictureBox PicBox = sender as PictureBox;
                if ((PicBox.Parent).BackColor != System.Drawing.Color.Red)
                {
                    (PicBox.Parent).BackColor = System.Drawing.Color.LightGray;
                }
            }
            catch (Exception ex)
            {
               LogManager.Log(ex);
            }
        }
        #endregion

        #region "Navigation Links Clicks"

        /// <summary>
        /// Lists the activities of the category whose trimmed name equals the sender label's
        /// trimmed text, found in CategoryList and read from ActivityListArray at the same index,
        /// then updates tabs and labels and reloads the activity panel. Text matching no category
        /// leaves TotalActivities empty, so the panel is shown with no tiles.
        /// </summary>
        private void AllActLabel_Click(object sender, System.EventArgs e)
        {
            try
            {
                int i = 0;
                Label L = sender as Label;
                // Both are cleared up front, so a match refills them and no match leaves them
                // empty.
                pnlActivities.Controls.Clear();
                TotalActivities.Clear();
                string linkText = L.Text;
                linkText = linkText.Trim();
                // The tabs are the packs': the tab of the breadcrumb's pack stays lit, whichever of
                // its categories is listed.
                int pack = TotalPacks.FindIndex(p => p.PackName.Equals(PackLabel.Text));
                for (i = 0; i < CategoryList.Count; i++)
                {
                    string categoryName = CategoryList[i].CategoryName;
                    categoryName = categoryName.Trim();
                    if (linkText.Equals(categoryName))
                    {
                        foreach (XmlNode Activity in ActivityListArray[i])
                        {

                            Activities ActivityInstance = new Activities();
                            ActivityInstance.ActivityName = Activity.Attributes["Name"].Value;
                            ActivityInstance.Path = Activity.Attributes["Path"].Value;
                            ActivityInstance.Image = Activity.Attributes["Image"].Value;
                            ActivityInstance.SwfName = Activity.Attributes["Swf"].Value;
                            ActivityInstance.Description = Activity.Attributes["Description"].Value;
                            ActivityInstance.Keywords = Activity.Attributes["Keywords"].Value;
                            TotalActivities.Add(ActivityInstance);
                        }   
                        // FindIndex gives -1 when PackLabel's text names no pack; indexing
                        // GalleryTitles with it then throws, and the catch logs it.
                        GalleryTitles[pack].Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_over.png");
                        GalleryTitles[pack].ForeColor = Color.White;                        
                        lblActivityName.Text = CategoryList[i].CategoryName;
                        lblActivityDescription.Text = CategoryList[i].Description; 
                        lblActivityName.Location = new Point(18, 285);
                        lblActivityDescription.Location = new Point(18, 305);
                        lblActivityDescription.Width = 697;
                        // OK is disabled here, but LoadAllActivities below preselects the first
                        // activity, which enables it again whenever the category has activities.
                        btnOk.Enabled = false;
                    }
                    else if (i < GalleryTitles.Length && i != pack)
                    {
                        // The category index doubles as a tab index. With three tabs, pack 1 and
                        // five categories matching at index 2: index 0 disables tab 0, index 1 is
                        // the pack and is skipped, index 2 is the match, and indexes 3 and 4 are
                        // past the last tab, so tab 2 is left as it was.
                        GalleryTitles[i].Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_disable.png");
                        GalleryTitles[i].ForeColor = Color.Black;                 
                    }
                }
                // Hidden here, but the preselection inside LoadAllActivities shows the preview
                // again when there is at least one activity.
                flshObj_ActivityPreview.Visible = false;
                LoadAllActivities();
                // Emptied after the tiles are built, so later selections and OK build their paths
                // from an empty pack name until LoadAllActivities next replaces it with the
                // EssentialPackName resource.
                SelectedPackName = string.Empty;
                // Puts back the description of the pack file loaded last.
                lblPackDescription.Text = EssentialPackDescription;
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        
        /// <summary>
        /// Handles clicks on pack tabs and on the breadcrumb pack label. The sender's trimmed text
        /// becomes SelectedPackName, the breadcrumb is rebuilt for it, the matching tab is lit and
        /// the rest disabled, and the pack's categories are read and laid out again; the view
        /// returns to tabs and categories with the preview hidden and OK disabled.
        /// </summary>
        private void PackLabel_Click(object sender, System.EventArgs e)
        {
            try
            {
                pnlCategories.Visible = true;
                flshObj_ActivityPreview.Visible = false;
                pnlActivities.Visible = false;
                lblActivityName.Location = new Point(18, 285);
                lblActivityDescription.Location = new Point(18, 305);
                lblActivityDescription.Width = 697;
                Label L = sender as Label;
                lblActivityName.Text = L.Text.Trim();
                btnOk.Enabled = false;
                // The name comes from the label text, so tab text must equal a PackName in
                // TotalPacks once trimmed; trimming removes the first tab's leading spaces.
                SelectedPackName = lblActivityName.Text;
               
                // Clearing drops the category label added by CategoryPic_Click together with the
                // old pack label.
                pnlNavigationLinks.Controls.Clear();
                pnlGalleryTop.Visible = true;

                pnlNavigationLinks.Visible = false;
                
                // A new breadcrumb label replaces the old one, 195 pixels wide instead of the 200
                // used by LoadAllPacks, and gets this same click handler.
                PackLabel = new Label();                
                PackLabel.Text = lblActivityName.Text;
                PackLabel.TextAlign = ContentAlignment.MiddleLeft;
                PackLabel.ForeColor = Color.White;
                PackLabel.BackColor = System.Drawing.Color.Transparent;
                PackLabel.Cursor = Cursors.Hand;
                PackLabel.Font = new Font(lblSearch.Font.Name, 8, FontStyle.Bold);
                tooltip.SetToolTip(PackLabel, lblActivityName.Text);
                PackLabel.Location = new Point(3, 0);               
                PackLabel.Width = 195;
                PackLabel.Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_over.png");
                PackLabel.Height = 32;
                pnlNavigationLinks.Controls.Add(PackLabel);
                PackLabel.Paint += new PaintEventHandler(frmActivityGallery_Paint_For_First_Tab);
                PackLabel.Click += new EventHandler(PackLabel_Click);

                for (int i = 0; i < TotalPacks.Count; i++)
                {

                    // A name matching no pack leaves the description text unchanged and every tab
                    // disabled.
                    if(lblActivityName.Text.Equals(TotalPacks[i].PackName))
                    {
                        lblActivityDescription.Text = TotalPacks[i].Description;
                        GalleryTitles[i].Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_over.png");
                        GalleryTitles[i].ForeColor = Color.White;
                    }
                    else
                    {
                        GalleryTitles[i].Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\\\Assets\\tab_disable.png");
                        GalleryTitles[i].ForeColor = Color.Black;
                    }

                }
                // The activity file must be read before LoadCategories, which lays out
                // CategoryList and ActivityListArray as they stand.
                FillActivityDetails();
                LoadCategories();
                // Resets each category tile to the control colour; the cast relies on
                // LoadCategories having added exactly one CategoryControl per Category node, in
                // order.
                for (int i = 0; i < Categories.Count; i++)
                {
                    CategoryControl catcntrl = (CategoryControl)pnlCategories.Controls[i];
                    catcntrl.BackColor = System.Drawing.SystemColors.Control;
                }
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }
        #endregion 

        #region "Search Activity"

        /// <summary>
        /// Flattens every activity of the loaded pack's categories into TotalActivitiesForSearch,
        /// maps each name to its keywords in activityKeywords, and writes that table with BinaryFormatter
        /// to Activities.bin under common application data.
        /// </summary>
        private void SearchObjInit()
        {
            int i;
            IFormatter formatter = new BinaryFormatter();
            Stream stream = null;
            Activities ActivityInstance = new Activities();
            try
            {
                formatter = new BinaryFormatter();
                stream = new FileStream(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) +"\\" + ResourceHandler.GetString("ApplicationName") + "\\Activities.bin", FileMode.OpenOrCreate, FileAccess.Write, FileShare.None);
                TotalActivitiesForSearch.Clear();
                // Needs ActivityListArray and CategoryList from FillActivityDetails; every
                // Activity node must carry Keywords as well as the other five attributes.
                for (i = 0; i < CategoryList.Count; i++)
                {
                    foreach (XmlNode Activity in ActivityListArray[i])
                    {

                        ActivityInstance = new Activities();
                        ActivityInstance.ActivityName = Activity.Attributes["Name"].Value;
                        ActivityInstance.Path = Activity.Attributes["Path"].Value;
                        ActivityInstance.Image = Activity.Attributes["Image"].Value;
                        ActivityInstance.SwfName = Activity.Attributes["Swf"].Value;
                        ActivityInstance.Description = Activity.Attributes["Description"].Value;
                        ActivityInstance.Keywords = Activity.Attributes["Keywords"].Value;
                        TotalActivitiesForSearch.Add(ActivityInstance);
                    }
                }
                for (i = 0; i < TotalActivitiesForSearch.Count; i++)
                {
                    // Hashtable.Add throws on a key already present, so two activities with one
                    // name, or a second call while activityKeywords still holds the first call's
                    // entries, end in the catch with nothing serialized.
                    activityKeywords.Add(TotalActivitiesForSearch[i].ActivityName, TotalActivitiesForSearch[i].Keywords);
                }

                // Serializes the name-to-keywords table only, not the Activities objects.
                formatter.Serialize(stream, activityKeywords);
                stream.Close();
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
            finally
            {
                formatter = null;
                // Closing again covers paths where an exception skipped the Close above; closing
                // an already closed stream does nothing.
                if (stream != null) stream.Close();
                stream = null;
            }
        }

        //Go button Clicked
        private void btnGo_Click(object sender, EventArgs e)
        {
            // Holds the $-joined activity names returned by CheckSearchStringInHash; searcharry
            // stays null until a match is split.
            string matches = string.Empty;
            string[] searcharry = null;

            try
            {
                SizeF textSize;
                // An empty search box does nothing; otherwise the activity panel is cleared before
                // searching, so a search with no hits leaves it empty after the message.
                if (txtSearchItem.Text != "")
                {

                    pnlActivities.Controls.Clear();
                    matches = CheckSearchStringInHash(txtSearchItem.Text);
                    if (matches != "")
                    {
                        // Splitting on $ undoes the joining in CheckSearchStringInHash: Quiz$Bingo
                        // gives the two names Quiz and Bingo.
                        searcharry = matches.Split("$".ToCharArray());
                    }
                    else
                    {
                        MessageBox.Show("Your search for " + txtSearchItem.Text + " returned no results.",
                        this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    // One tile per hit, in the order the hashtable enumerates its keys, which need
                    // not be the order the names were added.
                    for (int ary = 0; ary < searcharry.Length; ary++)
                    {
                        ActivityControl activity = new ActivityControl();
                        PictureBox img = activity.Controls[0] as PictureBox;     
                        // Looks the name up in TotalActivitiesForSearch, which SearchObjInit must
                        // have filled; a name not found leaves the tile without image or Tag.
                        for (int itemcount = 0; itemcount < TotalActivitiesForSearch.Count; itemcount++)
                        {
                            if (TotalActivitiesForSearch[itemcount].ActivityName.Equals(searcharry[ary]))
                            {
                                // Search images and samples come from the common Activities
                                // folder, not from the selected pack's folder.
                                img.Image = LoadImage(ResourceHandler.CommonPath + "\\Activities\\Assets\\" + TotalActivitiesForSearch[itemcount].Image);
                                tooltip.SetToolTip(img, TotalActivitiesForSearch[itemcount].ActivityName);
                                img.Tag = TotalActivitiesForSearch[itemcount];
                                // The first hit also fills the preview and the labels; OutPutFile
                                // is left as it was, so OK still refers to the activity last
                                // selected through SelectActivity or a tile click.
                                if (ary == 0)
                                {
                                    flshObj_ActivityPreview.Movie = ResourceHandler.CommonPath + "\\Activities\\Samples\\" + TotalActivitiesForSearch[itemcount].SwfName;
                                    flshObj_ActivityPreview.Play();
                                    lblActivityName.Text = TotalActivitiesForSearch[itemcount].ActivityName;
                                    lblActivityDescription.Text = TotalActivitiesForSearch[itemcount].Description;
                                    ActivityDescription = TotalActivitiesForSearch[itemcount].Description;
                                    Size szTextLabel = lblActivityDescription.Size;
                                    using (Graphics g = lblActivityDescription.CreateGraphics())
                                        textSize = g.MeasureString(lblActivityDescription.Text, lblActivityDescription.Font, szTextLabel.Width);
                                }

                                // Stops at the first activity with that name.
                                break;

                            }
                        }
                        // Only the picture is wired, so selection goes through picObj_Click and
                        // SelectActivity. Tiles go three per row: (15, 23) first, 15 pixels apart
                        // in row one, 10 pixels apart after, rows 10 pixels apart; ary equals the
                        // control count because the panel was cleared, and from the 14th hit on no
                        // branch places the tile.
                        img.Click += new EventHandler(picObj_Click);
                        if (pnlActivities.Controls.Count == 0) 
                            activity.Location = new Point(15, 23);
                        else if (pnlActivities.Controls.Count < 3)
                            activity.Location = new Point(pnlActivities.Controls[ary - 1].Location.X + pnlActivities.Controls[ary - 1].Width + 15, 23);
                        else if (pnlActivities.Controls.Count == 3)
                            activity.Location = new Point(15, pnlActivities.Controls[ary - 1].Location.Y + pnlActivities.Controls[ary - 1].Height + 10);
                        else if (pnlActivities.Controls.Count < 6)
                            activity.Location = new Point(pnlActivities.Controls[ary - 1].Location.X + pnlActivities.Controls[ary - 1].Width + 10
                                , pnlActivities.Controls[ary - 1].Location.Y);
                        else if (pnlActivities.Controls.Count == 6)
                            activity.Location = new Point(15, pnlActivities.Controls[ary - 1].Location.Y + pnlActivities.Controls[ary - 1].Height + 10);
                        else if (pnlActivities.Controls.Count < 9)
                            activity.Location = new Point(pnlActivities.Controls[ary - 1].Location.X + pnlActivities.Controls[ary - 1].Width + 10,
                                pnlActivities.Controls[ary - 1].Location.Y);
                        else if (pnlActivities.Controls.Count == 9)
                            activity.Location = new Point(15, pnlActivities.Controls[ary - 1].Location.Y + pnlActivities.Controls[ary - 1].Height + 10);
                        else if (pnlActivities.Controls.Count < 12)
                            activity.Location = new Point(pnlActivities.Controls[ary - 1].Location.X + pnlActivities.Controls[ary - 1].Width + 10,
                                pnlActivities.Controls[ary - 1].Location.Y);
                        else if (pnlActivities.Controls.Count == 12)
                            activity.Location = new Point(15, pnlActivities.Controls[ary - 1].Location.Y + pnlActivities.Controls[ary - 1].Height + 10);

                        pnlActivities.Controls.Add(activity);
                    }
                }
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Method to check the search item in hashtable based on their key and values
        /// </summary>
        /// <returns>Match the string with the key and value in the hashtable</returns>
        private string CheckSearchStringInHash(string prmsSearchstring)
        {
            // Collects, $-terminated, the name of every activity whose keyword string contains the
            // whole search text.
            string strActivityName = string.Empty;
            
            try
            {
                IDictionaryEnumerator myEnumerator = activityKeywords.GetEnumerator();
                
                while (myEnumerator.MoveNext())
                {

                    // String.Contains is an ordinal, case-sensitive substring test on the full
                    // keyword string: keywords quiz, team match team and quiz, but not Team or
                    // quiz team.
                    if (myEnumerator.Value.ToString().Contains(prmsSearchstring))
                    {
                        strActivityName += myEnumerator.Key.ToString() + "$";
                    }
                }

                if (strActivityName != "" )
                {
                   // Drops the trailing $, so Quiz$Bingo$ becomes Quiz$Bingo; an empty result
                   // stays empty and tells btnGo_Click there were no hits.
                   strActivityName = strActivityName.Remove(strActivityName.Length-1,1);   
                }

                return strActivityName;
                
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        #endregion


        private void frmActivityGallery_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Set the help provider's properties.                
                hlpBrilanix.SetShowHelp(this, true);
                // Registers the topic as the form's help keyword and opens it from the help file
                // set as HelpNamespace in the constructor.
                hlpBrilanix.SetHelpKeyword(this, @"Select Group Activity.htm");
                Help.ShowHelp(this, hlpBrilanix.HelpNamespace, HelpNavigator.Topic, @"Select Group Activity.htm");               
            }
            catch (Exception ex)
            {
                LogManager.Log(ex);
            }
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;
            ResourceHandler.showWaitScreen();
            try
            {
                // PropertiesForm builds the info and background paths from this folder, so it is
                // fixed here from the selected pack before the dialog opens.
                commonPath = PacksRecord.GetPackPath(SelectedPackName);
                // The gallery is hidden, not closed, while frmProperties is up.
                this.Hide();
                DialogResult? result = PropertiesForm();
                // PropertiesForm returns a plain DialogResult wrapped in the nullable, so this
                // test always passes when nothing throws. The designer's DialogResult.OK on btnOk
                // is replaced by the properties dialog's result, so cancelling there cancels the
                // gallery too, which then disposes itself.
                if (result != null)
                {
                    DialogResult = result.Value;
                    Dispose();
                    GC.Collect();
                }
            }
            catch (Exception ex)
            {
                // An exception here is logged, and the gallery stays hidden.
                LogManager.Log(ex);
            }
        }

        /// <summary>
        /// Builds frmProperties from the gallery's state, loads the selected activity's template
        /// and the pack's question template for it, and shows it owned by the window
        /// ResourceHandler supplies. On OK it copies the output file and movie name and size into
        /// the gallery's properties; the result is returned as given and the dialog is disposed
        /// either way.
        /// </summary>
        private DialogResult? PropertiesForm()
        {

            frmProperties frm = new frmProperties();

            frm.SlideNumber = _slideNo;
            frm.PackName = SelectedPackName;
            frm.ActivityName = OutPutFile;            
            frm.ActivityDescription = ActivityDescription;
            // For an activity named Quiz the template is Info\Quiz.xml and the optional background
            // Default Background\Quiz.jpg, both under the pack folder.
            string TemplatePath = commonPath + "\\Info\\" + OutPutFile + ".xml";
            string imagePath = commonPath + "\\Default Background\\" + OutPutFile + ".jpg";
            if (File.Exists(imagePath))
            {
                // The background is added under the key Background Image only when the file
                // exists; otherwise the image list is left alone.
                ResourceHandler.Images.Add(new DictionaryEntry("Background Image", imagePath));
            }

            XmlDocument templateDoc = new XmlDocument();
            XmlDocument questionTemplateDoc = new XmlDocument();

            try
            {
                // DecryptXML runs before each load and EncryptXML after it, so every read sits
                // between the two calls.
                Utils.DecryptXML(TemplatePath);
                templateDoc.Load(TemplatePath);
                // Passes the first Activity element of the template; a template without one gives
                // null, since XmlNodeList returns null for an index past its end.
                frm.XmlData = templateDoc.GetElementsByTagName("Activity")[0];
                Utils.EncryptXML(TemplatePath);


                // Reads the question template
                Utils.DecryptXML(commonPath + "\\Info\\Question Template.xml");
                questionTemplateDoc.Load(commonPath + "\\Info\\Question Template.xml");

                // The question template's root element is kept in ResourceHandler, outside this
                // form.
                ResourceHandler.QuestionTemplate = questionTemplateDoc.DocumentElement;

                Utils.EncryptXML(commonPath + "\\Info\\Question Template.xml");
            }
            catch (Exception ex)
            {
                // A template failure is logged and the dialog still opens, with whatever data was
                // set before the failure.
                LogManager.Log(ex);
            }

            // Shows the form modally

            DialogResult result = frm.ShowDialog(ResourceHandler.GetPowerPointIWin32Window());

            // Only an OK result copies the output; the static Swf properties otherwise keep their
            // earlier values.
            if (result == DialogResult.OK)
            {
                FlashOutPutFile = frm.OutPutFile;
                SwfName = frm.SwfName;
                SwfWidth = frm.SwfWidth;
                SwfHeight = frm.SwfHeight;
            }
            frm.Dispose();

            return result;
        }

        private void frmActivityGallery_Shown(object sender, EventArgs e)
        {
            // Restores the arrow cursor that the constructor set to waiting, and hides the
            // ResourceHandler wait screen once the form is on screen.
            Cursor.Current = Cursors.Arrow;
            ResourceHandler.hideWaitScreen();
        }

        private void frmActivityGallery_FormClosing(object sender, FormClosingEventArgs e)
        {
        }

        /// <summary>
        /// Event thrown on clicking of the cancel button
        /// </summary>
        /// <param name="sender">Source of the event</param>
        /// <param name="e">arguements</param>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // btnCancel is also the form's CancelButton, so Escape comes here too; the form
            // disposes itself after setting Cancel.
            DialogResult = DialogResult.Cancel;            
            _checkForClose = false;
            Dispose();
            GC.Collect();
        }
        /// <summary>
        /// Triggers the btnGo button on Enter key pressed
        /// </summary>
        private void txtSearchItem_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter in the search box runs the same search as the Go button.
            if (e.KeyCode == Keys.Return)
            {
                btnGo_Click(sender, e);
            }
        }


        #endregion
        #region "Common Methods"
        
        #region "Pack Tabs related commonmethods"

        /// <summary>
        /// Clips a tab label to a slanted shape and draws its right edge. For a 200 by 33 tab the
        /// corners are (0,0), (175,0), (200,33) and (15,33), and the black line runs from (175,2)
        /// to (200,33). With tabs 165 pixels apart, the next tab's left slope, from (15,33) up to
        /// (0,0), overlaps this one's right slope.
        /// </summary>
        private void PaintMyLabel(Label lbl, PaintEventArgs e)
        {
            GraphicsPath gp = new GraphicsPath();
            
            Point p1 = new Point(lbl.DisplayRectangle.Left, lbl.DisplayRectangle.Top);
            Point p2 = new Point(175, lbl.DisplayRectangle.Top);
            Point p3 = new Point(lbl.DisplayRectangle.Left + lbl.DisplayRectangle.Width, lbl.DisplayRectangle.Top + lbl.DisplayRectangle.Height);
            Point p4 = new Point(lbl.DisplayRectangle.Left+15, lbl.DisplayRectangle.Top + lbl.DisplayRectangle.Height);

            

            gp.AddLine(p1, p2);
            gp.AddLine(p2, p3);
            gp.AddLine(p3, p4);
            gp.AddLine(p4, p1);

            Graphics g = e.Graphics;
            
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;

            // The Region is rebuilt on every paint, so a resized label takes its shape on the next
            // paint.
            lbl.Region = new Region(gp);
            Point bp2 = new Point(175, lbl.DisplayRectangle.Top + 2);
            g.DrawLine(Pens.Black, bp2, p3);
        }

        /// <summary>
        /// Same as PaintMyLabel but with a straight left side: a 200 by 33 tab becomes (0,0),
        /// (165,0), (194,33), (0,33), and the 195 wide, 32 high breadcrumb label ends at (189,32).
        /// </summary>
        private void PaintMyLabel_For_First(Label lbl, PaintEventArgs e)
        {
            GraphicsPath gp = new GraphicsPath();

            Point p1 = new Point(lbl.DisplayRectangle.Left, lbl.DisplayRectangle.Top);
            Point p2 = new Point(165, lbl.DisplayRectangle.Top);
            Point p3 = new Point(lbl.DisplayRectangle.Left + lbl.DisplayRectangle.Width-6, lbl.DisplayRectangle.Top + lbl.DisplayRectangle.Height);
            Point p4 = new Point(lbl.DisplayRectangle.Left, lbl.DisplayRectangle.Top + lbl.DisplayRectangle.Height);



            gp.AddLine(p1, p2);
            gp.AddLine(p2, p3);
            gp.AddLine(p3, p4);
            gp.AddLine(p4, p1);

            Graphics g = e.Graphics;

            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;

            lbl.Region = new Region(gp);
            Point bp2 = new Point(165, lbl.DisplayRectangle.Top + 2);
            g.DrawLine(Pens.Black, bp2, p3);
        }

        #endregion
        #endregion

        /// <summary>
        /// Reads the picture through the framework's file IO, which maps the backslash paths on
        /// Mono (GDI+ would open the name as given).
        /// </summary>
        private static Image LoadImage(string path)
        {
            // The file's bytes are read in full and the file closed at once, so the image holds no
            // lock on it; the MemoryStream is left open because an image from FromStream needs its
            // stream for its lifetime. A missing file throws to the caller.
            return Image.FromStream(new MemoryStream(File.ReadAllBytes(path)));
        }

        /// <summary>
        /// A panel that paints through an off-screen buffer and repaints fully on resize; the
        /// designer uses it for the tab strip and the three gallery panels that share one area.
        /// </summary>
        private class BufferedPanel : Panel
        {
            public BufferedPanel()
                : base()
            {
                // AllPaintingInWmPaint and UserPaint go with DoubleBuffer so background and
                // foreground are both drawn into the buffer in one paint.
                this.SetStyle(
                  ControlStyles.AllPaintingInWmPaint |
                  ControlStyles.UserPaint|
                  ControlStyles.DoubleBuffer |
                  ControlStyles.ResizeRedraw, true);
            }
        }
    }
}
