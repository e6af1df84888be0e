/*
 * Enumerations shared across the exchange code: dimension kinds, host face kinds, a true/false
 * flag, and XmlTags, which lists the element names of the SLX XML format with a trailing count
 * member.
 */
using System.IO;
using System.Xml;

namespace RVTFabExchange
{
   public enum DimType
   {
      Dimension,
      Constant,
      Calculation,
      NoMatch,
   };

   public enum HostFaceType
   {
      None,
      MEPCurve,
      Ceiling,
      Wall,
      WallOrCeiling,
   };

   public enum TrueFalseType
   {
      True,
      False,
   };

   
}

namespace RVTFabExchange
{
   #region Xml File Setting

   enum XmlTags
   {
      SLX_DOC,
      SLX_OBJECTS,
      SLX_OBJECT,
      SLX_GEOMETRY,
      SLX_SHELL,
      SLX_MATRIX,
      SLX_VERTICES,
      SLX_INDICES,
      SLX_XYZ,
      SLX_TRI,
      SLX_TYPE,
      SLX_GUID,
      SLX_CONNECTORS,
      SLX_CONNECTOR,
      SLX_NORM,
      SLX_RIGHT,
      SLX_ORIGIN,
      SLX_HEIGHT,
      SLX_WIDTH,
      SLX_SHAPE,
      SLX_SERVICE,
      SLX_NAME,
      SLX_EDGES,
      SLX_EDGE,
      SLX_VERTEX,
      SLX_SERVICES,
      SLX_INSULATION,
      SLX_GAUGE,
      SLX_SECTION,
      SLX_SOURCE,
      SLX_PROPERTIES,
      SLX_PROPERTY,
      SLX_GROUP,
      SLX_PORIGIN,
      SLX_INDEX,
      SLX_CONNECTION,
      /// <summary>
      /// Placed after the last tag so that its integer value is the number of tags before it, 36
      /// here (SLX_DOC is 0, SLX_CONNECTION is 35).
      /// </summary>
      NO_OF_TAGS
   }

   #endregion
}
