/*
 * Per-item mapping to a Revit family and type, with placement options and parameter mappings. A
 * new entry starts unflipped and hand-oriented, with no host face type and an empty mapping list.
 */
namespace RVTFabExchange.Import
{
    public class MappingFamily
    {
        private string family;
        public string FamilyName { set { family = value; } get { return family; } }

        public string FamilyType { get; set; }

        public bool Flip { get; set; }

        public bool HandOriented { get; set; }

        public HostFaceType HostFaceType { get; set; }

        public MappingDimensions ItemDimensionMappings { get; set; }

        public MappingFamily()
        {
            ItemDimensionMappings = new MappingDimensions();
            this.HostFaceType = HostFaceType.None;
            this.Flip = false;
            this.HandOriented = true;
        }

        /// <summary>
        /// Leaves HandOriented unchanged and sets the mapping list to null, so the entry needs a
        /// new MappingDimensions before its mappings are used again.
        /// </summary>
        public void Clear()
        {
            FamilyName = null;
            FamilyType = null;
            Flip = false;
            this.HostFaceType = HostFaceType.None;
            ItemDimensionMappings = null;
        }
    }
}
