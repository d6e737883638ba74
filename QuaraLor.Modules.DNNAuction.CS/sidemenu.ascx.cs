/*
 * Renders a DotNetNuke side-menu tree of item categories with two roots: auctions, and a branch
 * that counts items as "Buy Now". When the TreeView asks for a root's children, PopulateNode picks
 * the auction type and PopulateCategories walks the category table from parent 0 downward. That
 * walk builds the whole subtree at once, each node a link with an item count.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using DotNetNuke;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Security;
using Microsoft.VisualBasic;


namespace QuaraLor.Modules.DNNAuction
{
    public class SideMenu : DotNetNuke.Entities.Modules.PortalModuleBase, DotNetNuke.Entities.Modules.IActionable
    {
        protected System.Web.UI.WebControls.TreeView LinksTreeView;
        protected System.Web.UI.WebControls.Label Message;
        protected System.Web.UI.WebControls.Button cmdDelete;

        private object designerPlaceholderDeclaration;

        /// <summary>
        /// The Init and Load handlers are wired here rather than by attributes; Init only calls the
        /// empty InitializeComponent.
        /// </summary>
        public SideMenu()
        {
            this.Init += new EventHandler(Page_Init);
            this.Load += new EventHandler(Page_Load);
        }

        protected System.Web.Profile.DefaultProfile Profile
        {
            get
            {
                return ((System.Web.Profile.DefaultProfile)(Context.Profile));
            }
        }

        protected ASP.global_asax ApplicationInstance
        {
            get
            {
                return ((ASP.global_asax)(Context.ApplicationInstance));
            }
        }
        /// <summary>
        /// Builds and returns a new, empty collection on every read, so the module contributes no
        /// actions.
        /// </summary>
        public DotNetNuke.Entities.Modules.Actions.ModuleActionCollection ModuleActions
        {
            get
            {
                DotNetNuke.Entities.Modules.Actions.ModuleActionCollection Actions = new DotNetNuke.Entities.Modules.Actions.ModuleActionCollection();
                return Actions;
            }
        }
        int itemId;

        public void Page_Load(System.Object sender, EventArgs e)
        {
                // Collapsing only on the first request lets postbacks keep the nodes the user has
                // expanded.
                if (!this.IsPostBack)
                {
                    this.LinksTreeView.CollapseAll();
                }
        }

        /// <summary>
        /// Runs for each node the TreeView marks for on-demand loading. Only root nodes (depth 0)
        /// are filled here; any root whose value (its text) is not exactly "Auction" is treated as the
        /// fixed-price branch.
        /// </summary>
        public void PopulateNode(Object sender, TreeNodeEventArgs e)
        {

            int nodeDepth = e.Node.Depth;

            if (nodeDepth == 0)
            {

                if (e.Node.Value == "Auction")
                {
                    PopulateCategories(e.Node, 0, "Auction");
                }
                else
                {
                    PopulateCategories(e.Node, 0, "Buy Now");

                }

            }

        }

        /// <summary>
        /// Depth-first recursion: loads rows whose CategoryParent equals CatID, adds a node for
        /// each, then recurses with that row's CategoryID. It stops where a category has no child
        /// rows.
        /// </summary>
        public void PopulateCategories(TreeNode node, int CatID, string AuctionType)
        {
            DataSet Categories;
            Categories = new ConnectDB().SQLdataset("Select * from AAPCategories where CategoryParent=" + CatID);

            if (Categories.Tables.Count > 0)
            {
                foreach (DataRow Category in Categories.Tables[0].Rows)
                {
                    AAPCategoriesDB.CategoryDetails Cd = new AAPCategoriesDB().GetCategoryDetails(Category["CategoryID"].ToString());
                    int Count = new AAPCategoriesDB().CountItemsinCategory(Convert.ToInt32(Category["CategoryID"]), AuctionType);

                    // A count of 3 gives "(3)"; a count of 0 leaves the suffix empty.
                    string ItemCount = "";
                    if (Count > 0)
                    {
                        ItemCount = "(" + Count.ToString() + ")";
                    }

                    // The node text is a raw HTML anchor: the category URL with AuctionType
                    // appended, then the trimmed name and the count, so "Books " with 3 items
                    // reads "Books(3)".
                    TreeNode childNode = new TreeNode("<a href='" + new AAPCategoriesDB().NavigateCategoryURL(Category["CategoryID"].ToString()) + "&AuctionType=" + AuctionType + "'>" + Strings.Trim(Cd.CategoryName) + ItemCount + "</a>");

                    // The recursive call below fills these children right away, so they are not
                    // marked for on-demand loading.
                    childNode.PopulateOnDemand = false;
                    childNode.SelectAction = TreeNodeSelectAction.Select;
                    node.ChildNodes.Add(childNode);
                    this.PopulateCategories(childNode, Convert.ToInt32(Category["CategoryID"]), AuctionType);
                }
            }

        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
        }

        private void Page_Init(object sender, EventArgs e)
        {
            InitializeComponent();
        }
    }
}
