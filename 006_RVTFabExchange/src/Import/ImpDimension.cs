/*
 * A named numeric dimension of an imported item, with orderings by name or by value and a
 * case-insensitive name match.
 */
using System;

namespace RVTFabExchange.Import
{
    public class ImpDimension : IComparable<ImpDimension>
    {
        /// <summary>
        /// Ready-made comparisons for List.Sort; ValueComparison uses double.CompareTo, which
        /// places NaN before all numbers.
        /// </summary>
        public static Comparison<ImpDimension> NameComparison = delegate(ImpDimension p1, ImpDimension p2)
        { return (p1.Name.CompareTo(p2.Name)); };
        public static Comparison<ImpDimension> ValueComparison = delegate(ImpDimension p1, ImpDimension p2)
        { return (p1.Value.CompareTo(p2.Value)); };

        public const string NotApplicable = "n/a";

        public string Name { get; set; }
        public double Value { get; set; }
        
        public ImpDimension(string Name, double Value)
        {
            this.Name = Name;
            this.Value = Value;
        }
        public override string ToString()
        {
            return Name;
        }
        public bool Equals(string value)
        {
            return value == null ? false : this.Name.Equals(value, StringComparison.OrdinalIgnoreCase);
        }
        /// <summary>
        /// Names compare with the culture-sensitive string.CompareTo; if either name is null the
        /// two count as equal.
        /// </summary>
        public int CompareTo(ImpDimension other)
        {
            if(this.Name != null && other.Name != null)
            {
                return this.Name.CompareTo(other.Name);
            }
            else
            {
                return 0;
            }
        }
    }
}
