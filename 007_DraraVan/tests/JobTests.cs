/*
 * Drives Site, List, Item, TaskData, Amalgam and Query through their public jobs against addresses
 * from a StandIn instance. Each asynchronous step goes through StandIn.Await, which gets one
 * lambda that attaches a done callback to the step's completion event and a second lambda that
 * starts the step, so the assertions that follow check the state that step set. Tests chain steps
 * when a later one needs an earlier result, such as lists before schemas or a read before a write.
 * The last test checks Query's CAML, SQL, keyword packet and XML output without any server call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DraraVan.Columns;
using DraraVan.Connectors;
using DraraVan.Data;
using DraraVan.Utilities;
using Xunit;

namespace DraraVan.Tests
{
    /// <summary>
    /// One test a job of the library, each through the web services against the stand-in.
    /// </summary>
    public class JobTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance of the class for each test, so every test gets its own
        /// StandIn, released in Dispose.
        /// </summary>
        private readonly StandIn mStandIn = new StandIn();

        public void Dispose()
        {
            mStandIn.Dispose();
        }

        [Fact]
        public void ConnectWithWindowsAuthentication()
        {
            var site = mStandIn.Connect("sites/x");

            // The asserts expect a site obtained through Connect to be logged in with Windows
            // authentication.
            Assert.True(site.Success);
            Assert.True(site.IsLoggedIn);
            Assert.Equal(BaseConnector.LoginTypes.WindowsAuthentication, site.LoginType);
        }

        [Fact]
        public void LoginWithFormsKeepsTheCookieForLaterCalls()
        {
            // Forms login is chosen explicitly here, unlike the other tests, which rely on Connect
            // or the two-argument Site constructor.
            var site = new Site(new ActivityReporter(), BaseConnector.LoginTypes.SharePointForms, mStandIn.Url("sites/forms"));
            // Login reports through TestConnectionCompleted, so that is the event awaited; the
            // empty first argument is passed as it stands.
            StandIn.Await(d => site.TestConnectionCompleted += s => d(), () => site.Login("", "cy", "secret"));
            Assert.True(site.IsLoggedIn, site.Message);

            // A second request on the same site must succeed after the login, which is what shows
            // the login carries over to later calls.
            StandIn.Await(d => site.GetListsCompleted += s => d(), site.GetLists);

            Assert.True(site.Success, site.Message);
            Assert.Equal("Tasks", site.Lists.Single().DisplayName);
        }

        [Fact]
        public void SiteInformationSubSitesAndLists()
        {
            var site = mStandIn.Connect("sites/x");

            StandIn.Await(d => site.GetInformationCompleted += s => d(), site.GetInformation);
            StandIn.Await(d => site.GetSubSitesCompleted += s => d(), () => site.GetSubSites(false, 0));
            // One level deep: the subsites start no fetch of their own, and the call still completes.
            StandIn.Await(d => site.GetSubSitesCompleted += s => d(), () => site.GetSubSites(true, 1));
            StandIn.Await(d => site.GetListsCompleted += s => d(), site.GetLists);

            // These two values come from GetInformation; the last two asserts check the results of
            // GetSubSites and GetLists.
            Assert.Equal("Project X", site.DisplayName);
            Assert.Equal("Team site of project X", site.Description);
            Assert.Equal("Design", site.SubSites.Single().DisplayName);
            // Order is checked too: Tasks comes before Announcements.
            Assert.Equal(new[] { List.ListTypes.Tasks, List.ListTypes.Announcements }, site.Lists.Select(l => l.ListType).ToArray());
        }

        [Fact]
        public void MembersAndGroups()
        {
            var site = mStandIn.Connect("sites/x");

            StandIn.Await(d => site.GetMembersCompleted += s => d(), site.GetMembers);
            Assert.Equal(new[] { "Ann Smith", "Bo Berg" }, site.Members.Select(m => m.DisplayName));
            // Index 1 relies on the same order as the names above, where Bo Berg comes second.
            Assert.Equal("bo@example.com", site.Members[1].Email);

            StandIn.Await(d => site.GetGroupsCompleted += s => d(), site.GetGroups);
            Assert.Equal(new[] { "Project X Members", "Project X Owners" }, site.Groups.Select(g => g.DisplayName));

            // The overload taking a list of emails is only checked for success; the members it
            // returns are not asserted.
            StandIn.Await(d => site.GetMembersCompleted += s => d(), () => site.GetMembers(new List<string> { "bo@example.com" }));
            Assert.True(site.Success, site.Message);

            // GetMembersAndGroups raises two events. Signal returns true only for the call that
            // brings the count to zero, so done runs once, after both events, in either order.
            var both = new System.Threading.CountdownEvent(2);
            StandIn.Await(d =>
            {
                site.GetMembersCompleted += s => { if (both.Signal()) d(); };
                site.GetGroupsCompleted += s => { if (both.Signal()) d(); };
            }, site.GetMembersAndGroups);
            // The counts match the separate calls above: two members and two groups.
            Assert.Equal(2, site.Members.Count);
            Assert.Equal(2, site.Groups.Count);
        }

        [Fact]
        public void SchemaAndViews()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");

            // Maps each column key to the class the schema chose for it, so one lookup per field
            // checks the type mapping.
            var types = list.Schema.ToDictionary(c => c.Key, c => c.Value.GetType());
            Assert.Equal(typeof(Integer), types["ID"]);
            Assert.Equal(typeof(SingleText), types["Title"]);
            Assert.Equal(typeof(MultipleText), types["Body"]);
            Assert.Equal(typeof(Choice), types["Status"]);
            Assert.Equal(typeof(Choice), types["Tags"]);
            Assert.Equal(typeof(PersonOrGroup), types["AssignedTo"]);
            // Reviewers and AssignedTo share a class; a later test tells them apart by
            // SupportsMultipleAssignments.
            Assert.Equal(typeof(PersonOrGroup), types["Reviewers"]);
            Assert.Equal(typeof(Number), types["PercentComplete"]);
            Assert.Equal(typeof(Integer), types["Order"]);
            Assert.Equal(typeof(Currency), types["Budget"]);
            Assert.Equal(typeof(DateAndTime), types["DueDate"]);
            Assert.Equal(typeof(Lookup), types["Milestone"]);
            Assert.Equal(typeof(YesNo), types["Flagged"]);
            Assert.Equal(typeof(HyperlinkOrPicture), types["Link"]);
            Assert.Equal(typeof(File), types["FileLeafRef"]);
            Assert.Equal(typeof(Attachments), types["Attachments"]);
            // Summary must be a plain BaseColumn: Assert.Equal on a Type demands the exact class,
            // not a subclass.
            Assert.Equal(typeof(BaseColumn), types["Summary"]);
            // The choices are compared in this exact order.
            Assert.Equal(new[] { "Not Started", "In Progress", "Completed" }, ((Choice)list.Schema["Status"]).Choices);
            Assert.True(((Number)list.Schema["PercentComplete"]).Percentage);
            Assert.Equal("% Complete", list.Schema["PercentComplete"].DisplayName);
            Assert.True(list.FieldSwitches.Single(f => f.SPName == "Status").IsDefaultValue);

            StandIn.Await(d => list.ReadViewsCompleted += s => d(), list.ReadViews);
            Assert.Equal(new[] { "All Tasks", "Active Tasks" }, list.Views.Select(v => v.DisplayName));
            // Assert.Same demands the very same View object, not an equal copy.
            Assert.Same(list.Views[0], list.DefaultView);
        }

        [Fact]
        public void ReadItemsByDefaultViewViewQueryAndId()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");

            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(true));
            // All three tasks are expected, and in this order.
            Assert.Equal(new[] { "Write the plan", "Build the prototype", "Review the prototype" }, list.Items.Select(i => i.DisplayName));
            Assert.Equal("Ann Smith", list.Items[0].ModifiedBy);

            var active = list.Views.Single(v => v.DisplayName == "Active Tasks");
            // Reading through the Active Tasks view leaves items 2 and 3; item IDs are compared as
            // strings.
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(active, false));
            Assert.Equal(new[] { "2", "3" }, list.Items.Select(i => i.ID));

            // This Predicate takes a schema column, while the Query test at the end passes the
            // field name and type as strings.
            var query = new Query(new List<Predicate> { new Predicate(list.Schema["Status"], Predicate.Comparisons.Equals, "In Progress") });
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(query));
            Assert.Equal("Build the prototype", list.Items.Single().DisplayName);
            // Factory.ToClass picks TaskData for an item read from the Tasks list.
            Assert.IsType<TaskData>(DraraVan.Data.Factory.ToClass(list.Items.Single()));

            Item found = null;
            // Handlers run in the order they were attached, so this one stores the item before the
            // next one signals done.
            list.GetItemCompleted += (s, item) => found = item as Item;
            // The first argument is passed empty; the item is looked up by ID 3.
            StandIn.Await(d => list.GetItemCompleted += (s, i) => d(), () => list.GetItem("", "3"));
            Assert.Equal("Review the prototype", found.DisplayName);
        }

        [Fact]
        public void CategoriesPeopleCreateFormAndTextNotContained()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");
            Assert.False(((PersonOrGroup)list.Schema["AssignedTo"]).SupportsMultipleAssignments);
            Assert.True(((PersonOrGroup)list.Schema["Reviewers"]).SupportsMultipleAssignments);
            Assert.Equal(new[] { "Red", "Blue" }, list.Categories);
            // The expected URI is the list's NewForm.aspx address with the folder path
            // percent-encoded as RootFolder and, because the last argument is true, ContentTypeId
            // appended.
            Assert.Equal(mStandIn.Url("sites/x/Lists/Tasks/NewForm.aspx").AbsoluteUri + "?RootFolder=%2Fsites%2Fx%2FLists%2FTasks%2FA&ContentTypeId=0x0120",
                SharePoint.BuildCreateUri(list.CreateUri, "/sites/x/Lists/Tasks/A", true).AbsoluteUri);

            // Two titles contain "prototype" in lower case, yet the upper-case PROTOTYPE excludes
            // both. Three items minus two leaves Write the plan, so the comparison ignores case.
            var query = new Query(new List<Predicate> { new Predicate(list.Schema["Title"], Predicate.Comparisons.DoesNotContain, "PROTOTYPE") });
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(query));
            Assert.Equal("Write the plan", list.Items.Single().DisplayName);

            var news = mStandIn.ConnectList("sites/x", "Announcements");
            // The announcements' categories are read after Read(false), and the order News, Team,
            // Start is asserted.
            StandIn.Await(d => news.ReadCompleted += s => d(), () => news.Read(false));
            Assert.Equal(new[] { "News", "Team", "Start" }, news.Categories);
        }

        [Fact]
        public void ReadItemsWithAnEmailInTheFilter()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");
            // The value is an email while the column holds people; the expected items 1 and 3 show
            // the filter still matches them.
            var query = new Query(new List<Predicate> { new Predicate(list.Schema["AssignedTo"], Predicate.Comparisons.Equals, "ann@example.com") });

            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(query));

            Assert.Equal(new[] { "1", "3" }, list.Items.Select(i => i.ID));
        }

        [Fact]
        public void CreateAndUpdateATaskThroughTaskData()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");
            var item = new Item(new ActivityReporter(), list);
            var task = new TaskData(item) { DisplayName = "Ship it", Status = "In Progress", Priority = "(1) High", PercentComplete = 0.25 };
            // The finish time is given in UTC so the check below can compare it whatever the
            // machine's time zone.
            task.FinishDateTime = new DateTime(2024, 6, 1, 12, 0, 0, DateTimeKind.Utc);

            StandIn.Await(d => item.UpdateItemCompleted += s => d(), () => task.Create(""));
            // The new item receives ID 4, the next after the three existing tasks.
            Assert.Equal("4", item.ID);

            var byId = new Query(new List<Predicate> { new Predicate(list.Schema["ID"], Predicate.Comparisons.Equals, "4") });
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(byId));
            var read = new TaskData(list.Items.Single());
            Assert.Equal("Ship it", read.DisplayName);
            // No assignment was set, so Assignments reads back as an empty string, not null.
            Assert.Equal("", read.Assignments);
            Assert.Equal("In Progress", read.Status);
            Assert.Equal("(1) High", read.Priority);
            Assert.Equal(0.25, read.PercentComplete);
            // ToUniversalTime converts the read value back. DateTime equality compares ticks only,
            // so the expected value's unspecified Kind does not matter.
            Assert.Equal(new DateTime(2024, 6, 1, 12, 0, 0), read.FinishDateTime.ToUniversalTime());

            read.Status = "Completed";
            // read wraps list.Items.Single(), which is list.Items[0], so this event belongs to the
            // item being written.
            StandIn.Await(d => list.Items[0].UpdateItemCompleted += s => d(), read.Write);
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(byId));
            Assert.Equal("Completed", list.Items.Single().GetAttributeValue("Status"));
        }

        [Fact]
        public void SeveralSitesAtOnce()
        {
            var amalgam = new Amalgam();
            var site = new Site(new ActivityReporter(), mStandIn.Url("sites/x"));
            // The second argument of Add is true here, as in
            // FilteredReadCompletesOverASubSiteWithoutThatListType, but not in the two-site test.
            amalgam.Add(site, true);

            StandIn.Await(d => amalgam.TestConnectionsCompleted += s => d(), amalgam.TestConnections);
            // Only one site was added, so one passed connection means that site connected.
            Assert.Single(amalgam.PassedConnections);
            StandIn.Await(d => amalgam.GetSubSitesCompleted += s => d(), () => amalgam.GetSubSites(2));
            StandIn.Await(d => amalgam.GetListsCompleted += s => d(), amalgam.GetLists);
            StandIn.Await(d => amalgam.ReadSchemasCompleted += s => d(), amalgam.ReadSchemas);

            var status = (Choice)amalgam.MergedSchema["Status"];
            // Deferred is not among the Tasks list's own choices checked next, so it comes from
            // another list the amalgam read, while that list's own schema stays unchanged.
            Assert.Equal(new[] { "Not Started", "In Progress", "Completed", "Deferred" }, status.Choices);
            Assert.Equal(new[] { "Not Started", "In Progress", "Completed" }, ((Choice)site.Lists.Find(l => l.DisplayName == "Tasks").Schema["Status"]).Choices);
            // Expires is in the merged schema; the Announcements-filtered test below ties this
            // column to that list type.
            Assert.Contains("Expires", amalgam.MergedSchema.Keys);
            // GetChoiceValues returns this order; compare the two-site test, where the Status
            // values come back alphabetical.
            Assert.Equal(new[] { "(1) High", "(2) Normal", "(3) Low" }, amalgam.GetChoiceValues("Priority"));
        }

        [Fact]
        public void CreateAndWriteItemsAsAList()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");
            var item = new Item(new ActivityReporter(), list);
            item.SetAttribute("Title", "Batch task");
            // Batch creation reports through the list's WriteCompleted, not the item's
            // UpdateItemCompleted as in the TaskData test.
            StandIn.Await(d => list.WriteCompleted += s => d(), () => list.Create(null, new List<Item> { item }, list.FieldSwitches));
            Assert.True(list.Success, list.Message);

            var byTitle = new Query(new List<Predicate> { new Predicate(list.Schema["Title"], Predicate.Comparisons.Equals, "Batch task") });
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(byTitle));
            // An Item built with an existing ID addresses that item, so writing it changes Status
            // instead of creating a second Batch task; the single result of the re-read checks
            // this.
            var change = new Item(new ActivityReporter(), list, list.Items.Single().ID);
            change.SetAttribute("Status", "Completed");
            StandIn.Await(d => list.WriteCompleted += s => d(), () => list.Write(null, new List<Item> { change }, list.FieldSwitches));

            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(byTitle));
            Assert.Equal("Completed", list.Items.Single().GetAttributeValue("Status"));
        }

        [Fact]
        public void OrderedQueryOverAPersonWrittenWithoutItsId()
        {
            var list = mStandIn.ConnectList("sites/x", "Tasks");
            var item = new Item(new ActivityReporter(), list);
            // The person is given by email, with no user ID.
            StandIn.Await(d => item.UpdateItemCompleted += s => d(),
                () => item.Create(null, null, new SortedList<string, object> { { "Title", "Approve the plan" }, { "AssignedTo", "bo@example.com" } }));

            // The filter uses the display name Bo Berg, and the second list orders by Title, so
            // Approve the plan sorts before Build the prototype.
            var query = new Query(new List<Predicate> { new Predicate(list.Schema["AssignedTo"], Predicate.Comparisons.Equals, "Bo Berg") },
                new List<BaseColumn> { list.Schema["Title"] });
            StandIn.Await(d => list.ReadCompleted += s => d(), () => list.Read(query));

            Assert.True(list.Success, list.Message);
            Assert.Equal(new[] { "Approve the plan", "Build the prototype" }, list.Items.Select(i => i.DisplayName));
        }

        /// <summary>
        /// Runs the four amalgam steps in order, each awaited before the next starts, so each step
        /// finds the results of the one before.
        /// </summary>
        private static void readSchemas(Amalgam amalgam)
        {
            StandIn.Await(d => amalgam.TestConnectionsCompleted += s => d(), amalgam.TestConnections);
            StandIn.Await(d => amalgam.GetSubSitesCompleted += s => d(), () => amalgam.GetSubSites(2));
            StandIn.Await(d => amalgam.GetListsCompleted += s => d(), amalgam.GetLists);
            StandIn.Await(d => amalgam.ReadSchemasCompleted += s => d(), amalgam.ReadSchemas);
        }

        [Fact]
        public void TwoSitesOfOneServerFilteredByListType()
        {
            // Filter limits the amalgam to the Tasks lists of both sites.
            var amalgam = new Amalgam { Filter = List.ListTypes.Tasks };
            amalgam.Add(new Site(new ActivityReporter(), mStandIn.Url("sites/x")));
            amalgam.Add(new Site(new ActivityReporter(), mStandIn.Url("sites/x/design")));

            readSchemas(amalgam);

            // The union of both sites' Status choices comes back alphabetical here, with Deferred
            // included.
            Assert.Equal(new[] { "Completed", "Deferred", "In Progress", "Not Started" }, amalgam.GetChoiceValues("Status"));
        }

        [Fact]
        public void FilteredReadCompletesOverASubSiteWithoutThatListType()
        {
            // Passing the dictionary in lets the test read the merged columns directly from it
            // afterwards.
            var schema = new Dictionary<string, BaseColumn>();
            var amalgam = new Amalgam(schema) { Filter = List.ListTypes.Announcements };
            amalgam.Add(new Site(new ActivityReporter(), mStandIn.Url("sites/x")), true);

            readSchemas(amalgam);

            // With the Announcements filter, Expires is merged and Status, found here only outside
            // that list type, is not.
            Assert.Contains("Expires", schema.Keys);
            Assert.DoesNotContain("Status", schema.Keys);
        }

        [Fact]
        public void QueryRendersCamlSearchPacketAndItsOwnXml()
        {
            var query = new Query(new List<Predicate>
            {
                new Predicate("Status", "Choice", Predicate.Comparisons.Equals, "Completed"),
                new Predicate("PercentComplete", "Number", Predicate.Comparisons.GreaterThan, "0.5"),
            });
            query.AddKeywords("plan");
            query.AddContentTypeFilter(Query.ContentTypes.Task);

            // The two predicates are joined in one And inside Where; keywords and the content-type
            // filter do not appear in the CAML.
            Assert.Equal("<Query><Where><And><Eq><FieldRef Name=\"Status\" /><Value Type=\"Choice\">Completed</Value></Eq>" +
                "<Gt><FieldRef Name=\"PercentComplete\" /><Value Type=\"Number\">0.5</Value></Gt></And></Where></Query>", query.ToOuterCaml());

            // NotEquals renders as NOT CONTAINS, with a leading space.
            Assert.Equal(" NOT CONTAINS(Status, 'Completed')", new Predicate("Status", "Choice", Predicate.Comparisons.NotEquals, "Completed").ToSQL());

            string packet = query.ToKeywordSearchString();
            // Keywords come first in the packet's QueryText, followed by the quoted content type.
            Assert.Contains("plan ContentType:\"Task\"</QueryText>", packet);

            var doc = new System.Xml.XmlDocument();
            doc.LoadXml(query.ToXml());
            // Round trip: the XML from ToXml, parsed and passed to the Query constructor, must
            // render to the same XML.
            Assert.Equal(query.ToXml(), new Query(doc.DocumentElement).ToXml());
        }
    }
}
