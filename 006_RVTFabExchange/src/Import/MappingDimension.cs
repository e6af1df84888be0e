/*
 * Maps one Revit parameter to an item dimension name, a formula or a fixed value, chosen by
 * DimTypeItem.
 */
using System;

namespace RVTFabExchange.Import
{
    public class MappingDimension : IEquatable<MappingDimension>, IComparable<MappingDimension>
    {
        public static Comparison<MappingDimension> ItemNameComparison = delegate(MappingDimension p1, MappingDimension p2)
        { return (p1.ImpDimName.CompareTo(p2.ImpDimName)); };
        public static Comparison<MappingDimension> RevitNameComparison = delegate(MappingDimension p1, MappingDimension p2)
        { return (p1.RevitDimName.CompareTo(p2.RevitDimName)); };

        public string ImpDimName { get; set; }
        public string Formula { get; set; }
        public string RevitDimName { get; set; }
        public DimType DimTypeItem { get; set; }
        public double ConstValue { get; set; }
        public bool NeedsToBeUpdatedInDataGridView { get; set; }
        /// <summary>
        /// The Revit name comes first and the item dimension name second. A new mapping starts as a
        /// plain dimension with no formula, and its constant is NaN.
        /// </summary>
        public MappingDimension(string RevitDimName, string ItemDimName)
        {
            this.ImpDimName = ItemDimName;
            this.Formula = null;
            this.RevitDimName = RevitDimName;
            this.DimTypeItem = DimType.Dimension;
            this.ConstValue = Double.NaN;
            this.NeedsToBeUpdatedInDataGridView = false;
        }
        public bool EqualsImpDimName(string value)
        {
            return this.ImpDimName.Equals(value, StringComparison.OrdinalIgnoreCase);
        }
        public int CompareTo(MappingDimension other)
        {
            if (this.RevitDimName != null && other.RevitDimName != null)
            {
                return this.RevitDimName.CompareTo(other.RevitDimName);
            }
            return 0;
        }
        /// <summary>
        /// Equality ignores case on the Revit name, while CompareTo orders by the same name with
        /// culture-aware, case-sensitive comparison, so two names equal here can still sort apart.
        /// </summary>
        public bool Equals(MappingDimension other)
        {
            return other.RevitDimName.Equals(this.RevitDimName, StringComparison.OrdinalIgnoreCase);
        }
    }
}
