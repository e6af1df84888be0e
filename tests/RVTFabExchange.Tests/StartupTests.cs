/*
 * Starts the add-in on a new UI application and checks the ribbon it builds: one panel, its button
 * names in order, and the split button's two items. Each push button must name an IExternalCommand
 * class in the add-in assembly, point at that assembly's file and carry an image; only the store
 * buttons and the split button start enabled.
 */
using System;
using System.Linq;
using Autodesk.Revit.UI;
using Xunit;

namespace RVTFabExchange.Tests
{
    public class StartupTests
    {
        [Fact]
        public void OnStartupBuildsThePanelWithButtonsBoundToTheCommands()
        {
            var ui = new UIApplication(new Autodesk.Revit.ApplicationServices.Application());
            var app = new UIControlledApplication(ui);

            // The panel is checked only after OnStartup reports success.
            Assert.Equal(Result.Succeeded, new RVTFabExchange.Application().OnStartup(app));

            RibbonPanel panel = Assert.Single(app.GetRibbonPanels());
            Assert.Equal("RME to FAB", panel.Name);
            var items = panel.GetItems();
            Assert.Equal(new[] { "Store Design Line Elements", "Display Design Selection", "Clear Design Selection",
                "Store Graphics Elements", "Display Graphics Selection", "Clear Graphics Selection", "SelectCoords", "Out" },
                items.Select(i => i.Name));

            var split = (SplitButton)items.Single(i => i.Name == "SelectCoords");
            var buttons = items.OfType<PushButton>().Concat(split.GetItems()).ToList();
            // The panel has 8 items, one of them the split button: 7 push buttons plus the split's
            // 2 gives 9.
            Assert.Equal(9, buttons.Count);
            foreach (PushButton button in buttons)
            {
                // Each button names a command class of the add-in assembly and shows its embedded image.
                Type command = typeof(RVTFabExchange.Application).Assembly.GetType(button.ClassName);
                Assert.True(command != null && typeof(IExternalCommand).IsAssignableFrom(command), button.ClassName);
                Assert.Equal(typeof(RVTFabExchange.Application).Assembly.Location, button.AssemblyName);
                // Either the small or the large image is enough.
                Assert.NotNull(button.Image ?? button.LargeImage);
            }
            Assert.Equal(new[] { "ProjectOrign", "SharedCoords" }, split.GetItems().Select(b => b.Name));
            // Out is the last item and is bound to the export command.
            Assert.Equal("RVTFabExchange.ExportCmd", ((PushButton)items.Last()).ClassName);

            // Nothing is stored yet: export, display and clear start disabled; the store buttons do not.
            Assert.Equal(new[] { "Store Design Line Elements", "Store Graphics Elements", "SelectCoords" },
                items.Where(i => i.Enabled).Select(i => i.Name));
        }
    }
}
