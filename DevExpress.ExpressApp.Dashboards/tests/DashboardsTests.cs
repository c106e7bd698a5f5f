/*
 * Tests the dashboards module against an in-memory database. Start builds an application from the
 * system module, the Windows Forms dashboards module and a module that exports Sale, then stores
 * two sales and a dashboard titled "Sales". Each test calls Start and drives one part of the
 * module through that data: the two fill services (which objects and members they return),
 * AddDashboardData when the title already exists, dashboard navigation items, and the
 * GetEnumCaption criteria function.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Linq;
using DevExpress.DashboardCommon;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Dashboards;
using DevExpress.ExpressApp.Dashboards.Win;
using DevExpress.ExpressApp.DC;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Base;
using DevExpress.Persistent.BaseImpl;
using DevExpress.Xpo;
using Xunit;

namespace Dashboards.Tests {
    /// <summary>
    /// Credit has a display name and CashSale has none, so the GetEnumCaption test sees both an
    /// attribute caption and a caption made from the member name.
    /// </summary>
    public enum SaleKind { CashSale, [XafDisplayName("On Credit")] Credit }
    public class Sale : BaseObject {
        string memo, note; decimal total, cost; SaleKind kind;
        public Sale(Session session) : base(session) { }
        public string Memo { get => memo; set => SetPropertyValue(nameof(Memo), ref memo, value); }
        public decimal Total { get => total; set => SetPropertyValue(nameof(Total), ref total, value); }
        public SaleKind Kind { get => kind; set => SetPropertyValue(nameof(Kind), ref kind, value); }
        /// <summary>
        /// Note is hidden from the UI with nothing that brings it back, so the collection fill test
        /// expects it to be non-browsable.
        /// </summary>
        [Browsable(false)] public string Note { get => note; set => SetPropertyValue(nameof(Note), ref note, value); }
        /// <summary>
        /// Cost is just as hidden, but VisibleInDashboards makes the collection fill report it as
        /// browsable.
        /// </summary>
        [Browsable(false), VisibleInDashboards] public decimal Cost { get => cost; set => SetPropertyValue(nameof(Cost), ref cost, value); }
    }

    public class DashboardsTests {
        class TestApplication : XafApplication { }

        /// <summary>An application with the dashboards modules and Sale, a small and a big credit sale, and the dashboard "Sales".</summary>
        static XafApplication Start() {
            // Each call gets a fresh, uniquely named in-memory database, so sales and dashboards
            // from one test never reach another.
            var app = new TestApplication { ConnectionString = ":memory:" + Guid.NewGuid(), DatabaseUpdateMode = DatabaseUpdateMode.UpdateDatabaseAlways };
            var own = new ModuleBase(); own.AdditionalExportedTypes.Add(typeof(Sale));
            app.Modules.AddRange(new[] { new SystemModule(), new DashboardsWindowsFormsModule(), own });
            app.Setup(); app.CheckCompatibility();
            // This static is overwritten on every Start, so it always names the application made
            // most recently.
            DashboardsModule.DataProvider.ContextApplication = app;
            var os = app.CreateObjectSpace(typeof(Sale));
            // The small sale keeps its defaults, Total 0 and Kind CashSale (the enum's first
            // member), so the criterion "Total > 10" drops it.
            os.CreateObject<Sale>().Memo = "small";
            var big = os.CreateObject<Sale>(); big.Memo = "big"; big.Total = 50; big.Kind = SaleKind.Credit;
            // This is the dashboard that the later tests find by the title "Sales".
            DashboardsModule.AddDashboardData<DashboardData>(os, "Sales", "<Dashboard />");
            os.CommitChanges();
            return app;
        }

        [Fact]
        public void CollectionFillGivesTheFilteredObjectsWithTheMembersDashboardsShow() {
            Start();
            var data = new DashboardCollectionDataSourceFillService().GetData(new DashboardObjectDataSource { DataSource = typeof(Sale) },
                new ObjectDataSourceFillParameters { FilterExpression = CriteriaOperator.Parse("Total > 10") });
            // Only the big sale passes the filter, because 50 > 10 and 0 is not.
            Assert.Equal(new[] { "big" }, ((IEnumerable)data).Cast<Sale>().Select(s => s.Memo));
            var properties = ((ITypedList)data).GetItemProperties(null);
            Assert.True(properties["Memo"].IsBrowsable);
            Assert.False(properties["Note"].IsBrowsable);
            Assert.True(properties["Cost"].IsBrowsable);
            // Oid is the key that BaseObject supplies, and the fill reports it as browsable too.
            Assert.True(properties["Oid"].IsBrowsable);
        }

        [Fact]
        public void ViewFillGivesTheRequestedFieldsOfTheFilteredObjects() {
            Start();
            var view = (DataView)new DashboardViewDataSourceFillService().GetData(new DashboardObjectDataSource { DataSource = typeof(Sale) },
                new ObjectDataSourceFillParameters { FilterExpression = CriteriaOperator.Parse("Total > 10"), DataFields = new[] { "Memo", "Cost" } });
            // The table holds only the requested fields, and in the requested order.
            Assert.Equal(new[] { "Memo", "Cost" }, view.Table.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal("big", Assert.Single(view.Cast<DataRowView>())["Memo"]);
        }

        [Fact]
        public void AddDashboardDataReturnsTheDashboardOfThatTitle() {
            var app = Start();
            // The title "Sales" already exists, so the stored dashboard comes back and the new
            // content is not applied, as the count of 1 below confirms.
            var again = DashboardsModule.AddDashboardData<DashboardData>(app.CreateObjectSpace(typeof(DashboardData)), "Sales", "<Dashboard><Title Text=\"Other\" /></Dashboard>");
            Assert.Equal("<Dashboard />", again.Content);
            Assert.False(again.SynchronizeTitle);
            Assert.Equal(1, app.CreateObjectSpace(typeof(DashboardData)).GetObjectsCount(typeof(DashboardData), null));
        }

        [Fact]
        public void NavigationItemOpensTheDashboardOfItsTitleAndAnUnknownTitleIsHidden() {
            var app = Start();
            var items = ((ModelNode)app.Model.NavigationItems).Child("Items").Child("Reports", "Item").Child("Items");
            new ModelDashboardNavigationItem("Known", items) { DashboardTitle = "Sales" };
            new ModelDashboardNavigationItem("Unknown", items) { DashboardTitle = "Purchases" };
            var navigation = app.CreateWindow(TemplateContext.ApplicationWindow, null, true).GetController<ShowNavigationItemController>().ShowNavigationItemAction.Items;
            // No dashboard has the title "Purchases", so this item is deactivated under the
            // not-found key, which is why it is not visible.
            Assert.False(navigation.Find("Unknown").Active[DashboardNavigationController.DashboardNotFoundKey]);
            Assert.False(navigation.Find("Unknown").IsVisible);
            // The Data of the known item is a shortcut, and processing it opens the dashboard
            // detail view on the "Sales" record.
            var view = (DetailView)app.ProcessShortcut((ViewShortcut)navigation.Find("Known").Data);
            Assert.Equal(DashboardsModule.DashboardDetailViewName, view.Id);
            Assert.Equal("Sales", ((IDashboardData)view.CurrentObject).Title);
        }

        [Fact]
        public void GetEnumCaptionGivesTheEnumValuesCaption() {
            var app = Start();
            // The criterion compares the caption, not the stored value, so only the big sale
            // matches "On Credit".
            var credit = app.CreateObjectSpace(typeof(Sale)).GetObjects<Sale>(CriteriaOperator.Parse("GetEnumCaption([Kind]) = 'On Credit'"));
            Assert.Equal("big", Assert.Single(credit).Memo);
            Assert.Equal("Cash Sale", new GetEnumCaptionOperator().Evaluate(SaleKind.CashSale));
            // A null operand gives an empty string rather than null.
            Assert.Equal("", new GetEnumCaptionOperator().Evaluate((object)null));
        }
    }
}
