using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TelmeTro.Commands;
using TelmeTro.SiteConnections;
using DraraVan.Connectors;

namespace TelmeTro.UI_Components {
	/// <summary>
	/// This class wraps a treeview control and provides additional functionality
	/// to facilitate the selecting of Sharepoint Sites in treeview format.  Only
	/// Sharepoint sites are supported.  Wss and WebDAV sites are not supported in
	/// this interface.
	/// </summary>
	public partial class SPSiteBrowser : UserControl, IDisposable {
		/// <summary>
		/// Handler for the SiteSelected event.
		/// </summary>
		/// <param name="Sender"></param>
		/// <param name="selectedSite">Site that was selected.</param>
		public delegate void SiteSelectedHandler(object Sender, Site selectedSite);

		/// <summary>
		/// This event is fired any time a new site is selected in the treeview.
		/// </summary>
		public event SiteSelectedHandler SiteSelected;

		/// <summary>
		/// Handler for the SelectionsChangedEvent
		/// </summary>
		/// <param name="Sender"></param>
		public delegate void SiteSelectionsCangedHandler(object Sender);

		/// <summary>
		/// This event is fired any time a sharepoint site is either selected or deselectec in the
		/// treeview.
		/// </summary>
		public event SiteSelectionsCangedHandler SelectionsChanged;

		/// <summary>
		/// Handler for the Includesubsitesevent
		/// </summary>
		/// <param name="Sender"></param>
		/// <param name="newValue"></param>
		public delegate void IncludeSubsitesChangedHandler(object Sender, bool newValue);

		/// <summary>
		/// This event is fired any time the IncludeSubsites of the control is changed.
		/// </summary>
		public event IncludeSubsitesChangedHandler IncludeSubsitesChanged;


		/// <summary>
		/// Builds the site objects and raises NewSite and SubsitesRetrieved; this control only
		/// turns those events into tree nodes.
		/// </summary>
		private SPSiteTree _siteTree;
		private bool _includeSubsites = false;
		/// <summary>
		/// Set while this control changes check states itself, so AfterCheck and BeforeCheck can
		/// tell its own changes from the user's clicks.
		/// </summary>
		private bool _ignoreCheck = false;
		/// <summary>
		/// Each url is removed the first time a site with that url is added, so a default applies
		/// once and does not re-check the site after the user clears it.
		/// </summary>
		private List<string> _defaultURLSelections = new List<string>();
		/// <summary>
		/// Kept in step by AfterCheck. It holds Site objects, so Contains here relies on how Site
		/// compares for equality.
		/// </summary>
		private List<Site> _selectedSites = new List<Site>();
		/// <summary>
		/// Name used as the node key for the "retrieving subsites" child, so the code can find or
		/// remove it by key.
		/// </summary>
		private const string PlaceHolderNodeKey = "PlaceHolder";

		#region Constructors
		/// <summary>
		/// Default Constructor
		/// </summary>
		public SPSiteBrowser(){
			InitializeComponent();
			// The tooltips show the connection status text that addNewSiteNode sets on connection
			// nodes.
			treeSites.ShowNodeToolTips = true;

			_siteTree = new SPSiteTree();
			// Handlers are wired before any Load call so that no NewSite event is raised with
			// nobody listening.
			_siteTree.NewSite += new SPSiteTree.NewSiteHandler(_siteTree_NewSite);
			_siteTree.SubsitesRetrieved += new SPSiteTree.SubsiteRetrievalCompletedHandler(_siteTree_SubsitesRetrieved);
		}
		#endregion

		#region Public Members
		/// <summary>
		/// Restricts the treeview of sites to be single or multi select.
		/// </summary>
		public bool MultiSelect {
			// Multi-select is the same thing as showing checkboxes, so there is no separate flag
			// to keep in step.
			get { return treeSites.CheckBoxes; }
			set { treeSites.CheckBoxes = value; }
		}

