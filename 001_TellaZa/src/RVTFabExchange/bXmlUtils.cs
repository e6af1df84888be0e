/*
 * Defines the numeric tag ids for the binary XML export and registers the element or attribute
 * name of each one with a bXMLWrapper. extractItemData creates the wrapper with NO_OF_TAGS as its
 * tag count and calls InitTagArray before adding the root element. After that, every
 * AddChildElement or SetTextAttribute call passes one of these ids cast to int. One id can be an
 * element name in one place and an attribute key in another, as SLX_NAME and SLX_TYPE are in
 * MepExportObj.WriteXml.
 */
using bXMLManaged;

namespace RVTFabExchange
{
    /// <summary>
    /// Values are implicit and sequential from 0, so SLX_DOC is 0 and SLX_CONNECTION is 35. The id
    /// sent to the writer is the member's position, so inserting a member in the middle shifts
    /// every id after it.
    /// </summary>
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
        /// Not a tag. As the last member its value, 36, is the number of real tags, and it is
        /// passed to the bXMLWrapper constructor, so new tags belong above it.
        /// </summary>
        NO_OF_TAGS
    }



    internal static class bXmlUtils
    {
        /// <summary>
        /// InitTagArray registers these strings as the names for SLX_WIDTH and SLX_HEIGHT.
        /// </summary>
        public const string SLX_WidthKey = "width";
        public const string SLX_HeigthKey = "height";


        /// <summary>
        /// Registers one name for each tag from SLX_DOC to SLX_CONNECTION and none for NO_OF_TAGS.
        /// Any id used by the writers needs a line here.
        /// </summary>
        public static void InitTagArray(bXMLWrapper bXML)
        {
            bXML.AddTag((int)XmlTags.SLX_DOC, "doc");
            bXML.AddTag((int)XmlTags.SLX_OBJECTS, "objects");
            bXML.AddTag((int)XmlTags.SLX_OBJECT, "object");
            bXML.AddTag((int)XmlTags.SLX_GEOMETRY, "geometry");
            bXML.AddTag((int)XmlTags.SLX_SHELL, "shell");
            bXML.AddTag((int)XmlTags.SLX_MATRIX, "matrix");
            bXML.AddTag((int)XmlTags.SLX_VERTICES, "vertices");
            bXML.AddTag((int)XmlTags.SLX_INDICES, "indices");
            bXML.AddTag((int)XmlTags.SLX_XYZ, "XYZ");
            bXML.AddTag((int)XmlTags.SLX_TRI, "TRI");
            bXML.AddTag((int)XmlTags.SLX_TYPE, "type");
            bXML.AddTag((int)XmlTags.SLX_GUID, "GUID");
            bXML.AddTag((int)XmlTags.SLX_CONNECTORS, "connectors");
            bXML.AddTag((int)XmlTags.SLX_CONNECTOR, "connector");
            bXML.AddTag((int)XmlTags.SLX_NORM, "norm");
            bXML.AddTag((int)XmlTags.SLX_RIGHT, "right");
            bXML.AddTag((int)XmlTags.SLX_ORIGIN, "origin");
            bXML.AddTag((int)XmlTags.SLX_HEIGHT, SLX_HeigthKey);
            bXML.AddTag((int)XmlTags.SLX_WIDTH, SLX_WidthKey);
            bXML.AddTag((int)XmlTags.SLX_SHAPE, "shape");
            bXML.AddTag((int)XmlTags.SLX_SERVICE, "service");
            bXML.AddTag((int)XmlTags.SLX_NAME, "name");
            bXML.AddTag((int)XmlTags.SLX_EDGES, "edges");
            bXML.AddTag((int)XmlTags.SLX_EDGE, "edge");
            bXML.AddTag((int)XmlTags.SLX_VERTEX, "vertex");
            bXML.AddTag((int)XmlTags.SLX_SERVICES, "services");
            bXML.AddTag((int)XmlTags.SLX_INSULATION, "insulation");
            bXML.AddTag((int)XmlTags.SLX_GAUGE, "gauge");
            bXML.AddTag((int)XmlTags.SLX_SECTION, "section");
            bXML.AddTag((int)XmlTags.SLX_SOURCE, "source");
            bXML.AddTag((int)XmlTags.SLX_PROPERTIES, "properties");
            bXML.AddTag((int)XmlTags.SLX_PROPERTY, "property");
            bXML.AddTag((int)XmlTags.SLX_GROUP, "group");
            bXML.AddTag((int)XmlTags.SLX_PORIGIN, "porigin");
            bXML.AddTag((int)XmlTags.SLX_INDEX, "index");
            bXML.AddTag((int)XmlTags.SLX_CONNECTION, "connection");

        }
    }
}
