// Plain stand-in of the plug-in core's own native functions that Module1 calls: design model, items, filler, document data, databases, loaders and destructors.
using System;
using System.Collections.Generic;
using System.Globalization;
using d;

internal unsafe partial class Module1
{
    // The core's globals: the active filler, the document data manager, the service object and the containers of the drawing.
    internal static Filler* AFill;
    internal static AsdkDataManager* DocVars;
    internal static CadductService* Service;
    internal static int fromStretchReactor;
    internal static readonly List<IntPtr> Containers = new List<IntPtr>();
    static AppEntry* appEntry = Zeroed<AppEntry>();
    static MapDatabase* master = Zeroed<MapDatabase>();
    static MapDatabase* current = master;

    internal static void* GetAppInterface() => appEntry;
    internal static CadductService* GetCadductService() => Service;
    internal static int IsHostRunningAsArchive(CadductService* service) => service->Archive;
    internal static Filler* Afiller() => AFill;
    internal static int IsFillerActive(BaseFiller* filler) => filler->Active;
    internal static void DestroyFiller(Filler* filler, long flags) => Release(filler, flags);
    internal static void CADFillAddService(Filler* filler, int serviceId, int mode, void* data) => filler->Service = serviceId;
    // Ids are typed as whole numbers on one line; they join the list and their count is given back.
    internal static int CADFillPickId(Filler* filler, UniqueIdArray* idList, char* promptText)
    {
        string reply = ReadReply(promptText);
        if (reply == null) return 0;
        var ids = new List<long>();
        foreach (string word in reply.Split((char[])null, StringSplitOptions.RemoveEmptyEntries))
            if (long.TryParse(word, NumberStyles.Integer, CultureInfo.InvariantCulture, out long id)) ids.Add(id);
        UniqueId* grown = (UniqueId*)@new((ulong)(idList->Count + ids.Count) * 8);
        memcpy_s(grown, (ulong)(idList->Count + ids.Count) * 8, idList->Data, (ulong)idList->Count * 8);
        for (int i = 0; i < ids.Count; i++) grown[idList->Count + i].Value = ids[i];
        delete(idList->Data);
        idList->Data = grown;
        idList->Count += ids.Count;
        filler->Picked += ids.Count;
        return ids.Count;
    }
    internal static void imv(Filler* filler, int value, int redraw, long data) => filler->Value = value;
    internal static int ink(Filler* filler, ItemStruct* item) => item->Type;
    internal static int inh(Filler* filler, int value) => value;

    // Document data: the manager holds the current document's data, which holds its job and a flag.
    internal static DocData* GetDocData(AsdkDataManager* manager, long document, int create, int unused) => manager->Current;
    internal static int GetDataManagerStatus(AsdkDataManager* manager) => manager->Status;
    internal static FabricationJob* GetDocDataJob(DocData* data) => data->Job;
    internal static void SetDocDataFlag(DocData* data, int flag) => data->Flag = flag;

    // The design interface: objects are looked up by unique id inside the id bracket, and listeners are counted.
    internal static int UpdateLabelIDWithVerify(CadDesignInterface* design, int forWrite)
    {
        if (design->Locked != 0) return 0;
        design->IdDepth++;
        return 1;
    }
    internal static void UpdateLabelIDDone(CadDesignInterface* design) => design->IdDepth--;
    internal static void UpdateLabel(CadDesignInterface* design) => design->LabelDepth++;
    internal static void UpdateLabelDone(CadDesignInterface* design) => design->LabelDepth--;
    internal static MapDesignObj* MapDesignObject(CadDesignInterface* design, UniqueId* id, int forWrite, int openErased)
    {
        for (int i = 0; i < design->Count; i++)
        {
            MapDesignObj* obj = design->Objects[i];
            if (obj->Uid.Value == id->Value && (obj->Object.Erased == 0 || openErased != 0))
            {
                obj->Object.Open = forWrite != 0 ? 2 : 1;
                return obj;
            }
        }
        return null;
    }
    internal static DesignObj* MapDesignObjectToDesignObject(MapDesignObj* obj) => obj->Design;
    internal static DesignObj* GetDesignObj(MapDesignObj* obj) => obj->Design;
    internal static int IsInvalid(DesignObj* obj) => obj->Invalid;
    internal static void InvokeOnDesignChanging1(DesignInterface* design, DesignObj* obj) => design->Changing++;
    internal static void InvokeOnDesignChanged1(DesignInterface* design, DesignObj* obj) => design->Changed++;
    internal static FabricationJob* GetFabricationJobFromDesignInterface(DesignInterface* design) => design->Job;
    internal static void AddDesignObjPoints(DesignObj* obj, PointSet* points, uint flags, long data) => obj->Points += points->Count;
    internal static int InsertDesignObjNode(DesignObj* obj, LineNode* node, int nodePosIsAbs) => ++obj->Nodes;
    // A design line of n nodes has n - 1 lines.
    internal static int GetDesignObjFaceLines(DesignObj* obj, Face3D* face, Point3D* viewDir, OpaqueRecord21* indexes) => Math.Max(obj->Nodes - 1, 0);
    internal static int GetDesignObjFaceNodes(DesignObj* obj, Face3D* face, Point3D* viewDir, OpaqueRecord21* indexes) => obj->Nodes;