		/// <summary>
		/// When true any selected sites in the treeview will have their sub sites automatically selected also.
		/// </summary>
		public bool IncludeSubsites {
			get { return _includeSubsites; }
			set { 
				_includeSubsites = value;
				// Only turning the flag on changes the tree. Turning it off leaves any subsites
				// that are already checked as they are.
				applyIncludeSubsites(_includeSubsites);
			}
		}
		/// <summary>
		/// This is a collection of urls to be preselected.  Any found in the treeview
		/// will be checked (selected) when encountered.
		/// </summary>
		public List<string> DefaultURLSelections {
			get { return _defaultURLSelections; }
			set { _defaultURLSelections = value; }
		}
		/// <summary>
		/// Returns the single selected site.  This is only relevant when the MultiSelect property is
		/// set to false.  Otherwise use the Sites method.
		/// </summary>
		[System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Site SelectedSite {
			// Returns null when nothing is selected or when the selected node has no Site tag,
			// such as the placeholder.
			get { return getSiteFromNode(treeSites.SelectedNode); }
		}

		/// <summary>
		/// This returns the collection of sites that are in a selected state in the treeview. This
		/// is only relevent when MultiSelect is true.  Otherwise use the SelectedSite property.
		/// </summary>
		[System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public List<Site> SelectedSites {
			get { return _selectedSites; }
			set {
				_selectedSites = value;
			}
		}
 
		#endregion

		#region SiteTree_Events
		/// <summary>
		/// EventHandler for when a new site is added to the tree.
		/// </summary>
		/// <param name="Sender"></param>
		/// <param name="displayName">Display name for the new site.</param>
		/// <param name="aNewSite"></param>
		/// <param name="parentSite"></param>
		/// <param name="isSiteConnection">Flag for if the site is a connection site.</param>
		private void _siteTree_NewSite(object Sender, Site aNewSite, Site parentSite, string displayName, bool isSiteConnection) {
			TreeNodeCollection destinationNodes = null;
			// Worked out once before the loop so that every copy of the new site gets the same
			// check state and a default url is used up only once.
			bool isChecked = shouldSelectSite(aNewSite, parentSite);
			//Find the node that represents the site we're going to populate and add 
			//this new site to it.  If we can't find the node then add it at the root.
			List<TreeNode> parentNodes = findSiteNodes(parentSite);
			// The same parent site can show up in several places in the tree, so the child is
			// added under each one. If no parent node is found, including when parentSite is null,
			// the site goes at the root.
			if (parentNodes != null && parentNodes.Count > 0) {
				//add the new site node to each parentSite node.........
				foreach (TreeNode parentNode in parentNodes) {
					addNewSiteNode(parentNode.Nodes, aNewSite, displayName, isSiteConnection, isChecked);
				}
			} else {
				destinationNodes = treeSites.Nodes;
				addNewSiteNode(destinationNodes, aNewSite, displayName, isSiteConnection, isChecked);
			}
		}
		/// <summary>
		/// Event handler for when a parent site has completed retrieval of its subsites.
		/// </summary>
		/// <param name="Sender"></param>
		/// <param name="aParentSite"></param>
		/// <param name="result"></param>
		private void _siteTree_SubsitesRetrieved(object Sender, Site aParentSite, CommandResult result) {
			//find the node
			List<TreeNode> parentNodes = findSiteNodes(aParentSite);
			//Remove the "Retrieving Subsites node from the parent
			if (parentNodes != null && parentNodes.Count > 0) {
				foreach (TreeNode parentNode in parentNodes) {
					//Set the retrieved/unretrieved state of the node depending on the error condition
					if (result == CommandResult.Successful) {
						// Success just removes the placeholder. Nodes for the subsites have
						// already come in through NewSite.
						markNodeAsRetrieved(parentNode);
					} else {
						// On failure the children are cleared and the placeholder is put back, so
						// the node can be expanded again and the fetch tried once more.
						markNodeAsUnRetrieved(parentNode); //put this site node in a state where we'll try to retrieve it again.
						parentNode.Collapse();
					}
				}
			}
		}
		#endregion

		#region TreeView_Events

		/// <summary>
		/// Every time a parent node is expanded request that the subsites below it be populated.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void treeSites_AfterExpand(object sender, TreeViewEventArgs e) {
			// Subsites are asked for on every expand. A node with no subsites shows no children
			// afterwards, because its placeholder is removed on success.
			populateSubSites(e.Node);
		}

		private void treeSites_BeforeExpand(object sender, TreeViewCancelEventArgs e) {
		}
		
		/// <summary>
		/// Whenever a node is checked/unchecked do some selection fixups depending on the state of the
		/// control.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void treeSites_AfterCheck(object sender, TreeViewEventArgs e) {
			bool controlIgnoreChecks = false;
			// The placeholder has no site, so checking it must not touch the selection list.
			if (!IsPlaceHolderNode(e.Node)){
				//flag yourself to ignore the recursion on check event 
				if (!_ignoreCheck) {
					// Only the outer call owns the flag. Nested AfterCheck events raised by the
					// code below see it set and leave releasing it to the outer call.
					_ignoreCheck = true;
					controlIgnoreChecks = true;
				}
				try {
					// Checking a node with IncludeSubsites on checks every loaded descendant.
					// Unchecking does not cascade.
					if (_includeSubsites && e.Node.Checked) {
						//check all my children to
						applyCheckStateToAllNodes(e.Node.Nodes, true, true);
					}
					Site aSite = getSiteFromNode(e.Node);
					//Save this selection in the list
					if (e.Node.Checked) {
						//add this site to the list of selected sites
						if (!_selectedSites.Contains(aSite)) {
							_selectedSites.Add(aSite);
						}
					} else {
						//remove this node from the selected sites...
						if (_selectedSites.Contains(aSite))
							_selectedSites.Remove(aSite);
					}
					//any place else in the tree this site exists, set it to the same state
					List<TreeNode> nodes = findSiteNodes(aSite);
					//Matches everything but the placeholder nodes.
					foreach (TreeNode aNode in nodes) {
						if (aNode.Checked != e.Node.Checked) {
							// Setting Checked raises AfterCheck again for each duplicate node.
							// That nested call sees _ignoreCheck set and does not fire the event.
							aNode.Checked = e.Node.Checked;
						}
					}
				} finally {
					//Release the hold i'm flagging myself to use.
					if (controlIgnoreChecks) {
						_ignoreCheck = false;
					}
				}
				// SelectionsChanged is raised only by the outer call, so one user click gives one
				// event.
				if (!_ignoreCheck) {
					fireSiteSelectionChanged();
				}
			}
		}

