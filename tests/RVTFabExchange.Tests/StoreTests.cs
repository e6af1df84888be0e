using System.IO;
using System.Linq;
using Autodesk.Revit.UI;
using StandInHost;
using Xunit;

// The add-in keeps its ribbon buttons and element sets in statics, and the dialogs are found among all open
// windows: the tests of this assembly run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RVTFabExchange.Tests
{
    /// <summary>Store, Display and Clear of the two element sets, pressed on the ribbon as a user would.</summary>
    [Collection("Session")]
    public class StoreTests
    {
        static string[] Enabled(Session s) =>
            s.UIApplication.GetRibbonPanels()[0].GetItems().Where(i => i.Enabled).Select(i => i.Name).ToArray();

        static int[] Selection(Session s) =>
            s.UIApplication.ActiveUIDocument.Selection.GetElementIds().Select(id => id.IntegerValue).OrderBy(i => i).ToArray();

        static int[] Ids(Session s, params string[] labels) => labels.Select(l => s.Find(l).Id.IntegerValue).OrderBy(i => i).ToArray();

        [Theory]
        [InlineData("Store Design Line Elements", "Display Design Selection", "Clear Design Selection")]
        [InlineData("Store Graphics Elements", "Display Graphics Selection", "Clear Graphics Selection")]
        public void StoreDisplayAndClearASet(string store, string display, string clear)
        {
            var s = Repo.Start(Path.Combine(Repo.Samples, "sample.model"), new StringWriter());
            s.Select(new[] { "d1", "ahu" });
            Assert.Equal(Result.Succeeded, s.Press(store));
            Assert.Equal(new[] { store, display, clear, "Out" }, Enabled(s).Intersect(new[] { store, display, clear, "Out" }));

            // Display selects the stored elements again, whatever was selected.
            s.Select(new[] { "p1" });
            Assert.Equal(Result.Succeeded, s.Press(display));
            Assert.Equal(Ids(s, "d1", "ahu"), Selection(s));

            // Storing again replaces the set.
            s.Select(new[] { "p1" });
            s.Press(store);
            s.Select(new[] { "d1" });
            s.Press(display);
            Assert.Equal(Ids(s, "p1"), Selection(s));

            Assert.Equal(Result.Succeeded, s.Press(clear));
            Assert.DoesNotContain(display, Enabled(s));
            Assert.DoesNotContain("Out", Enabled(s));
            Assert.Equal(Result.Cancelled, s.Press(display));
            s.Shutdown();
        }

        [Fact]
        public void EmptySetsSwitchTheirButtonsOffAndOutFollowsBothSets()
        {
            var s = Repo.Start(Path.Combine(Repo.Samples, "sample.model"), new StringWriter());
            s.Select(new[] { "d1" });
            s.Press("Store Design Line Elements");
            s.Press("Store Graphics Elements");

            // Storing an empty selection empties that set only; Out stays on for the other one.
            s.Select(new string[0]);
            s.Press("Store Graphics Elements");
            Assert.True(RVTFabExchange.Application.GraphicsElements.IsEmpty);
            Assert.Equal(new[] { "Store Design Line Elements", "Display Design Selection", "Clear Design Selection", "Store Graphics Elements", "SelectCoords", "Out" }, Enabled(s));

            s.Press("Clear Design Selection");
            Assert.Equal(new[] { "Store Design Line Elements", "Store Graphics Elements", "SelectCoords" }, Enabled(s));
            s.Shutdown();
        }
    }
}
