// Stand-in types for the host and plug-in-core structs that Module1 uses and no file holds: layouts from its comments and code, the rest opaque.
using System.Runtime.InteropServices;

namespace Acad { internal enum ErrorStatus { eOk, eNotApplicable, eInvalidInput, eKeyNotFound, eWasErased, eFileAccessErr } }
namespace AcDb
{
    /// <summary>
    /// Only two modes exist here, numbered 0 and 1. ObjectARX also has kNotOpen (-1) and kForNotify
    /// (2).
    /// </summary>
    internal enum OpenMode { kForRead, kForWrite }
    /// <summary>
    /// This enum has a single member. ObjectARX has one value for each drawing format as well as
    /// kDHL_CURRENT.
    /// </summary>
    internal enum AcDbDwgVersion { kDHL_CURRENT }
    /// <summary>
    /// OsnapMask, Planarity and Intersect have no members here. ObjectARX defines the object-snap
    /// modes, the planarity kinds and the intersection extend options.
    /// </summary>
    internal enum OsnapMask { }
    internal enum Planarity { }
    internal enum Intersect { }
}
namespace c { internal struct gh { } }
// The renamed two-letter types of the plug-in core (opaque: a leading pointer, a count and a state word).
namespace d
{
    internal unsafe struct ck { public void* Data; public int Count; public int State; }
    internal unsafe struct cl { public void* Data; public int Count; public int State; }
    internal unsafe struct cn { public void* Data; public int Count; public int State; }
    internal unsafe struct cx { public void* Data; public int Count; public int State; }
    internal unsafe struct da { public void* Data; public int Count; public int State; }
    internal unsafe struct dp { public void* Data; public int Count; public int State; }
    internal unsafe struct md { public void* Data; public int Count; public int State; }
    internal unsafe struct mh { public void* Data; public int Count; public int State; }
    internal unsafe struct nm { public void* Data; public int Count; public int State; }
    internal unsafe struct nn { public void* Data; public int Count; public int State; }
    internal unsafe struct no { public void* Data; public int Count; public int State; }
    internal unsafe struct oi { public void* Data; public int Count; public int State; }
    internal unsafe struct oj { public void* Data; public int Count; public int State; }
    internal unsafe struct pl { public void* Data; public int Count; public int State; }
    internal unsafe struct pm { public void* Data; public int Count; public int State; }
    internal unsafe struct pv { public void* Data; public int Count; public int State; }
    internal unsafe struct py { public void* Data; public int Count; public int State; }
    internal unsafe struct pz { public void* Data; public int Count; public int State; }
    internal unsafe struct ql { public void* Data; public int Count; public int State; }
}

// Values whose layout the comments and code give.
internal struct MapReal { public double Value; }
internal struct AcDbObjectId { public long Word; }
internal struct AcDbHardPointerId { public long Word; }
internal struct AcDbHandle { public ulong Word; }
internal unsafe struct AcDbStub { public AcDbObject* Object; }
/// <summary>
/// This holds the same three doubles as the ObjectARX point but has none of its arithmetic or
/// methods; the vector below is the same.
/// </summary>
internal struct AcGePoint3d { public double X, Y, Z; }
internal struct AcGeVector3d { public double X, Y, Z; }
internal struct AcGePoint2d { public double X, Y; }
internal struct Point3D { public double X, Y, Z; }
internal struct Rect3D { public Point3D Low, High; }
internal struct UniqueId { public long Value; }
internal struct CommandEvt { public int Id; }
internal enum ConnectorType { }
[StructLayout(LayoutKind.Sequential, Size = 560)] internal unsafe struct ItemTextInfo { public void* Data; public int Count; public int State; }
[StructLayout(LayoutKind.Sequential, Size = 112)] internal unsafe struct Face3D { public void* Data; public int Count; public int State; }
internal static class NativeBuffers
{
    internal unsafe struct InputBuffer { public fixed char Text[80]; }
    internal unsafe struct HandleBuffer { public fixed char Text[20]; }
}
/// <summary>
/// Only kGeometry is defined. ObjectARX's DrawableType also names light, background and other
/// drawable kinds.
/// </summary>
internal unsafe struct AcGiDrawable { public void* Data; public int Count; public int State; internal enum DrawableType { kGeometry } }