		/// <summary>
		/// When we get loaded up for checking/unchecking, if in the includesubsites state report out
		/// that the changing of checking/unchecking a subsite changes the state of the flag, we don't
		/// automatically change this settting.  The user always has control.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void treeSites_BeforeCheck(object sender, TreeViewCancelEventArgs e) {
			// A user unchecking a child whose parent is checked breaks the include-subsites rule.
			// The control only reports this through the event and leaves _includeSubsites as it
			// is.
			if (!_ignoreCheck && _includeSubsites && e.Node.Parent != null && e.Node.Parent.Checked) {
				//If its a subsite that was checked and i own it, change the state of include subsites because
				//I'm not going to honor the setting any more.
				if (e.Node.Checked) {
					fireIncludeSubsitesChanged(false);
				}
			}
		}
		#endregion

		#region Public_Methods
		/// <summary>
		/// Method simply simplifies loading the the app treeview without the user
		/// having to pass the site connection collection in themselves.
		/// </summary>
		public void LoadSiteConnections() {
			LoadSiteConnections(AppSiteConnections.Connections);
		}

		/// <summary>
		/// Populate the root of the treeview with a bunch of pre-configured site
		/// connections that the user can chose from.
		/// </summary>
		/// <param name="siteConnections"></param>
		public void LoadSiteConnections(SPSiteConnections siteConnections) {
			_siteTree.LoadSiteConnections(siteConnections); 
		}
		/// <summary>
		/// This is to add a single new connection to the site treeview, instead
		/// of expecting the user to do the clear and insert all routine.
		/// </summary>
		/// <param name="aSiteConnection"></param>
		public void AddSiteConnection(SPSiteConnection aSiteConnection) {
			_siteTree.AddSiteConnection(aSiteConnection);
		}
		/// <summary>
		/// Clean up 
		/// </summary>
		public new void Dispose() {
			_siteTree.Dispose();
		}
		#endregion

