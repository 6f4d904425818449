/*
 * Unit tests for the CAML text that Predicate and Query build, the parsing and formatting of
 * column values, the schema check when an item's value is set, several conversion helpers, and the
 * login paths of Site that fail. LoginFailureTests starts a StandIn server for each test. It
 * drives Site either through StandIn.Await or through StandIn.AwaitOnUiThread. AwaitOnUiThread
 * answers each login dialog from the next user name and password pair, and then checks that every
 * pair was used.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using DraraVan.Columns;
using DraraVan.Connectors;
using DraraVan.Utilities;
using Xunit;

namespace DraraVan.Tests
{
    /// <summary>
    /// The rules the jobs rest on: CAML, column values, conversions and the login failure paths.
    /// </summary>
    public class RuleTests
    {
        /// <summary>
        /// Each Comparisons member maps to its own CAML element, and Like comes out as Contains.
        /// </summary>
        [Theory]
        [InlineData(Predicate.Comparisons.Equals, "<Eq><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Eq>")]
        [InlineData(Predicate.Comparisons.NotEquals, "<Neq><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Neq>")]
        [InlineData(Predicate.Comparisons.LessThan, "<Lt><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Lt>")]
        [InlineData(Predicate.Comparisons.LessThanOrEqual, "<Leq><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Leq>")]
        [InlineData(Predicate.Comparisons.GreaterThan, "<Gt><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Gt>")]
        [InlineData(Predicate.Comparisons.GreaterThanOrEqual, "<Geq><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Geq>")]
        [InlineData(Predicate.Comparisons.Like, "<Contains><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></Contains>")]
        [InlineData(Predicate.Comparisons.BeginsWith, "<BeginsWith><FieldRef Name=\"Order\" /><Value Type=\"Integer\">2</Value></BeginsWith>")]
        [InlineData(Predicate.Comparisons.IsNull, "<IsNull><FieldRef Name=\"Order\" /></IsNull>")]
        [InlineData(Predicate.Comparisons.IsNotNull, "<IsNotNull><FieldRef Name=\"Order\" /></IsNotNull>")]
        public void CamlForEachComparison(Predicate.Comparisons comparison, string caml)
        {
            // The Value element's Type attribute comes from the second constructor argument.
            // IsNull and IsNotNull leave out the Value element and keep only the FieldRef.
            Assert.Equal(caml, new Predicate("Order", "Integer", comparison, "2").ToCaml());
        }

        [Fact]
        public void CamlForEachConjunctionAndTheCurrentUser()
        {
            Predicate a = new Predicate("A", "Text", Predicate.Comparisons.Equals, "1"), b = new Predicate("B", "Text", Predicate.Comparisons.Equals, "2"),
                c = new Predicate("C", "Text", Predicate.Comparisons.Equals, "3");
            string A = a.ToCaml(), B = b.ToCaml(), C = c.ToCaml();
            var query = new Query();
            query.AddPredicate(Query.Conjunctions.Begin, a);
            query.AddPredicate(Query.Conjunctions.Or, b);
            query.AddPredicate(Query.Conjunctions.And, c);
            // Each new conjunction wraps everything built so far with the next predicate, so the
            // tree nests to the left. Begin, then Or b, then And c gives And(Or(A, B), C).
            Assert.Equal("<Where><And><Or>" + A + B + "</Or>" + C + "</And></Where>", query.ToInnerCaml());

            query = new Query();
            query.AddPredicate(Query.Conjunctions.Begin, a);
            query.AddPredicate(Query.Conjunctions.And, b);
            // IncludeNullValue replaces B's predicate with Or(B, IsNull B), so items with no value
            // in B also match.
            query.IncludeNullValue("B");
            Assert.Equal("<Where><And>" + A + "<Or>" + B + "<IsNull><FieldRef Name=\"B\" /></IsNull></Or></And></Where>", query.ToInnerCaml());

            // The cCurrentUser value is written as an empty UserID element rather than as text.
            Assert.Equal("<Eq><FieldRef Name=\"AssignedTo\" /><Value Type=\"User\"><UserID /></Value></Eq>",
                new Predicate("AssignedTo", "User", Predicate.Comparisons.Equals, Predicate.cCurrentUser).ToCaml());
            // A BaseName predicate is expected to come out with the field name FileLeafRef.
            Assert.Equal("<Where><Eq><FieldRef Name=\"FileLeafRef\" /><Value Type=\"Text\">a.doc</Value></Eq></Where>",
                new Query(new List<Predicate> { new Predicate("BaseName", "Text", Predicate.Comparisons.Equals, "a.doc") }).ToInnerCaml());
        }

        /// <summary>
        /// Parses a Field definition and returns its root element, which the column constructors
        /// below take as their schema.
        /// </summary>
        private static XmlNode field(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            return doc.DocumentElement;
        }

        [Fact]
        public void ColumnValues()
        {
            var percent = new Number(field("<Field Type='Number' Name='P' Percentage='TRUE' />"));
            // With Percentage set, the value is rounded to two places, so 0.456 gives 0.46.
            Assert.Equal(0.46, percent.GetValue("0.456"));
            Assert.Equal("1", percent.GetFormattedValue(1.3));
            Assert.Equal("0.46", percent.GetServerValue(0.456));
            // A string rather than a double gives an empty server value.
            Assert.Equal("", percent.GetServerValue("0.456"));
            Assert.Equal(12, new Integer("I").GetValue("12"));
            // A decimal string read as an Integer gives 0, not a rounded 12.
            Assert.Equal(0, new Integer("I").GetValue("12.5"));
            // 1200.499 rounded to two places is 1200.50.
            Assert.Equal(1200.5, new Currency("C").GetValue("1200.499"));

            var date = new DateAndTime("D");
            Assert.Equal(new DateTime(2024, 3, 1, 8, 0, 0), date.GetValue("2024-03-01 08:00:00"));
            // Text that is not a date gives DateTime.MinValue instead of an exception.
            Assert.Equal(DateTime.MinValue, date.GetValue("soon"));
            // A UTC time is written in ISO form with a Z suffix.
            Assert.Equal("2024-03-01T08:00:00Z", date.GetServerValue(new DateTime(2024, 3, 1, 8, 0, 0, DateTimeKind.Utc)));

            // The raw value alternates id and name ("1;#Ann Smith;#2;#Bo Berg"). Only the names
            // are kept, joined with "; ".
            Assert.Equal("Ann Smith; Bo Berg", new PersonOrGroup("U").GetFormattedValue("1;#Ann Smith;#2;#Bo Berg"));
            Assert.Equal("Kick-off", new Lookup("L").GetValue("1;#Kick-off"));
            Assert.True(new YesNo("Y").GetValue("TRUE"));
            // Only the part before ", " becomes the Uri, and the description is dropped.
            Assert.Equal(new Uri("http://127.0.0.1/spec"), new HyperlinkOrPicture("H").GetValue("http://127.0.0.1/spec, Spec"));

            var status = new Choice(field("<Field Type='Choice' Name='Status' Required='TRUE'><CHOICES><CHOICE>Open</CHOICE></CHOICES></Field>"));
            Assert.True(status.Pass("Open"));
            Assert.False(status.Pass("Closed"));
            // The column is marked Required, so an empty value fails as well.
            Assert.False(status.Pass(""));
            // Writing the column to XML and rebuilding it through the factory must give back a
            // Choice with the same choices.
            var copy = (Choice)Columns.Factory.CreateColumn(field(status.ToXml()));
            Assert.Equal(new[] { "Open" }, copy.Choices);
            // The test expects 0 against a SingleText of the same name, so CompareTo does not tell
            // these two column types apart.
            Assert.Equal(0, copy.CompareTo(new SingleText("Status")));
        }

        [Fact]
        public void SettingAValueTheSchemaRefusesThrows()
        {
            // Nothing answers on loopback port 1. The site only serves as the list's owner, and no
            // request is made.
            var site = new Site(new ActivityReporter(), new Uri("http://127.0.0.1:1/sites/x"));
            var list = new List(new ActivityReporter(), site, "L", List.ListTypes.Tasks);
            list.Schema.Add("Status", new Choice(field("<Field Type='Choice' Name='Status'><CHOICES><CHOICE>Open</CHOICE></CHOICES></Field>")));
            var item = new Item(new ActivityReporter(), list);

            item.SetAttribute("Status", "Open");
            // "Closed" is not in the list's Choice schema, so SetAttribute throws, while "Open"
            // passes.
            Assert.Throws<Utilities.Exceptions.SchemaException>(() => item.SetAttribute("Status", "Closed"));
        }

        [Fact]
        public void Conversions()
        {
            Assert.True(General.IsEmail("ann@example.com"));
            Assert.False(General.IsEmail("Ann Smith"));
            // The page name is dropped, leaving the containing folder with a trailing slash.
            Assert.Equal(new Uri("http://127.0.0.1/sites/x/"), General.EnsureContainerUri(new Uri("http://127.0.0.1/sites/x/default.aspx")));
            // The comma-separated definition is parsed, SPName comes from its second field, and
            // ToString gives back the same text.
            var fs = new FieldSwitch("Resources,AssignedTo,Assigned To,,1,0;");
            Assert.Equal("AssignedTo", fs.SPName);
            Assert.Equal("Resources,AssignedTo,Assigned To,,1,0;", fs.ToString());
            // A bare number is read as days of 24 hours: 5 × 24 = 120.
            Assert.Equal(120, Duration.ParseDisplayString("5").Hours);
            // One month is 672 hours, which is 28 days of 24.
            Assert.Equal(672, Duration.ParseDisplayString("1M").Hours);
            // "D" is not an accepted unit, so the result is null.
            Assert.Null(Duration.ParseDisplayString("1D"));
            Assert.Equal("2024-03-01T08:00:00Z", new ISODateTime(new DateTime(2024, 3, 1, 8, 0, 0, DateTimeKind.Utc)).ToZuluString());
        }
    }

    /// <summary>
    /// Login paths that fail: no server, a site that answers 401, a wrong password in the login
    /// dialog or given to Login, and the limit on attempts.
    /// </summary>
    public class LoginFailureTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new class instance for each test, so each test gets its own server, and
        /// Dispose stops it.
        /// </summary>
        private readonly StandIn mStandIn = new StandIn();

        public void Dispose()
        {
            mStandIn.Dispose();
        }

        [Fact]
        public void NoServerFailsTheConnectionCheck()
        {
            var site = new Site(new ActivityReporter(), new Uri("http://127.0.0.1:1/sites/x"));

            // The connection to port 1 is refused, and the message must say the server was not
            // found.
            Assert.False(site.TestConnection());
            Assert.StartsWith("The server was not found", site.Message);
        }

        /// <summary>
        /// Answers are user name and password pairs for successive login dialogs, and a null
        /// password cancels. The call returns after TestConnectionCompleted.
        /// </summary>
        private Site testConnection(params string[] answers)
        {
            var site = new Site(new ActivityReporter(), mStandIn.Url("sites/forms"));
            StandIn.AwaitOnUiThread(d => site.TestConnectionCompleted += s => d(), site.TestConnection, answers);
            return site;
        }

        [Fact]
        public void UnauthorizedThenWrongPasswordThenRightOne()
        {
            // The first dialog gets the wrong password and the second gets the right one, so two
            // dialogs must appear.
            var site = testConnection("cy", "wrong", "cy", "secret");

            Assert.True(site.IsAuthorized, site.Message);
            Assert.Equal(BaseConnector.LoginTypes.SharePointForms, site.LoginType);
            // After a successful login, the status kept is still the 401 from the first answer.
            Assert.Equal(System.Net.HttpStatusCode.Unauthorized, site.HttpStatusCode);
        }

        [Fact]
        public void RejectedLoginCompletesUnauthorized()
        {
            // The login type is given up front and Login is called directly, so no dialog appears.
            // A rejected login must still raise TestConnectionCompleted.
            var site = new Site(new ActivityReporter(), BaseConnector.LoginTypes.SharePointForms, mStandIn.Url("sites/forms"));
            StandIn.Await(d => site.TestConnectionCompleted += s => d(), () => site.Login("", "cy", "wrong"));
            Assert.False(site.IsAuthorized);
            Assert.False(site.IsLoggedIn);

            // The same Site object takes a second Login call and succeeds with the right password.
            StandIn.Await(d => site.TestConnectionCompleted += s => d(), () => site.Login("", "cy", "secret"));
            Assert.True(site.IsLoggedIn, site.Message);
        }

        [Fact]
        public void CancelledDialogAndTheAttemptLimit()
        {
            // A null password clicks Cancel in the dialog.
            var site = testConnection("cy", null);
            Assert.False(site.IsAuthorized);
            Assert.Equal("The user cancelled the login operation", site.Message);

            // AwaitOnUiThread checks that all answers were used, so three dialogs are shown. The
            // third wrong password reaches the limit, and no fourth dialog opens.
            site = testConnection("cy", "wrong", "cy", "wrong", "cy", "wrong");
            Assert.False(site.Success);
            Assert.Equal(BaseConnector.ErrorCodes.MaximumLoginAttempts, site.ErrorCode);
        }
    }
}