// Database objects share one header: their id, how they are open (0 closed, 1 read, 2 write), erased, and updates seen.
internal struct AcDbObject { public AcDbObjectId Id; public int Open; public int Erased; public int Updates; }
/// <summary>
/// This holds only the object header. An ObjectARX entity also carries layer, colour, line type and
/// other display properties, plus its virtual geometry members.
/// </summary>
internal struct AcDbEntity { public AcDbObject Object; }
internal unsafe struct AcDbSymbolTableRecord { public AcDbObject Object; public char* Name; }
internal unsafe struct MapsContainer { public AcDbObject Object; public UniqueId Uid; public ItemStruct* Item; public MapReal OffWidth, OffDepth; public int Filled; }
internal unsafe struct MapDesignObj { public AcDbObject Object; public UniqueId Uid; public DesignObj* Design; }

// The plug-in core's design model.
internal struct DesignObj { public int Invalid; public int Points; public int Nodes; }
internal struct ConnDef { public int Type; public int Metal; }
internal struct ItemStruct { public UniqueId Uid; public int Type; public int First, Second, Third, Straight; public int StartIndex, EndIndex; public MapReal NomWidth, NomDepth; public ConnDef End0, End1; }
internal unsafe struct FabricationJob { public ItemStruct** Items; public int Count; }
internal unsafe struct DesignInterface { public FabricationJob* Job; public int Changing; public int Changed; }
internal unsafe struct CadDesignInterface { public DesignInterface Base; public MapDesignObj** Objects; public int Count; public int Locked; public int IdDepth; public int LabelDepth; }
internal unsafe struct BaseFiller { public void* Data; public int Active; }
internal unsafe struct Filler { public BaseFiller Base; public int Value; public int Service; public int Picked; }
internal unsafe struct DocData { public FabricationJob* Job; public int Flag; }
internal unsafe struct AsdkDataManager { public DocData* Current; public int Status; }
internal unsafe struct CadductService { public void* Data; public int Archive; }
internal struct MapDatabase { public int Custom; }