		/// <summary>
		/// This method adds a new node to the specified node Collection and initializes it with 
		/// a placeholding node for any future sub sites.
		/// </summary>
		/// <param name="destinationNodes"></param>
		/// <param name="newSite"></param>
		/// <param name="displayName"></param>
		/// <param name="isSiteConnection"></param>
		/// <param name="isChecked"></param>
		private void addNewSiteNode(TreeNodeCollection destinationNodes, Site newSite, string displayName, bool isSiteConnection, bool isChecked) {
			//Add the new site node to the tree
			TreeNode newSiteNode = destinationNodes.Add(displayName);
			if (newSiteNode != null) {
				newSiteNode.Tag = newSite;
				//If its a site connection grab the tooltip for the site connections items to put on the node.
				if (isSiteConnection) {
					// The tooltip is looked up in the app-wide connections, not in the collection
					// passed to LoadSiteConnections.
					SPSiteConnection aConnection = AppSiteConnections.Connections.GetSiteConnection(newSite);
					if (aConnection != null) {
						newSiteNode.ToolTipText = aConnection.GetStatusDisplay(true);
					}
				}
				// Setting Checked raises AfterCheck, which adds the site to _selectedSites when
				// isChecked is true.
				newSiteNode.Checked = isChecked;
				//Add "retrieving subsites.." node to default to nothing retrieved on creation.
				addPlaceHolderNode(newSiteNode);
			}
		}

		/// <summary>
		/// Used hide the complexity of the treenode object, doesn't really make
		/// any sense to have one null site for connections, so we store an empty
		/// one.
		/// </summary>
		/// <param name="aNode"></param>
		/// <param name="aSite"></param>
		private void storeSiteWithNode(TreeNode aNode, Site aSite) {
			aNode.Tag = aSite;
		}
		/// <summary>
		/// Encapsulation of consumption of the treenode tag as a site object.
		/// </summary>
		/// <param name="aNode"></param>
		/// <returns></returns>
		private Site getSiteFromNode(TreeNode aNode) {
			if (aNode != null && aNode.Tag is Site) {
				return aNode.Tag as Site;
			} else {
                return null;
			}
		}
		/// <summary>
		/// This method abstracts away the complexity of the treeview object from anyone who would
		/// care to try to load a site connection at the root of the treeview.
		/// </summary>
		/// <param name="aSiteConnection"></param>
		private void addRootSiteConnection(SPSiteConnection aSiteConnection) {
			TreeNode siteConnectionNode = treeSites.Nodes.Add(aSiteConnection.DisplayName);
			siteConnectionNode.Tag = null;
			siteConnectionNode.ToolTipText = aSiteConnection.GetStatusDisplay(true);
		}
		/// <summary>
		/// Simple method for marking a node as retrieved so we don't have to continue and keep putting the 
		/// gather data place holder down.
		/// </summary>
		/// <param name="aNode"></param>
		private void markNodeAsRetrieved(TreeNode aNode) {
			removePlaceHolderNode(aNode);
		}
		/// <summary>
		/// Simple method for marking a node as unretrieved, clearing its children and putting the 
		/// gather data place holder back down.
		/// </summary>
		/// <param name="aNode"></param>
		private void markNodeAsUnRetrieved(TreeNode aNode) {
			// Drops any partly added subsite nodes before the placeholder is put back.
			aNode.Nodes.Clear();
			addPlaceHolderNode(aNode);
		}

		/// <summary>
		/// For a particular tree node extract the url to the site it represents.
		/// </summary>
		/// <param name="treeNode"></param>
		/// <returns></returns>
		private string getNodeSiteURL(TreeNode treeNode) {
			string siteURL = "";
			Site aSite = getSiteFromNode(treeNode);
			// A node with no Site gives "", so it only matches a search for "".
			if (aSite != null) { siteURL = SPUtils.GetSiteUriString(aSite); }
			return siteURL;
		}