    // Items: a job holds items, a container holds one item.
    internal static int IsNullUID(UniqueId* id) => id->Value == 0 ? 1 : 0;
    internal static ItemStruct* GetItemFromJob(FabricationJob* job, UniqueId* id, int index)
    {
        for (int i = 0; i < job->Count; i++) if (job->Items[i]->Uid.Value == id->Value) return job->Items[i];
        return null;
    }
    internal static int AddItemToDesign(CadDesignInterface* design, ItemStruct* item)
    {
        FabricationJob* job = design->Base.Job;
        if (job == null) return 0;
        ItemStruct** grown = (ItemStruct**)@new((ulong)(job->Count + 1) * 8);
        memcpy_s(grown, (ulong)(job->Count + 1) * 8, job->Items, (ulong)job->Count * 8);
        grown[job->Count++] = item;
        delete(job->Items);
        job->Items = grown;
        return 1;
    }
    internal static MapsContainer* GetContainerFromId(UniqueId* id, int forWrite, int openErased)
    {
        foreach (IntPtr p in Containers)
        {
            MapsContainer* cont = (MapsContainer*)p;
            if (cont->Uid.Value == id->Value && (cont->Object.Erased == 0 || openErased != 0))
            {
                cont->Object.Open = forWrite != 0 ? 2 : 1;
                return cont;
            }
        }
        return null;
    }
    internal static void MapsContainerFillItemFromDB(MapsContainer* cont) => cont->Filled = 1;
    internal static ItemStruct* CreateItemCopy(MapsContainer* cont, int deep)
    {
        if (cont->Item == null) return null;
        ItemStruct* copy = Zeroed<ItemStruct>();
        *copy = *cont->Item;
        return copy;
    }
    internal static ItemStruct* GetItemStruct(MapsContainer* cont, int create) => cont->Item;
    internal static void GetItemStructIndexRange(ItemStruct* item, int* startIndex, int* endIndex)
    {
        *startIndex = item->StartIndex;
        *endIndex = item->EndIndex;
    }
    internal static ConnDef* GetItemConnDefAtEnd(ItemStruct* item, int atEnd, int metalOnly)
    {
        ConnDef* def = atEnd == 0 ? &item->End0 : atEnd == 1 ? &item->End1 : null;
        return def != null && (metalOnly == 0 || def->Metal != 0) ? def : null;
    }
    internal static int GetItemFirstFlag(ItemStruct* item) => item->First;
    internal static int GetItemSecondFlag(ItemStruct* item) => item->Second;
    internal static int GetItemThirdFlag(ItemStruct* item) => item->Third;
    internal static int IsItemStructStraight(ItemStruct* item) => item->Straight;
    internal static void SetItemStructNominalSize(ItemStruct* item, int endIndex, MapReal* width, MapReal* depth)
    {
        item->NomWidth = *width;
        item->NomDepth = *depth;
    }
    internal static int GetRealCLineOffsets(MapsContainer* cont, MapReal* offWidth, MapReal* offDepth)
    {
        *offWidth = cont->OffWidth;
        *offDepth = cont->OffDepth;
        return 1;
    }
    internal static void ComputeAbsolute(MapReal* value, MapReal* result) => result->Value = Math.Abs(value->Value);

    // Databases: the master one, and the custom one in use instead of it.
    internal static MapDatabase* MasterDatabase() => master;
    internal static MapDatabase* Database() => current;
    internal static void UseCustomDatabase(MapDatabase* db) => current = db;
    internal static void UseMainDatabase() => current = master;
    internal static int GetDatabaseCustomFlag(MapDatabase* db) => db->Custom;
    internal static void SetDatabaseCustomFlag(MapDatabase* db, int flag) => db->Custom = flag;

