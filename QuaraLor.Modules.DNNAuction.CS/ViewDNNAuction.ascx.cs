/*
 * Implements the auction module's main view: a category menu with item counts, and the items of
 * the chosen category shown as a grid or a gallery. Page_Load reads CategoryID and AuctionType
 * from the query string on first load, builds the main menu, then calls PopulateCategories.
 * PopulateCategories loads the items through populateitems and rebuilds the category menu from the
 * database. Every later click, sort change, view change or search runs PopulateCategories again.
 * The state shared between postbacks is the text of the hidden CategoryID and AuctionType labels
 * and the sort and view list selections. ModuleActions builds the action menu, whose links depend
 * on the user's auction role.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web;
using System.Web.Profile;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DotNetNuke;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Security;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;

namespace QuaraLor.Modules.DNNAuction
{
    public class ViewDNNAuction : PortalModuleBase, IActionable
    {

        /// <summary>
        /// Each control field is reached only through the protected property below it. The
        /// properties for menus, lists, the search button and the grid detach the handler from the
        /// old control and attach it to the new one, so reassigning a control never leaves a
        /// handler wired twice.
        /// </summary>
        private Label _Message;
        private Label _CategoryID;
        private Label _AuctionType;
        private System.Web.UI.WebControls.Menu _Menu;
        private Label _Navigation;
        private TextBox _txtSearch;
        private LinkButton _cmdGoPPC;
        private Label _SearchCounter;
        private Panel _SearchFoundPanel;
        private System.Web.UI.WebControls.Menu _MenuCategory;
        private Panel _CategoriesPanel;
        private System.Web.UI.WebControls.Menu _MenuAAB;
        private DropDownList _lstSort;
        private Label _TotalItems;
        private RadioButtonList _lstView;
        private Table _tabView;
        private DataList _DLGallery;
        private DataGrid _DatagridPPC;
        private Table _Table1;

        /// <summary>
        /// Resource file shared across the module's controls, loaded once in the constructor and
        /// used to localize the action titles in ModuleActions.
        /// </summary>
        string CommonLocalResourceFile;

    public ViewDNNAuction()
    {
        // Wires the page lifecycle by hand: Page_Init runs InitializeComponent and Page_Load does
        // the first-load setup.
        base.Init += Page_Init;
        base.Load += Page_Load;
        this.CommonLocalResourceFile = new ConnectDB().GetSharedResources();
    }

    protected virtual Label Message
    {
        get { return _Message; }
        set { _Message = value; }
    }

    protected virtual Label CategoryID
    {
        get { return _CategoryID; }
        set { _CategoryID = value; }
    }

    protected virtual Label AuctionType
    {
        get { return _AuctionType; }
        set { _AuctionType = value; }
    }

    protected virtual System.Web.UI.WebControls.Menu Menu
    {
        get { return _Menu; }
        set
        {
            if (_Menu != null)
                _Menu.MenuItemClick -= Menu2_MenuItemClick;
            _Menu = value;
            if (_Menu != null)
                _Menu.MenuItemClick += Menu2_MenuItemClick;
        }
    }

    protected virtual Label Navigation
    {
        get { return _Navigation; }
        set { _Navigation = value; }
    }

    protected virtual TextBox txtSearch
    {
        get { return _txtSearch; }
        set { _txtSearch = value; }
    }

    protected virtual LinkButton cmdGoPPC
    {
        get { return _cmdGoPPC; }
        set
        {
            if (_cmdGoPPC != null)
                _cmdGoPPC.Click -= cmdGoPPC_Click;
            _cmdGoPPC = value;
            if (_cmdGoPPC != null)
                _cmdGoPPC.Click += cmdGoPPC_Click;
        }
    }

    protected virtual Label SearchCounter
    {
        get { return _SearchCounter; }
        set { _SearchCounter = value; }
    }

    protected virtual Panel SearchFoundPanel
    {
        get { return _SearchFoundPanel; }
        set { _SearchFoundPanel = value; }
    }

    protected virtual System.Web.UI.WebControls.Menu MenuCategory
    {
        get { return _MenuCategory; }
        set
        {
            if (_MenuCategory != null)
                _MenuCategory.MenuItemClick -= Menu1_MenuItemClick;
            _MenuCategory = value;
            if (_MenuCategory != null)
                _MenuCategory.MenuItemClick += Menu1_MenuItemClick;
        }
    }

    protected virtual Panel CategoriesPanel
    {
        get { return _CategoriesPanel; }
        set { _CategoriesPanel = value; }
    }

    protected virtual System.Web.UI.WebControls.Menu MenuAAB
    {
        get { return _MenuAAB; }
        set
        {
            if (_MenuAAB != null)
                _MenuAAB.MenuItemClick -= MenuABC_MenuItemClick;
            _MenuAAB = value;
            if (_MenuAAB != null)
                _MenuAAB.MenuItemClick += MenuABC_MenuItemClick;
        }
    }

    protected virtual DropDownList lstSort
    {
        get { return _lstSort; }
        set
        {
            if (_lstSort != null)
                _lstSort.SelectedIndexChanged -= lstSort_SelectedIndexChanged;
            _lstSort = value;
            if (_lstSort != null)
                _lstSort.SelectedIndexChanged += lstSort_SelectedIndexChanged;
        }
    }

    protected virtual Label TotalItems
    {
        get { return _TotalItems; }
        set { _TotalItems = value; }
    }

    protected virtual RadioButtonList lstView
    {
        get { return _lstView; }
        set
        {
            if (_lstView != null)
                _lstView.SelectedIndexChanged -= lstView_SelectedIndexChanged;
            _lstView = value;
            if (_lstView != null)
                _lstView.SelectedIndexChanged += lstView_SelectedIndexChanged;
        }
    }

    protected virtual Table tabView
    {
        get { return _tabView; }
        set { _tabView = value; }
    }

    protected virtual DataList DLGallery
    {
        get { return _DLGallery; }
        set { _DLGallery = value; }
    }

    protected virtual DataGrid DatagridPPC
    {
        get { return _DatagridPPC; }
        set
        {
            if (_DatagridPPC != null)
                _DatagridPPC.ItemDataBound -= DatagridPPC_ItemDataBound;
            _DatagridPPC = value;
            if (_DatagridPPC != null)
                _DatagridPPC.ItemDataBound += DatagridPPC_ItemDataBound;
        }
    }

    protected virtual Table Table1
    {
        get { return _Table1; }
        set { _Table1 = value; }
    }

    protected DefaultProfile Profile
    {
        get { return (DefaultProfile)this.Context.Profile; }
    }
    protected ASP.global_asax ApplicationInstance
    {
        get { return (ASP.global_asax)this.Context.ApplicationInstance; }
    }

    /// <summary>
    /// Returns no actions for anonymous users (UserId not above 0). Roles are checked in order, so
    /// a user in both "Auction Buyer Only" and "Auction Seller Only" gets the buyer list, and
    /// superusers always get the general list.
    /// </summary>
    public ModuleActionCollection ModuleActions
    {
        get
        {
            ModuleActionCollection Actions = new ModuleActionCollection();

            if (UserId > 0)
            {
                if (UserInfo.IsInRole("Auction Buyer Only") && UserInfo.IsSuperUser == false)
                {
                    Actions.Add(GetNextActionID(), Localization.GetString("My Feedback", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPFeedback"), false, SecurityAccessLevel.View, true, false);
                    // The "p/N/Default.aspx" replacement puts a page index into the friendly URL
                    // path, so the same AAPAllBuying control opens on a different tab: 3 Didn't
                    // Win, 2 Won, 1 Bidding, 0 Watching.
                    Actions.Add(GetNextActionID(), Localization.GetString("Items I Didn't Win", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/3/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Items Won", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/2/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Bidding", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/1/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Watching", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllBuying"), "Default.aspx", "p/0/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Ledger", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPLedger"), false, SecurityAccessLevel.View, true, false);
                }
                else if (UserInfo.IsInRole("Auction Seller Only") && UserInfo.IsSuperUser == false)
                {
                    Actions.Add(GetNextActionID(), Localization.GetString("My Feedback", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPFeedback"), false, SecurityAccessLevel.View, true, false);
                    // Same path trick for AAPAllSelling: 2 Unsold, 1 Sold, 0 Selling.
                    Actions.Add(GetNextActionID(), Localization.GetString("Unsold", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/2/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Sold", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/1/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Selling", CommonLocalResourceFile), "AddContent.Action", "", "", Strings.Replace(EditUrl("AAPAllSelling"), "Default.aspx", "p/0/Default.aspx"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Sell an Item", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPItemAddEdit"), false, SecurityAccessLevel.View, true, false);
                }
                else
                {
                    // In the general list only My Feedback requires ControlPanel access, while the
                    // other entries need View access.
                    Actions.Add(GetNextActionID(), Localization.GetString("My Feedback", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPFeedback"), false, SecurityAccessLevel.ControlPanel, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("All Selling", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPAllSelling"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("All Buying", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPAllBuying"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Sell an Item", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPItemAddEdit"), false, SecurityAccessLevel.View, true, false);
                    Actions.Add(GetNextActionID(), Localization.GetString("Ledger", CommonLocalResourceFile), "AddContent.Action", "", "", EditUrl("AAPLedger"), false, SecurityAccessLevel.View, true, false);
                }
                    
            }
            // Reading the action list has a side effect: it sets the Message label's text and
            // makes the label visible.
            Message.Text = "DNNAuction 6.01.03 Demo http://www.auction-demo.example";
            Message.Visible = true;
            string LicenseKey;
            string LicensedTo;
                LicenseKey = Conversions.ToString(Settings["LicenseKey"]);
                LicensedTo = Conversions.ToString(Settings["LicensedTo"]);
            return Actions;
        }
        }

        /// <summary>
        /// Adds a child under the first top-level item of the main menu, so Menu must already hold
        /// at least one item, as ShowMenu provides. The URL goes in Value because
        /// Menu2_MenuItemClick redirects to the clicked item's Value.
        /// </summary>
        public void AddMenu(string TextString, string LinkURL)
        {
            MenuItem n = new MenuItem();
            n.Value = LinkURL;
            n.Text = "&nbsp;&nbsp;" + TextString;
            Menu.Items[0].ChildItems.Add(n);
        }
        public void Page_Load(System.Object sender, System.EventArgs e)
        {
            string ItemID = "";
            if (ItemID != "")
            {
                this.Response.Redirect(Strings.Replace(EditUrl(), "/Edit", "/AAPItemInfo/ItemID/" + ItemID + "/BidNow/Yes"), true);
            }
            // A VB string compare treats a missing parameter (null) as "", so an absent CategoryID
            // skips this block. Postbacks keep the category the page shows.
            if (!IsPostBack && Operators.CompareString(this.Request.Params["CategoryID"], "", false) != 0)
            {
                CategoryID.Text = this.Request.Params["CategoryID"];
                AuctionType.Text = this.Request.Params["AuctionType"];
                Navigation.Visible = true;
            }
            if (!IsPostBack)
            {
                // ShowMenu takes the menu by ref, so it goes through a local and is assigned back
                // through the setter. If the setter gets the same instance, it removes the click
                // handler and adds it again, which leaves exactly one subscription.
                System.Web.UI.WebControls.Menu mainMenu = Menu;
                new MenuClass().ShowMenu(ref mainMenu, EditUrl());
                Menu = mainMenu;


                // Runs only on first load; postbacks rebuild the view from their own event
                // handlers.
                PopulateCategories();
            }
        }
    
		/// <summary>
		/// Clears the search panel, then binds items only when CatID is not 0. With CatID 0 both
		/// item views keep their current visibility and TotalItems keeps its old text.
		/// </summary>
		public void populateitems(int CatID) {
            // Populate Items
            DataGrid itemsGrid = DatagridPPC;
            // Same ref round trip as the main menu; the setter rewires ItemDataBound to the
            // localized grid.
            Localization.LocalizeDataGrid(ref itemsGrid, LocalResourceFile);
            DatagridPPC = itemsGrid;
            SearchFoundPanel.Visible = false;

            if (CatID != 0)
            {
                var Items = new ItemsDB();
                string OrderBy = "";

                // Maps the sort list's value to an ORDER BY fragment for GetItems. For example "3"
                // gives "CurrentBid desc", highest bid first. A value outside 0–6 leaves OrderBy
                // empty.
                switch (lstSort.SelectedValue)
                {
                    case "0":
                        OrderBy = "Featured,endbid";
                        break;
                    case "1":
                        OrderBy = "endbid";
                        break;
                    case "2":
                        OrderBy = "startbid desc";
                        break;
                    case "3":
                        OrderBy = "CurrentBid desc";
                        break;
                    case "4":
                        OrderBy = "CurrentBid";
                        break;
                    case "5":
                        OrderBy = "TotalBids desc";
                        break;
                    case "6":
                        OrderBy = "TotalBids";
                        break;
                }

                // Both views are hidden first, so at most one of them shows after binding, and
                // neither shows when the query returns no rows.
                DatagridPPC.Visible = false;
                DLGallery.Visible = false;

                // The search box text and the AuctionType label set by the auction-type menu both
                // filter the query along with the category.
                DataSet dsItems =  Items.GetItems(CatID, OrderBy, AuctionType.Text, false, txtSearch.Text);
                TotalItems.Text = "0";

                // View value "0" selects the grid. Any other value selects the gallery.
                if (lstView.SelectedValue == "0")
                {
                    // Datagrid
                    if (dsItems.Tables[0].DefaultView.Count > 0)
                    {
                        TotalItems.Text = dsItems.Tables[0].DefaultView.Count + "";
                        SearchFoundPanel.Visible = true;
                        DatagridPPC.Visible = true;
                        DatagridPPC.DataSource = dsItems.Tables[0].DefaultView;
                        DatagridPPC.DataBind();
                    }
                }
                else
                {
                    if (dsItems.Tables[0].DefaultView.Count > 0)
                    {
                        TotalItems.Text = dsItems.Tables[0].DefaultView.Count + "";
                        SearchFoundPanel.Visible = true;
                        DLGallery.Visible = true;
                        DLGallery.DataSource = dsItems.Tables[0].DefaultView;
                        DLGallery.DataBind();
                    }
                }

                // Shows the category name as the navigation caption; CatID + "" is only the
                // int-to-string conversion the call needs.
                Navigation.Text = new AAPCategoriesDB().GetCategoryName(CatID + "", "", false, "Main");
                Navigation.Visible = true;
            }
        }

        /// <summary>
        /// Central refresh used by every handler. It loads the items for the current CategoryID,
        /// then rebuilds the category menu two levels deep from that category's children.
        /// </summary>
        public void PopulateCategories()
        {
            // An empty label, as on first load without a query parameter, becomes "0", the top of
            // the category tree, so the conversion below does not fail.
            if (CategoryID.Text == "")
                CategoryID.Text = "0";

            int ItemCategoryID = Conversions.ToInteger(CategoryID.Text);
            populateitems(ItemCategoryID);

            DataTable dt = new AAPCategoriesDB().GetCategoriesWithItems(ItemCategoryID + "");
            // The menu is cleared and rebuilt on every call. CategoriesPanel is only ever made
            // visible here, never hidden, so it stays as it was when no subcategories are found.
            MenuCategory.Items.Clear();
            if (dt.DefaultView.Count > 0)
            {
                // i follows the index of the top-level item just added, so each child list
                // attaches under its parent. The first row's children go under Items[0], the
                // second row's under Items[1], and so on.
                int i = 0;
                foreach (DataRow r in dt.Rows)
                {
                    MenuItem n = new MenuItem();
                    n.Value = Conversions.ToString(r["CategoryID"]);
                    // ShowItemCount appends "(n)" only for positive counts, so a category with 5
                    // items reads "Books(5)" and an empty one just "Books".
                    n.Text = "&nbsp;&nbsp;" + Strings.Trim(Conversions.ToString(r["CategoryName"])) + ShowItemCount(Conversions.ToInteger(r["ItemCount"]));
                    MenuCategory.Items.Add(n);
                    // Runs one database query per top-level row to fetch its children;
                    // grandchildren are not shown.
                    DataTable dt2 = new AAPCategoriesDB().GetCategoriesWithItems(Conversions.ToString(r["CategoryID"]));
                    foreach (DataRow r2 in dt2.Rows)
                    {
                        MenuItem n2 = new MenuItem();
                        n2.Value = Conversions.ToString(r2["CategoryID"]);
                        n2.Text = "&nbsp;&nbsp;" + r2["CategoryName"] + ShowItemCount(Conversions.ToInteger(r2["ItemCount"]));
                        MenuCategory.Items[i].ChildItems.Add(n2);
                    }
                    i = i + 1;
                }
                CategoriesPanel.Visible = true;
            }
        }
        /// <summary>
        /// Runs per grid row. Column 0 holds the item ID, column 1 a featured flag, column 2 a
        /// picture flag and column 3 the picture names separated by ";".
        /// </summary>
        private void DatagridPPC_ItemDataBound(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
        {

            // Featured rows get the footer's background colour on every cell except the first,
            // since the loop starts at 1.
            if (e.Item.Cells[1].Text == "True")
            {
                int i;
                int loopTo = checked(e.Item.Controls.Count - 1);
                for (i = 1; i <= loopTo; i++)
                    e.Item.Cells[i].BackColor = DatagridPPC.FooterStyle.BackColor;
            }

            if ((Strings.Trim(e.Item.Cells[3].Text) != ""
                        && !Information.IsDBNull(e.Item.Cells[3].Text)))
            {
                // Shows a thumbnail only when the picture flag is "True" and the split gives at
                // least two parts. "a;b;" gives ["a","b",""] (UBound 2) and shows aThumb.JPG,
                // while "a" alone (UBound 0) clears the cell.
                string[] AllPix = Strings.Split(e.Item.Cells[3].Text, ";");
                string ID = e.Item.Cells[0].Text;
                if (e.Item.Cells[2].Text == "True"
                    && Information.UBound(AllPix, 1) > 0)
                {
                    string FirstPic = AllPix[0];
                    // The ID and picture name are HTML-decoded from the cell text to build the
                    // path, and the full URL is attribute-encoded before being written into the
                    // img tag.
                    string PicURL = new HTMLEmail().GetSiteURL("") + "/AuctionPictures/" + HttpUtility.HtmlDecode(ID) + "/" + HttpUtility.HtmlDecode(FirstPic) + "Thumb.JPG";
                    e.Item.Cells[3].Text = "<img src='" + HttpUtility.HtmlAttributeEncode(PicURL) + "' border=0>";
                }
                else
                    e.Item.Cells[3].Text = "";
            }
            else
                e.Item.Cells[3].Text = "";
        }
        /// <summary>
        /// The search button only refreshes; the search text is read from txtSearch inside
        /// populateitems.
        /// </summary>
        private void cmdGoPPC_Click(object sender, System.EventArgs e)
        {
            PopulateCategories();
        }
        public string GetSubCat(string CategoryID)
        {
            AAPCategoriesDB objCS = new AAPCategoriesDB();
            // Builds child category links against the current TabId from the request, with "," as
            // separator and 10 as the last argument to GetCategoryChildren.
            return objCS.GetCategoryChildren(CategoryID, "desktopdefault.aspx?TabID=" + this.Request.Params["TabId"], Conversions.ToString(false), ",", 10);
        }
        public string GetCatURL(string CategoryID)
        {
            return new AAPCategoriesDB().NavigateCategoryURL(CategoryID);
        }
        /// <summary>
        /// Returns the text after the first Find1, cut before the first following Find2. For
        /// example ("x[abc]y", "[", "]"): Find1 is at 2, Mid from 3 gives "abc]y", "]" is at 4,
        /// Mid(1, 3) gives "abc". It returns "" when Find1 is absent, and the whole tail when Find2
        /// is empty or not found.
        /// </summary>
        public string between(string Str1, string Find1, string Find2)
        {
            int Find1Pos = Strings.InStr(Str1, Find1);
            string result = "";
            if (Find1Pos > 0)
            {
                result = Strings.Mid(Str1, checked(Find1Pos + Strings.Len(Find1)));
                if (Operators.CompareString(Find2, "", false) != 0)
                {
                    Find1Pos = Strings.InStr(result, Find2);
                    if (Find1Pos > 0)
                        result = Strings.Mid(result, 1, checked(Find1Pos - 1));

                }
            }
            return result;
        }
        /// <summary>
        /// Returns "(3)" for 3 and "" for zero or any negative count.
        /// </summary>
        public string ShowItemCount(int Ctr)
        {
            string result = "";
            if (Ctr > 0)
                result = "(" + Strings.Trim(Conversions.ToString(Ctr)) + ")";
            return result;
        }
        /// <summary>
        /// Turns the module's edit URL carrying the ItemID into the AAPItemInfo URL. Replace
        /// changes every "Edit" in the URL, not just the control key.
        /// </summary>
        public string ItemInfoURL(int ItemID)
        {
            string result = new MenuClass().RemovePopup(Strings.Replace(EditUrl("ItemID", Conversions.ToString(ItemID)), "Edit", "AAPItemInfo"));
            return result;

        }
        
    

        #region "Web Form Designer Generated Code"

        private object designerPlaceholderDeclaration;

        //This call is required by the Web Form Designer.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
        }

        /// <summary>
        /// Runs before Page_Load because of the handlers wired in the constructor.
        /// </summary>
        private void Page_Init(System.Object sender, System.EventArgs e)
        {
            //CODEGEN: This method call is required by the Web Form Designer
            //Do not modify it using the code editor.
            InitializeComponent();
        }
        #endregion
        /// <summary>
        /// Picking a category stores it in the CategoryID label, which carries it across postbacks,
        /// and also in a CatID cookie that expires after one day. It then refreshes and shows the
        /// view and auction-type controls.
        /// </summary>
        protected void Menu1_MenuItemClick(object sender, MenuEventArgs e)
        {
            CategoryID.Text = e.Item.Value;
            this.Response.Cookies["CatID"].Value = CategoryID.Text;
            this.Response.Cookies["CatID"].Expires = DateTime.Now.AddDays(1d);

            PopulateCategories();
            tabView.Visible = true;
            MenuAAB.Visible = true;
        }
        /// <summary>
        /// The auction-type value stays in the hidden label, so later sort, view or search
        /// refreshes keep applying it.
        /// </summary>
        protected void MenuABC_MenuItemClick(object sender, MenuEventArgs e)
        {
            AuctionType.Text = e.Item.Value;
            PopulateCategories();
        }
        /// <summary>
        /// Main-menu clicks redirect to the URL held in the item's Value, as stored by AddMenu.
        /// </summary>
        protected void Menu2_MenuItemClick(object sender, MenuEventArgs e)
        {
            new MenuClass().MenuRedirect(e.Item.Value);
        }
        /// <summary>
        /// Sort and view changes both redo the full refresh, so the category menu is rebuilt along
        /// with the item list.
        /// </summary>
        protected void lstSort_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            PopulateCategories();
        }
        protected void lstView_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            PopulateCategories();
        }
    }
}