		/// <summary>
		/// Return the "key" we use when storing sites in the treeview.  The nodes contain loaded
		/// site objects, searches for sites are determined on this key.
		/// </summary>
		/// <param name="aSite"></param>
		/// <returns></returns>
		private string getSiteNodeKey(Site aSite) {
			return SPUtils.GetSiteUriString(aSite);
		}

		/// <summary>
		/// Search through the entire treeview for a node with a specific key.
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		private TreeNode getNodeByKey(string key) {
			// Find searches node Name keys, and only the placeholder is given a key here.
			TreeNode[] nodes = this.treeSites.Nodes.Find(key, true);
			if (nodes == null || nodes.Length == 0) { return null; } //no node found
			return nodes[0];
		}

		/// <summary>
		/// Get a list of nodes in the treeview that match the site specified.  
		/// </summary>
		/// <param name="aSite"></param>
		/// <returns>This method can return zero or more matching TreeNodes</returns>
		private List<TreeNode> findSiteNodes(Site aSite) {
			// Returns null instead of an empty list, so callers check for null before Count.
			if (aSite == null) { return null; }
			return findSiteNodes(SPUtils.GetSiteUriString(aSite));
		}
		/// <summary>
		/// This method allows you to find through a string url to find more than one instance of a site.
		/// </summary>
		/// <param name="siteURL"></param>
		/// <returns></returns>
        private List<TreeNode> findSiteNodes(string siteURL)
        {
            List<TreeNode> foundNodes = new List<System.Windows.Forms.TreeNode>();
            // A full walk of the tree on every lookup, so lookups cost time in proportion to the
            // number of loaded nodes.
            findNodes(treeSites.Nodes, new NodeMatchingTestCallback(DoesSiteUrlMatch), siteURL, ref foundNodes);
            return foundNodes;
        }
        /// <summary>
        /// Method will populate a list of nodes that are selected in the treeview.
        /// </summary>
        /// <returns></returns>
        private List<TreeNode> getCheckedNodes()
        {
			List<TreeNode> foundNodes = new List<System.Windows.Forms.TreeNode>();
				findNodes(treeSites.Nodes, new NodeMatchingTestCallback(IsNodeChecked), "", ref foundNodes);
            return foundNodes;

        }
        /// <summary>
        /// Delegate for a callback method that tests nodes.
        /// </summary>
        /// <param name="nodeToTest"></param>
        /// <param name="testValue"></param>
        /// <returns></returns>
        public delegate bool NodeMatchingTestCallback(TreeNode nodeToTest, string testValue);


		/// <summary>
		/// This method allows you to accept any of a number of callback methods for testing nodes
		/// in the system.  Searching for selections, siteUrls, etc lend them selves to the abstraction
		/// of the node matcher's used in this method.  
		/// </summary>
		/// <param name="nodesToSearch"></param>
		/// <param name="testCallback"></param>
		/// <param name="testValue"></param>
		/// <param name="foundNodes"></param>
		private void findNodes(TreeNodeCollection nodesToSearch, NodeMatchingTestCallback testCallback, string testValue, ref List<TreeNode> foundNodes) {
            foreach (TreeNode childNode in nodesToSearch)
            {
                if (testCallback(childNode, testValue))
                {
                    foundNodes.Add(childNode);
                }
                if (childNode.Nodes != null && childNode.Nodes.Count > 0)
                {
                    findNodes(childNode.Nodes, testCallback, testValue, ref foundNodes);
                }
			}
		}

		/// <summary>
		/// Whenever a subsite parent node is populated but doesn't have any subsites... really?.. then
		/// the user has to have some way to see that they can expand the node even if its empty of subsites.
		/// That's what this does, it puts a fake node under the parent unless one is already there.
		/// </summary>
		/// <param name="parentNode"></param>
		private void addPlaceHolderNode(TreeNode parentNode) {
            // Guard so that calling this again never adds a second placeholder.
            if (parentNode.Nodes[PlaceHolderNodeKey] == null)
            {
				parentNode.Nodes.Add(PlaceHolderNodeKey, Res.ActivityText_RetrievingSubsites);
            }
		}