// Opaque objects: a leading pointer (an owned buffer, an open object or a handle), a count and a state word.
internal unsafe struct AFX_MSGMAP { public void* Data; public int Count; public int State; }
internal unsafe struct AcApDocManagerReactor { public void* Data; public int Count; public int State; }
internal unsafe struct AcApDocument { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbBlockTable { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbBlockTableRecord { public void* Data; public int Count; public int State; }
/// <summary>
/// Host code keeps the text style table in Data and writes Count when saving. An ObjectARX database
/// holds all the symbol tables, the dictionaries and the header variables.
/// </summary>
internal unsafe struct AcDbDatabase { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbDictionaryIterator { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbDoubleClickEdit { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbDwgFiler { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbDxfFiler { public void* Data; public int Count; public int State; }
/// <summary>
/// This is opaque here. ObjectARX extents hold a minimum point and a maximum point.
/// </summary>
internal unsafe struct AcDbExtents { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbGripData { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbLayerTableRecord { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbLayout { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbSymbolTable { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbSymbolTableIterator { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbTextStyleTable { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbTextStyleTableIterator { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbTextStyleTableRecord { public void* Data; public int Count; public int State; }
internal unsafe struct AcDbViewportTable { public void* Data; public int Count; public int State; }
internal unsafe struct AcEdInputPointFilter { public void* Data; public int Count; public int State; }
internal unsafe struct AcEdInputPointMonitor { public void* Data; public int Count; public int State; }
internal unsafe struct AcEdUIContext { public void* Data; public int Count; public int State; }
internal unsafe struct AcEditorReactor { public void* Data; public int Count; public int State; }
internal unsafe struct AcGeCircArc3d { public void* Data; public int Count; public int State; }
internal unsafe struct AcGeEntity3d { public void* Data; public int Count; public int State; }
internal unsafe struct AcGeLine3d { public void* Data; public int Count; public int State; }
internal unsafe struct AcGeLineSeg3d { public void* Data; public int Count; public int State; }
/// <summary>
/// This is opaque here. The ObjectARX matrix holds a 4 by 4 grid of doubles.
/// </summary>
internal unsafe struct AcGeMatrix3d { public void* Data; public int Count; public int State; }
internal unsafe struct AcGePlane { public void* Data; public int Count; public int State; }
internal unsafe struct AcGiCommonDraw { public void* Data; public int Count; public int State; }
internal unsafe struct AcGiDrawableTraits { public void* Data; public int Count; public int State; }
internal unsafe struct AcGiTextStyle { public void* Data; public int Count; public int State; }
internal unsafe struct AcGiViewportDraw { public void* Data; public int Count; public int State; }
internal unsafe struct AcGiWorldDraw { public void* Data; public int Count; public int State; }
internal unsafe struct AcGsKernelDescriptor { public void* Data; public int Count; public int State; }
internal unsafe struct AcRxEventReactor { public void* Data; public int Count; public int State; }
internal unsafe struct AcRxObject { public void* Data; public int Count; public int State; }
internal unsafe struct AcRxService { public void* Data; public int Count; public int State; }
internal unsafe struct AcUniqueString { public void* Data; public int Count; public int State; }
internal unsafe struct AliasTexts { public void* Data; public int Count; public int State; }
internal unsafe struct AnnotAlignType { public void* Data; public int Count; public int State; }
internal unsafe struct AnnotMod { public void* Data; public int Count; public int State; }
internal unsafe struct Annotation { public void* Data; public int Count; public int State; }
internal unsafe struct AnnotationViewType { public void* Data; public int Count; public int State; }
internal unsafe struct AppEntry { public void* Data; public int Count; public int State; }
internal unsafe struct AppFrame { public void* Data; public int Count; public int State; }
internal unsafe struct ArchiveHandle { public void* Data; public int Count; public int State; }
internal unsafe struct AttacherObj { public void* Data; public int Count; public int State; }
internal unsafe struct BendFillObject { public void* Data; public int Count; public int State; }
internal unsafe struct CAcExtensionModule { public void* Data; public int Count; public int State; }
internal unsafe struct CAdUiDockControlBar { public void* Data; public int Count; public int State; }
internal unsafe struct CAdUiPathname { public void* Data; public int Count; public int State; }
internal unsafe struct CArchive { public void* Data; public int Count; public int State; }
internal unsafe struct CCmdTarget { public void* Data; public int Count; public int State; }
internal unsafe struct CDataExchange { public void* Data; public int Count; public int State; }
internal unsafe struct CDumpContext { public void* Data; public int Count; public int State; }
/// <summary>
/// In MFC, a CObject is a class whose layout starts with its virtual table pointer. This
/// three-field shape has no such pointer.
/// </summary>
internal unsafe struct CObject { public void* Data; public int Count; public int State; }
/// <summary>
/// MFC's runtime class record holds the class name, the object size, the schema number and the
/// creation and base-class links. Here it is opaque.
/// </summary>
internal unsafe struct CRuntimeClass { public void* Data; public int Count; public int State; }
/// <summary>
/// MFC's CWnd holds the window handle in m_hWnd. This shape has no such field, and kza only checks
/// a handle value for zero.
/// </summary>
internal unsafe struct CWnd { public void* Data; public int Count; public int State; }
internal unsafe struct CadAirturns { public void* Data; public int Count; public int State; }
internal unsafe struct CadMSLInterface { public void* Data; public int Count; public int State; }
internal unsafe struct ChannelState { public void* Data; public int Count; public int State; }
internal unsafe struct CharBuffer { public void* Data; public int Count; public int State; }
internal unsafe struct ConnBase { public void* Data; public int Count; public int State; }
internal unsafe struct ConnDetail { public void* Data; public int Count; public int State; }
internal unsafe struct ContainerEndPoint { public void* Data; public int Count; public int State; }
internal unsafe struct ContextGroupObj { public void* Data; public int Count; public int State; }
internal unsafe struct ControlToolBar { public void* Data; public int Count; public int State; }
internal unsafe struct CursorMonitor { public void* Data; public int Count; public int State; }
internal unsafe struct CustomObjText { public void* Data; public int Count; public int State; }
internal unsafe struct CutRunParams { public void* Data; public int Count; public int State; }
internal unsafe struct DataBlock24 { public void* Data; public int Count; public int State; }
internal unsafe struct DefinedSpools { public void* Data; public int Count; public int State; }
internal unsafe struct DesignFittingInserter { public void* Data; public int Count; public int State; }
internal unsafe struct DesignLineJig { public void* Data; public int Count; public int State; }
internal unsafe struct DialogFrame { public void* Data; public int Count; public int State; }
internal unsafe struct Dimension { public void* Data; public int Count; public int State; }
internal unsafe struct DiskFile { public void* Data; public int Count; public int State; }
internal unsafe struct DisplayableInformationByLayout { public void* Data; public int Count; public int State; }
internal unsafe struct DoubleClickMapItem { public void* Data; public int Count; public int State; }
internal unsafe struct DuctEndInfo { public void* Data; public int Count; public int State; }
internal unsafe struct DuctSets { public void* Data; public int Count; public int State; }
internal unsafe struct DuctSizes { public void* Data; public int Count; public int State; }
internal unsafe struct DummyConn { public void* Data; public int Count; public int State; }
internal unsafe struct EditorReactor { public void* Data; public int Count; public int State; }
internal unsafe struct ElevGroupObj { public void* Data; public int Count; public int State; }
internal unsafe struct ElevationDlg { public void* Data; public int Count; public int State; }
internal unsafe struct Elevations { public void* Data; public int Count; public int State; }
internal unsafe struct EndData { public void* Data; public int Count; public int State; }
internal unsafe struct EntityArray { public void* Data; public int Count; public int State; }
internal unsafe struct Event { public void* Data; public int Count; public int State; }
internal unsafe struct EvtFul { public void* Data; public int Count; public int State; }
internal unsafe struct FONode { public void* Data; public int Count; public int State; }
internal unsafe struct FillObject { public void* Data; public int Count; public int State; }
internal unsafe struct FillStartDlg { public void* Data; public int Count; public int State; }
internal unsafe struct FillToolBar { public void* Data; public int Count; public int State; }
internal unsafe struct FishPlateRectConn { public void* Data; public int Count; public int State; }
internal unsafe struct FormDialog { public void* Data; public int Count; public int State; }
internal unsafe struct GFNParams { public void* Data; public int Count; public int State; }
internal unsafe struct GroupObj { public void* Data; public int Count; public int State; }
internal unsafe struct HandleRecord { public void* Data; public int Count; public int State; }
internal unsafe struct HeaderBlock24 { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordEight { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordEleven { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordFive { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordFour { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordNine { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordOne { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordSeven { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordSix { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordTen { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordThree { public void* Data; public int Count; public int State; }
internal unsafe struct HostRecordTwo { public void* Data; public int Count; public int State; }
internal unsafe struct HyperLinkList { public void* Data; public int Count; public int State; }
/// <summary>
/// This is not a COM interface here. GetIDispatch hands back the command target's Data pointer
/// under this type, and the struct has no method table, unlike the COM IDispatch with its invoke
/// and type-information members.
/// </summary>
internal unsafe struct IDispatch { public void* Data; public int Count; public int State; }
internal unsafe struct IconToolBar { public void* Data; public int Count; public int State; }
internal unsafe struct IdListBlock { public void* Data; public int Count; public int State; }
internal unsafe struct InitialDimsObj { public void* Data; public int Count; public int State; }
internal unsafe struct ItemArray { public void* Data; public int Count; public int State; }
internal unsafe struct ItemNum { public void* Data; public int Count; public int State; }
internal unsafe struct ItemToolBar { public void* Data; public int Count; public int State; }
internal unsafe struct ItemsList { public void* Data; public int Count; public int State; }
internal unsafe struct LVNotifyEvt { public void* Data; public int Count; public int State; }
internal unsafe struct LayoutInfoArray { public void* Data; public int Count; public int State; }
internal unsafe struct LineNode { public void* Data; public int Count; public int State; }
internal unsafe struct LineSection { public void* Data; public int Count; public int State; }
internal unsafe struct ListView { public void* Data; public int Count; public int State; }
internal unsafe struct MSLMapWrapper { public void* Data; public int Count; public int State; }
internal unsafe struct MapControlBar { public void* Data; public int Count; public int State; }
internal unsafe struct MapText { public void* Data; public int Count; public int State; }
internal unsafe struct MapTextArray { public void* Data; public int Count; public int State; }
internal unsafe struct MapsCadInfo { public void* Data; public int Count; public int State; }
internal unsafe struct MapsDbArchive { public void* Data; public int Count; public int State; }
internal unsafe struct MapsTextJig { public void* Data; public int Count; public int State; }
internal unsafe struct MapsWrapper { public void* Data; public int Count; public int State; }
internal unsafe struct MapsXtraInfo { public void* Data; public int Count; public int State; }
internal unsafe struct ModeGroupObj { public void* Data; public int Count; public int State; }
internal unsafe struct MouseClickEvt { public void* Data; public int Count; public int State; }
internal unsafe struct MouseMoveEvt { public void* Data; public int Count; public int State; }
internal unsafe struct MultipleServiceLineObj { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListEight { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListEighteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListEleven { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListFifteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListFive { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListFour { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListFourteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListNine { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListNineteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListOne { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListSeven { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListSeventeen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListSix { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListSixteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListThirteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListThree { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwelve { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwenty { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwentyFour { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwentyOne { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwentyThree { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwentyTwo { public void* Data; public int Count; public int State; }
internal unsafe struct NativeListTwo { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueEight { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueFive { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueFour { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueFourteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueNine { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueSeven { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueSix { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueThirteen { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueThree { public void* Data; public int Count; public int State; }
internal unsafe struct NativeValueTwo { public void* Data; public int Count; public int State; }
internal unsafe struct NewFillDlg { public void* Data; public int Count; public int State; }
internal unsafe struct ObjectIdArray { public void* Data; public int Count; public int State; }
internal unsafe struct OlePageView { public void* Data; public int Count; public int State; }
internal unsafe struct OleTreeView { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord13 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord14 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord15 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord16 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord18 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord19 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord20 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord21 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord22 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord24 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord26 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord27 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord28 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord31 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord32 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord33 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord34 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord35 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord37 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord38 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord39 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord41 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord43 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord46 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord47 { public void* Data; public int Count; public int State; }
internal unsafe struct OpaqueRecord50 { public void* Data; public int Count; public int State; }
internal unsafe struct OrbitGadget { public void* Data; public int Count; public int State; }
internal unsafe struct OvalConn { public void* Data; public int Count; public int State; }
internal unsafe struct Pane { public void* Data; public int Count; public int State; }
internal unsafe struct Point3DArray { public void* Data; public int Count; public int State; }
internal unsafe struct PointBlock { public void* Data; public int Count; public int State; }
internal unsafe struct PointSet { public void* Data; public int Count; public int State; }
internal unsafe struct PolyFillDlg { public void* Data; public int Count; public int State; }
internal unsafe struct PopupEvt { public void* Data; public int Count; public int State; }
internal unsafe struct PositionDlg { public void* Data; public int Count; public int State; }
internal unsafe struct PositionDlgBar { public void* Data; public int Count; public int State; }
internal unsafe struct PreviewDlg { public void* Data; public int Count; public int State; }
internal unsafe struct RealArray { public void* Data; public int Count; public int State; }
internal unsafe struct RectArray { public void* Data; public int Count; public int State; }
internal unsafe struct RectConn { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockC { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockD { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockDd { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockDe { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockE { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockEa { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockEc { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockEd { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockFb { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockFc { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockFd { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockG { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockH { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockI { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockJ { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockK { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockL { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockV { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockW { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockX { public void* Data; public int Count; public int State; }
internal unsafe struct ReleaseBlockY { public void* Data; public int Count; public int State; }
internal unsafe struct RoutePlan { public void* Data; public int Count; public int State; }
internal unsafe struct SecurityParams { public void* Data; public int Count; public int State; }
internal unsafe struct SessionRecord { public void* Data; public int Count; public int State; }
internal unsafe struct SizeEvt { public void* Data; public int Count; public int State; }
internal unsafe struct SlotDx { public void* Data; public int Count; public int State; }
internal unsafe struct SpoolOutput { public void* Data; public int Count; public int State; }
internal unsafe struct Spooler { public void* Data; public int Count; public int State; }
internal unsafe struct Storable { public void* Data; public int Count; public int State; }
internal unsafe struct TimerRecord { public void* Data; public int Count; public int State; }
internal unsafe struct UniqueIdArray { public void* Data; public int Count; public int State; }
internal unsafe struct VictaulicLug { public void* Data; public int Count; public int State; }
internal unsafe struct Window { public void* Data; public int Count; public int State; }
internal unsafe struct WrappedPane { public void* Data; public int Count; public int State; }
/// <summary>
/// This is opaque here. The COM support type _bstr_t wraps a reference-counted BSTR.
/// </summary>
internal unsafe struct _bstr_t { public void* Data; public int Count; public int State; }
/// <summary>
/// This is opaque here. The Win32 CREATESTRUCTW carries the creation parameters, instance, menu,
/// parent, size, position, style, names and extended style, and this shape has none of them.
/// </summary>
internal unsafe struct tagCREATESTRUCTW { public void* Data; public int Count; public int State; }
internal unsafe struct wRect { public void* Data; public int Count; public int State; }