    // Filing and loading: a disk file must be begun before an annotation loads from it.
    internal static void BeginDiskFileRead(DiskFile* file) => file->State = 1;
    internal static void LoadAnnotation(Annotation* annotation, DiskFile* file)
    {
        if (file->State == 0) throw new InvalidOperationException("file read not begun");
        annotation->State = 1;
    }
    internal static Acad.ErrorStatus MapsWrapperDwgInFields(MapsWrapper* wrapper, AcDbDwgFiler* filer)
    {
        AssertWriteEnabled((AcDbObject*)wrapper, true, true);
        return Acad.ErrorStatus.eOk;
    }
    internal static Acad.ErrorStatus MapsWrapperDwgOutFields(MapsWrapper* wrapper, AcDbDwgFiler* filer)
    {
        AssertReadEnabled((AcDbObject*)wrapper);
        return Acad.ErrorStatus.eOk;
    }
    // A lug is set up once, then each side is drawn.
    internal static void SetupVictaulicLug(VictaulicLug* lug, DuctEndInfo* info) => lug->State = 1;
    internal static void DrawVictaulicLugSide(VictaulicLug* lug, AcGiCommonDraw* draw, int side)
    {
        if ((lug->State & 1) == 0) throw new InvalidOperationException("lug not set up");
        lug->State |= 2 << side;
    }

    // Slots of the core's arrays.
    internal static MapReal* GetRealSlot(RealArray* array, int which) => (MapReal*)array->Data + which;
    internal static Point3D* GetPoint3DSlot(Point3DArray* array, int which) => (Point3D*)array->Data + which;
    internal static Rect3D* GetRectSlot(RectArray* array, int which) => (Rect3D*)array->Data + which;
    internal static UniqueId* GetIdSlot(UniqueIdArray* array, int which) => (UniqueId*)array->Data + which;
    internal static AcDbObjectId* GetSessionObjectId(SessionRecord* record, int which) => (AcDbObjectId*)record->Data + which;
    internal static ItemStruct* GetItemSlot(ItemArray* array, int which, int unused) => ((ItemStruct**)array->Data)[which];
    internal static AnnotMod* GetAnnotModSlot(RoutePlan* plan, int which) => ((AnnotMod**)plan->Data)[which];
    internal static MapText* GetMapTextSlot(MapTextArray* texts, int which) => ((MapText**)texts->Data)[which];
    internal static LineNode* GetJigLineNode(DesignLineJig* jig) => (LineNode*)jig->Data;
    internal static int GetLineSectionCount(LineNode* node) => node->Count;
    internal static LineSection* GetLineSection(LineNode* node, int which) => ((LineSection**)node->Data)[which];
    internal static void ResetItemArray(ItemArray* array, int flags) => array->Count = 0;
    internal static void ResetUniqueIdVector(UniqueIdArray* array) => array->Count = 0;