		/// <summary>
		/// This method removes the place holder node from any other node passed.  This is used
		/// by external methods to clean up after something happens elsewhere in the system too.
		/// </summary>
		/// <param name="parentNode"></param>
		private void removePlaceHolderNode(TreeNode parentNode) {
            if (parentNode.Nodes[PlaceHolderNodeKey] != null)
            {
				parentNode.Nodes.RemoveByKey(PlaceHolderNodeKey);
            }
		}
		/// <summary>
		/// FIrst step in the process of retrieving a new population of sites for a given
		/// treeview node.
		/// </summary>
		/// <param name="parentNode"></param>
		private void populateSubSites(TreeNode parentNode) {
			try {
				if (parentNode != null) {
					string siteURL = getNodeSiteURL(parentNode);
					// A false return means no fetch was started, so the node is collapsed again.
					if (!_siteTree.GetSubSites(siteURL)) {
						parentNode.Collapse();
					}
				}
			} catch(Exception ex) {
				Logging.LogException(ex, Res.ErrMsg_RetrievingSubsites);
				UIMessaging.ShowErrorMsg(Res.ErrMsg_RetrievingSubsites);
				// parentNode is not null here, since it is only used after the null check in the
				// try block.
				parentNode.Collapse();
			}
		}

		#region Event_Firing

