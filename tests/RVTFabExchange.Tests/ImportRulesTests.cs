/*
 * Checks the import rules on their own. A map file is written and read back through
 * MappingFamilyDictionary. Formulas go through ExpressionCalculator and the culture-independent
 * MathParser. Nearly equal points collapse under XyzComparer, services map to system type ids in
 * MappingServiceSystem and its form, and a LineSegment is evaluated. Internal types are reached by
 * name through reflection on the add-in assembly.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using RVTFabExchange.Import;
using Xunit;

namespace RVTFabExchange.Tests
{
    public class ImportRulesTests
    {
        /// <summary>
        /// ConstValue stays NaN unless a constant is given, and Formula stays null unless a formula
        /// is given.
        /// </summary>
        static MappingDimension Dim(string revit, string imp, DimType type, double constant = double.NaN, string formula = null) =>
            new MappingDimension(revit, imp) { DimTypeItem = type, ConstValue = constant, Formula = formula };

        [Fact]
        public void A_map_file_reads_back_each_family_its_placement_and_each_kind_of_dimension_mapping()
        {
            var written = new MappingFamilyDictionary();
            MappingFamily terminal = written.MappingFamily("Air Terminal_Standard");
            terminal.FamilyName = "Air Terminal";
            terminal.FamilyType = "Standard";
            terminal.HostFaceType = HostFaceType.Wall;
            terminal.Flip = true;
            terminal.HandOriented = false;
            terminal.ItemDimensionMappings.Add(Dim("Neck Diameter", "Neck Diameter", DimType.Dimension));
            terminal.ItemDimensionMappings.Add(Dim("Fan Power", "7.5", DimType.Constant, 7.5));
            terminal.ItemDimensionMappings.Add(Dim("Width", "Width*2", DimType.Calculation, formula: "Width*2"));
            written.DimensionMappings("Round Duct", "Round Duct", "MEPCurveType").Add(Dim("Diameter", "Diameter", DimType.Dimension));
            // This entry has no FamilyName, so it is not written.
            written.MappingFamily("Unmapped");
            string path = Path.Combine(Repo.TempDir(), "rules.MAP");
            written.WriteXml(path);

            var read = new MappingFamilyDictionary();
            // Kept is not in the file, yet it survives ReadXml.
            read.MappingFamily("Kept").FamilyName = "Kept";
            read.ReadXml(path);

            // an entry with no family is not written; entries not in the file are kept
            Assert.Equal(new[] { "Air Terminal_Standard", "Kept", "Round Duct" }, read.Keys.OrderBy(k => k));
            MappingFamily t = read["Air Terminal_Standard"];
            Assert.Equal(new object[] { "Air Terminal", "Standard", HostFaceType.Wall, true, false }, new object[] { t.FamilyName, t.FamilyType, t.HostFaceType, t.Flip, t.HandOriented });
            // Each string is name, kind and target, then the constant or the formula. A
            // Dimension's null formula joins as empty, which leaves the trailing space. The
            // constant's ToString follows the current culture.
            Assert.Equal(new[] { "Neck Diameter Dimension Neck Diameter ", "Fan Power Constant 7.5 7.5", "Width Calculation Width*2 Width*2" },
                t.ItemDimensionMappings.Select(d => string.Join(" ", d.RevitDimName, d.DimTypeItem, d.ImpDimName, d.DimTypeItem == DimType.Constant ? d.ConstValue.ToString() : d.Formula)));
            // DimensionMappings fills in the family name and type it is given.
            Assert.Equal(new[] { "Round Duct", "MEPCurveType", "Diameter" }, new[] { read["Round Duct"].FamilyName, read["Round Duct"].FamilyType, read["Round Duct"].ItemDimensionMappings.Single().ImpDimName });
        }

        [Fact]
        public void A_calculation_is_compiled_as_CSharp_arithmetic_and_other_text_is_refused()
        {
            // Math.Sqrt(16) * 1.5 + 1 = 4 * 1.5 + 1 = 7.
            Assert.Equal(7.0, ExpressionCalculator.Calculate("Math.Sqrt(16) * 1.5 + 1"));
            // C# integer rules apply
            Assert.Equal(0.0, ExpressionCalculator.Calculate("1/2"));
            // A bare name such as Width is refused, and so is a member that Math lacks.
            Assert.Contains("Invalid formula near: Width", Assert.ThrowsAny<Exception>(() => ExpressionCalculator.Calculate("2*Width")).Message);
            Assert.Contains("Invalid formula member: Foo", Assert.ThrowsAny<Exception>(() => ExpressionCalculator.Calculate("Math.Foo(1)")).Message);

            // the left-to-right parser reads a formula's number alike where the culture has a decimal comma
            CultureInfo culture = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                // Width is bound to 2, so Width*1.5 must give 3 even under de-DE. The culture is
                // restored in finally.
                object parser = Activator.CreateInstance(typeof(ImpItem).Assembly.GetType("RVTFabExchange.Import.MathParser"), "Width*1.5", new List<ImpDimension> { new ImpDimension("Width", 2) });
                parser.GetType().GetMethod("Evaluate").Invoke(parser, null);
                Assert.Equal(3.0, parser.GetType().GetProperty("Result").GetValue(parser));
            }
            finally
            {
                CultureInfo.CurrentCulture = culture;
            }
        }

        [Fact]
        public void Points_equal_within_tolerance_across_a_thousandth_boundary_are_one_key()
        {
            var comparer = (IEqualityComparer<XYZ>)Activator.CreateInstance(typeof(ImpItem).Assembly.GetType("RVTFabExchange.Import.XyzComparer"));
            // The coordinates differ by 1e-10 but fall on either side of 1 and -1, and they must
            // still hash to one key.
            var points = new HashSet<XYZ>(comparer) { new XYZ(0.9999999999, 2, -1.0000000001), new XYZ(1, 2, -1) };
            Assert.Single(points);
        }

        [Fact]
        public void An_unmapped_service_gives_the_invalid_system_type_id_and_a_blank_choice_stores_no_mapping()
        {
            var s = Repo.Start(Path.Combine(Repo.Samples, "sample.model"), new StringWriter());
            var services = new MappingServiceSystem();
            ImportCmd.ImpServiceSystem = services;
            services.lstFabServiceNames.AddRange(new[] { "Supply Air", "Return Air" });
            // Type id 7, named SA, is mapped to Supply Air. An element given Supply Air gets id 7,
            // and Return Air, which has no mapping, gets InvalidElementId.
            services.lstRevitSystemTypes.Add(new KeyValuePair<int, string>(7, "SA"));
            services.applyMappingToList(new KeyValuePair<int, string>(7, "Supply Air"));
            Element[] elements = new FilteredElementCollector(s.Document).WhereElementIsNotElementType().ToElements().Take(2).ToArray();
            services.addElementToFinalMapping(elements[0], "Supply Air");
            services.addElementToFinalMapping(elements[1], "Return Air");
            Assert.Equal(new[] { new ElementId(7), ElementId.InvalidElementId }, services.lstElementToSystem.Select(kvp => kvp.Value));

            // the user clears the one mapping shown by picking the blank entry, which the cell holds as its key -1
            Action<Form> pickBlank = f => { var grid = Answers.Find<DataGridView>(f, "gvMappings"); if (grid != null) grid.Rows[0].Cells[1].Value = -1; };
            using (var form = new frmSystemMapping())
                Answers.Run(() => form.ShowDialog(), pickBlank, "Apply Mappings", "Yes");
            Assert.Empty(services.lstSystemMappings);
            s.Shutdown();
        }

        [Fact]
        public void A_segment_evaluated_at_a_parameter_gives_the_point_that_far_along_it_from_its_start()
        {
            // The segment runs from (1, 2, 3) to (1, 6, 3), which is 4 long. A parameter of 3
            // gives (1, 5, 3), so the parameter is a distance from the start, not a fraction of
            // the length.
            Type type = typeof(ImportCmd).Assembly.GetType("RVTFabExchange.LineSegment");
            object segment = Activator.CreateInstance(type, new Autodesk.Revit.DB.XYZ(1, 2, 3), new Autodesk.Revit.DB.XYZ(1, 6, 3));
            var at = (Autodesk.Revit.DB.XYZ)type.GetMethod("ParamEval").Invoke(segment, new object[] { 3.0 });
            Assert.True(at.IsAlmostEqualTo(new Autodesk.Revit.DB.XYZ(1, 5, 3)), at.ToString());
        }
    }
}