    // Constructors and destructors of the core's own objects.
    internal static ItemTextInfo* ConstructItemTextInfo(ItemTextInfo* info)
    {
        *info = default(ItemTextInfo);
        return info;
    }
    // A point owns nothing.
    internal static void DestroyPoint3D(Point3D* point) { }
    internal static void ReleaseInserterHandle(ulong handle) => delete((void*)handle);
    internal static void DestroyFace3D(Face3D* face) => Release(face, 0);
    internal static void FreeHandleRecord(HandleRecord* p) => Release(p, 0);
    internal static void DestroyCharBuffer(CharBuffer* p, int flags) => Release(p, flags);
    internal static void DestroyItemArray(ItemArray* p, int flags) => Release(p, flags);
    internal static void DestroyMapText(MapText* p) => Release(p, 0);
    internal static void DestroyPickobjs(ChannelState* p) => Release(p, 0);
    internal static void DestroyPoint3DArray(Point3DArray* p) => Release(p, 0);
    internal static void DestroyRealArray(RealArray* p) => Release(p, 0);
    internal static void DestroyRectArray(RectArray* p) => Release(p, 0);
    internal static void DestroySessionRecord(SessionRecord* p) => Release(p, 0);
    internal static void DestroyTimerRecord(TimerRecord* p) => Release(p, 0);
    internal static void FreeDataBlock24(DataBlock24* p) => Release(p, 0);
    internal static void FreeHeaderBlock24(HeaderBlock24* p) => Release(p, 0);
    internal static void FreeIdListBlock(IdListBlock* p, int flags) => Release(p, flags);
    internal static void FreeIndexList(OpaqueRecord21* p) => Release(p, 0);
    internal static void FreePointSet(PointSet* p) => Release(p, 0);
    internal static void DestroyNativeListOne(NativeListOne* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListTwo(NativeListTwo* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListThree(NativeListThree* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListFour(NativeListFour* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListFive(NativeListFive* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListSix(NativeListSix* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListSeven(NativeListSeven* p) => Release(p, 0);
    internal static void DestroyNativeListEight(NativeListEight* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListNine(NativeListNine* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListTen(NativeListTen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListEleven(NativeListEleven* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListTwelve(NativeListTwelve* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListThirteen(NativeListThirteen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListFourteen(NativeListFourteen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListFifteen(NativeListFifteen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListSixteen(NativeListSixteen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListSeventeen(NativeListSeventeen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListEighteen(NativeListEighteen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListNineteen(NativeListNineteen* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListTwenty(NativeListTwenty* p) => Release(p, 0);
    internal static void DestroyNativeListTwentyOne(NativeListTwentyOne* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListTwentyTwo(NativeListTwentyTwo* p, int flags) => Release(p, flags);
    internal static void DestroyNativeListTwentyThree(NativeListTwentyThree* p) => Release(p, 0);
    internal static void DestroyNativeListTwentyFour(NativeListTwentyFour* p) => Release(p, 0);
    internal static void FreeOpaqueRecord13(OpaqueRecord13* p) => Release(p, 0);
    internal static void FreeOpaqueRecord14(OpaqueRecord14* p) => Release(p, 0);
    internal static void FreeOpaqueRecord15(OpaqueRecord15* p) => Release(p, 0);
    internal static void FreeOpaqueRecord16(OpaqueRecord16* p) => Release(p, 0);
    internal static void FreeOpaqueRecord18(OpaqueRecord18* p) => Release(p, 0);
    internal static void FreeOpaqueRecord19(OpaqueRecord19* p) => Release(p, 0);
    internal static void FreeOpaqueRecord20(OpaqueRecord20* p) => Release(p, 0);
    internal static void FreeOpaqueRecord22(OpaqueRecord22* p) => Release(p, 0);
    internal static void FreeOpaqueRecord24(OpaqueRecord24* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord26(OpaqueRecord26* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord27(OpaqueRecord27* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord28(OpaqueRecord28* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord31(OpaqueRecord31* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord32(OpaqueRecord32* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord33(OpaqueRecord33* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord34(OpaqueRecord34* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord35(OpaqueRecord35* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord37(OpaqueRecord37* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord38(OpaqueRecord38* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord39(OpaqueRecord39* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord41(OpaqueRecord41* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord43(OpaqueRecord43* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord46(OpaqueRecord46* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord47(OpaqueRecord47* p, int flags) => Release(p, flags);
    internal static void FreeOpaqueRecord50(OpaqueRecord50* p, int flags) => Release(p, flags);
    internal static void DeleteBlockC(ReleaseBlockC* p) => Release(p, 0);
    internal static void DeleteBlockDd(ReleaseBlockDd* p) => Release(p, 0);
    internal static void DeleteBlockDe(ReleaseBlockDe* p) => Release(p, 0);
    internal static void DeleteBlockE(ReleaseBlockE* p) => Release(p, 0);
    internal static void DeleteBlockFb(ReleaseBlockFb* p) => Release(p, 0);
    internal static void DeleteBlockFc(ReleaseBlockFc* p) => Release(p, 0);
    internal static void DeleteBlockFd(ReleaseBlockFd* p) => Release(p, 0);
    internal static void DeleteBlockJ(ReleaseBlockJ* p) => Release(p, 0);
    internal static void DeleteBlockK(ReleaseBlockK* p) => Release(p, 0);
    internal static void DeleteBlockL(ReleaseBlockL* p) => Release(p, 0);
    internal static void hdx(cn* p, int flags) => Release(p, flags);
    internal static void hnw(ck* p, int flags) => Release(p, flags);
    internal static void icd(cl* p, int flags) => Release(p, flags);
    internal static void icf(cl* p, int flags) => Release(p, flags);
    internal static void icz(da* p, int flags) => Release(p, flags);
    internal static void igb(md* p, int flags) => Release(p, flags);
    internal static void ihm(no* p, int flags) => Release(p, flags);
    internal static void iho(nm* p, int flags) => Release(p, flags);
    internal static void ihq(nn* p, int flags) => Release(p, flags);
    internal static void ipm(oj* p, int flags) => Release(p, flags);
    internal static void ipv(oi* p, int flags) => Release(p, flags);
    internal static void jax(pl* p, int flags) => Release(p, flags);
    internal static void DestroyHostRecordSeven(HostRecordSeven* p, int flags) => Release(p, flags);
    internal static void jbw(pm* p, int flags) => Release(p, flags);
    internal static void jjj(pv* p, int flags) => Release(p, flags);
    internal static void jmn(pz* p, int flags) => Release(p, flags);
    internal static void jmp(py* p, int flags) => Release(p, flags);
    internal static void iqg(mh* p) => Release(p, 0);
    internal static void iqn(dp* p) => Release(p, 0);
    internal static void izs(cx* p) => Release(p, 0);

    // The core's commands: the open and fill commands (run only behind the licence query) and the system database editor.
    internal static void OpenRun(long document, long fileName, int mode) => Console.WriteLine("open command ran");
    internal static void PlyFill(int mode) => Console.WriteLine("fill command ran in mode " + mode);
    internal static void EditSystemDB() => Console.WriteLine("system database editor opened");
    internal static void SetSpec() => Console.WriteLine("specification set");
}