		/// <summary>
		/// Any time a treeview node is selected, grab the site it represents and 
		/// send it to the SiteSelected subscribers.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void treeSites_AfterSelect(object sender, TreeViewEventArgs e) {
			fireSiteSelected(getSiteFromNode(e.Node));
		}
		/// <summary>
		/// This method fires the site selection event for whatever that consumer of this
		/// control finds interesting of the SPSite interface.
		/// </summary>
		/// <param name="spSite"></param>
		private void fireSiteSelected(Site spSite) {
			if (SiteSelected != null) {
				SiteSelected(this, spSite);
			}
		}
		/// <summary>
		/// This method announces to the world that a selection in the treeview has changed
		/// something.. spiffy!
		/// </summary>
		private void fireSiteSelectionChanged() {
			if (SelectionsChanged != null) {
				SelectionsChanged(this);
			}
		}
		/// <summary>
		/// This event is fired from the control when the user is going to uncheck the includesubsites 
		/// flag.  Why do this rather than have the caller do it? because we can only check a site
		/// for unchecking the control during the user interaction.
		/// </summary>
		/// <param name="value"></param>
		private void fireIncludeSubsitesChanged(bool value) {
			if (IncludeSubsitesChanged != null) {
				IncludeSubsitesChanged(this, value);
			}
		}
		#endregion

		/// <summary>
		/// Builds the list of sites represented by the checked nodes in the treeview.
		/// </summary>
		private List<Site> getSelectedSites() {
			List<Site> returnSites = new List<Site>();
			List<TreeNode> checkedNodes = getCheckedNodes();
			Site node;
			foreach (TreeNode aNode in checkedNodes) {
				node = getSiteFromNode(aNode);
				returnSites.Add(node);
			}
			return returnSites;
		}

		#region Search_Match_Methods
		/// <summary>
		/// Matcher for checked nodes in the treeview control.
		/// </summary>
		/// <param name="aNode"></param>
		/// <param name="data"></param>
		/// <returns></returns>
		private bool IsNodeChecked(TreeNode aNode, string data) {
			if (!IsPlaceHolderNode(aNode)) {
				//just look at nodes that are checked
				if (aNode.Checked) { return true; }
			}
			return false;
		}

		/// <summary>
		/// Determines whether the node we are evaluating is a placeholding node on the way to more
		/// data being loaded on this side of the tracks.
		/// </summary>
		/// <param name="aNode"></param>
		/// <returns></returns>
		private bool IsPlaceHolderNode(TreeNode aNode) {
			// Placeholders are found by their display text, so a real site whose display name
			// matches this text would be treated as a placeholder.
			return aNode.Text.Equals(Res.ActivityText_RetrievingSubsites);
		}

		/// <summary>
		/// Tests a particular node for the site url match of the expected siteUrl passed in.
		/// </summary>
		/// <param name="aNode"></param>
		/// <param name="siteUrl"></param>
		/// <returns></returns>
		private bool DoesSiteUrlMatch(TreeNode aNode, string siteUrl) {
            if (IsPlaceHolderNode(aNode))
            {
				//Easy out
				return false;
			}
			string nodeUrl = getNodeSiteURL(aNode);
			// Exact, case-sensitive comparison of the two url strings.
			return siteUrl.Equals(nodeUrl);
		}
		#endregion

		#region Recursive methods
		/// <summary>
		/// This method checks all the descendants of every checked node when subsites are included.
		/// </summary>
		/// <param name="includeSubsites"></param>
		private void applyIncludeSubsites(bool includeSubsites) {
			if (includeSubsites) {
				//set this to a local var so we only unlock if we were the one
				//to lock this.. although technically we could end up stepping
				//on someone else... which is why we wrap all this in a nice try/finally
				bool controlIgnoreChecks = false;
				// The flag is set only if it was clear, and cleared only by whoever set it, so a
				// call made from inside AfterCheck does not release the outer call's hold.
				if (!_ignoreCheck) {
					_ignoreCheck = true;
					controlIgnoreChecks = true;
				}
				try {
					List<TreeNode> checkedNodes = getCheckedNodes();
					foreach (TreeNode selectedNode in checkedNodes) {
						// Setting Checked to true again on a node that is already checked still
						// raises AfterCheck.
						selectedNode.Checked = true;
						//Yeah this could all be done by traversing the entire tree too
						applyCheckStateToAllNodes(selectedNode.Nodes, true, true);
					}
				} finally {
					//Release me if i'm your owner.
					if (controlIgnoreChecks) {
						_ignoreCheck = false;
					}
				}
			}
		}
		/// <summary>
		/// This recursive method is used for going through and setting all the designated 
		/// nodes to the specific check state passed.  The recurse flag can be used for
		/// controlling the action on all the nodes passed or all the nodes passed plus
		/// their descendants too.
		/// </summary>
		/// <param name="nodes"></param>
		/// <param name="state"></param>
		/// <param name="recurse"></param>
		private void applyCheckStateToAllNodes(TreeNodeCollection nodes, bool state, bool recurse) {
			try {
				foreach (TreeNode aNode in nodes) {
					aNode.Checked = state;
					if (recurse) {
						applyCheckStateToAllNodes(aNode.Nodes, state, recurse);
					}
				}
			} catch (Exception ex) {
				// An exception is logged and the rest of the collection is skipped, so some nodes
				// may be left in the state they had before.
				Logging.LogException(ex, "error applying checkstate to nodes.");
			}
		}
		#endregion

		#region Default Selections methods
		/// <summary>
		/// Decides whether a newly added site starts out checked: it is checked when its url is
		/// among the DefaultURLSelections, when it is already a selected site, or when subsites
		/// are included and its parent site is selected.
		/// </summary>
		/// <param name="aSite"></param>
		/// <param name="parentSite"></param>
		/// <returns></returns>
		private bool shouldSelectSite(Site aSite, Site parentSite) {
			bool returnValue = false;
			string siteURL = SPUtils.GetSiteUriString(aSite);
			// Urls are compared in upper case, so entries in DefaultURLSelections must already be
			// upper case to match.
			if (_defaultURLSelections.Contains(siteURL.ToUpper())) {
				returnValue = true;
				_defaultURLSelections.Remove(siteURL.ToUpper());//remove this one so the next time we encounter we can set this sucka back to unchecked.
            } else if (_selectedSites.Contains(aSite)) {
				returnValue = true;
			} else if (_includeSubsites && parentSite != null && _selectedSites.Contains(parentSite)) {// if this site is a subsite and they are selecting the parent site.
				returnValue = true;
			}
			return returnValue;
        }
        #endregion
    }
}
