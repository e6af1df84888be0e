internal partial class Module1 {
    internal static unsafe void ResetCadAirturns(CadAirturns* self) {
        FreeOpaqueRecord43((OpaqueRecord43*)self, 0);
    }
    internal static unsafe double ReadMapReal(MapReal* self) {
        return *(double*)self;
    }
    internal static unsafe AcDbObjectId* ZeroObjectId(AcDbObjectId* self) {
        *(long*)self = 0L;
        return self;
    }
    internal static unsafe void ResetOpaqueRecord43(OpaqueRecord43* self) {
        FreeOpaqueRecord43(self, 0);
    }
    internal static unsafe void LoadAliasTexts(AliasTexts* self, DiskFile* df) {
        BeginDiskFileRead(df);
        LoadAnnotation((Annotation*)self, df);
    }
    internal static unsafe void ClearPointBlock(PointBlock* self) {
        FreePointBlock(self, 0);
    }
    /// <summary>
    /// Copies nCount points into a buffer with room for nBufLen points, converting both counts to
    /// bytes at 24 bytes per point (three doubles each). For example, nBufLen 4 and nCount 3 give a
    /// 96-byte destination and a 72-byte source. When bSameBuffer is true the move path is taken,
    /// so overlapping source and destination ranges still copy correctly.
    /// </summary>
    internal static unsafe void CopyPoint3dBuffer(AcGePoint3d* pDest, ulong nBufLen, AcGePoint3d* pSource, ulong nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer) {
        CheckPoint3dCopy(bSameBuffer, pDest, nBufLen, pSource, nCount);
        // A zero count skips both copy helpers entirely, so no size check or errno update happens
        // for empty copies.
        if (nCount > 0ul) {
            if (bSameBuffer) {
                SafeMemMoveBytes((void*)pDest, nBufLen * 24ul, (void*)pSource, nCount * 24ul);
            } else {
                SafeMemCopyBytes((void*)pDest, nBufLen * 24ul, (void*)pSource, nCount * 24ul);
            }
        }
    }
    /// <summary>
    /// Receives the same arguments as the copy in the same order, but its body does nothing, so it
    /// never rejects or adjusts a copy.
    /// </summary>
    internal static unsafe void CheckPoint3dCopy([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer, AcGePoint3d* pDest, ulong nBufLen, AcGePoint3d* pSource, ulong nCount) {
    }
    internal static unsafe void CheckObjectIdCopy([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer, AcDbObjectId* pDest, ulong nBufLen, AcDbObjectId* pSource, ulong nCount) {
    }
    /// <summary>
    /// Same pattern as the point copy, but each object id takes 8 bytes, the width of the single
    /// long that ZeroObjectId and AssignObjectId read and write. nBufLen 10 and nCount 2 give 80
    /// destination bytes and 16 source bytes.
    /// </summary>
    internal static unsafe void CopyObjectIdBuffer(AcDbObjectId* pDest, ulong nBufLen, AcDbObjectId* pSource, ulong nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer) {
        CheckObjectIdCopy(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0ul) {
            if (bSameBuffer) {
                SafeMemMoveBytes((void*)pDest, nBufLen * 8ul, (void*)pSource, nCount * 8ul);
            } else {
                SafeMemCopyBytes((void*)pDest, nBufLen * 8ul, (void*)pSource, nCount * 8ul);
            }
        }
    }
    /// <summary>
    /// Bounded memmove that reports failures through errno and the return value rather than by
    /// throwing. The zero-size check comes first, so a zero-length request succeeds with 0 even
    /// when either pointer is null.
    /// </summary>
    internal static unsafe int SafeMemMoveBytes(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize) {
        if (_SourceSize == 0ul) {
            return 0;
        }
        // A null destination or a null source sets errno to 22, calls the invalid-parameter
        // handler, and returns 22 without touching memory.
        if (_Destination == null) {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        if (_Source == null) {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        // Only the byte count to copy is compared with the destination capacity. Copying 72 bytes
        // into 48 fails with 34, while 48 into 72 copies 48 bytes and leaves the rest of the
        // destination as it was.
        if (_DestinationSize < _SourceSize) {
            *_errno() = 34;
            _invalid_parameter_noinfo();
            return 34;
        }
        // memmove is defined for overlapping ranges, which is why the same-buffer branches of the
        // copy helpers route here.
        memmove(_Destination, _Source, _SourceSize);
        return 0;
    }
    /// <summary>
    /// Copies the 8-byte id value from source into self and returns self, so assignments can be
    /// chained.
    /// </summary>
    internal static unsafe AcDbObjectId* AssignObjectId(AcDbObjectId* self, AcDbObjectId* source) {
        *(long*)self = *(long*)source;
        return self;
    }
    /// <summary>
    /// Stores val as the raw double that makes up a MapReal and returns self. SetMapRealValue below
    /// does exactly the same.
    /// </summary>
    internal static unsafe MapReal* SetMapReal(MapReal* self, double val) {
        *(double*)self = val;
        return self;
    }
    internal static unsafe MapReal* SetMapRealValue(MapReal* self, double val) {
        *(double*)self = val;
        return self;
    }
    /// <summary>
    /// Returns a fixed number and ignores self. Each Annotation-derived loader type in this file
    /// returns its own distinct constant of this form.
    /// </summary>
    internal static unsafe int GetAliasTextsTag(AliasTexts* self) {
        return -1987766893;
    }
    internal static unsafe void ResetPlaneEntity(AcGePlane* self) {
        DestroyGeEntity3d((AcGeEntity3d*)self);
    }
    /// <summary>
    /// Returns 0 whatever Ids holds and does not inspect self or the list.
    /// </summary>
    internal static unsafe int CountAnnotationIds(Annotation* self, IdListBlock* Ids) {
        return 0;
    }
    /// <summary>
    /// The first 8 bytes of the handle act as a presence marker. FreeHandleRecord runs only when
    /// they are nonzero, so a zeroed handle is left alone and releasing it twice after clearing is
    /// harmless.
    /// </summary>
    internal static unsafe void ReleaseArchiveHandle(ArchiveHandle* self) {
        if (*(long*)self != 0L) {
            FreeHandleRecord((HandleRecord*)self);
        }
    }
    /// <summary>
    /// Unlike a sign-bit clear, negative zero fails the less-than test and comes back as negative
    /// zero. NaN also comes back unchanged, because every comparison with it is false.
    /// </summary>
    internal static double AbsoluteValue(double val) {
        double result;
        if (val < 0d) {
            result = -val;
        } else {
            result = val;
        }
        return result;
    }
    /// <summary>
    /// Copies pointer-sized slots at 8 bytes each. With nBufLen 5 and nCount 5, 40 bytes are copied
    /// into a 40-byte destination. The same-buffer flag selects the overlap-tolerant move helper.
    /// </summary>
    internal static unsafe void CopyPointerBuffer(void** pDest, ulong nBufLen, void** pSource, ulong nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer) {
        CheckPointerCopy(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0ul) {
            if (bSameBuffer) {
                SafeMemMoveRefs((void*)pDest, nBufLen * 8ul, (void*)pSource, nCount * 8ul);
            } else {
                SafeMemCopyRefs((void*)pDest, nBufLen * 8ul, (void*)pSource, nCount * 8ul);
            }
        }
    }
    internal static unsafe void CheckPointerCopy([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer, void** pDest, ulong nBufLen, void** pSource, ulong nCount) {
    }
    /// <summary>
    /// Behaves the same as SafeMemMoveBytes: a zero size returns 0 first, null pointers give 22, an
    /// undersized destination gives 34, and otherwise memmove runs.
    /// </summary>
    internal static unsafe int SafeMemMoveRefs(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize) {
        if (_SourceSize == 0ul) {
            return 0;
        }
        if (_Destination == null) {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        if (_Source == null) {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        if (_DestinationSize < _SourceSize) {
            *_errno() = 34;
            _invalid_parameter_noinfo();
            return 34;
        }
        memmove(_Destination, _Source, _SourceSize);
        return 0;
    }
    /// <summary>
    /// Null is filtered here, so callers can pass an unset pointer. Non-null blocks go to
    /// acHeapFree with a zero first argument.
    /// </summary>
    internal static unsafe void FreeHeapBlock(void* p) {
        if (p != null) {
            acHeapFree(0L, p);
        }
    }
    /// <summary>
    /// Negates the stored double in place and returns self.
    /// </summary>
    internal static unsafe MapReal* NegateMapReal(MapReal* self) {
        double value = *(double*)self;
        // A value exactly equal to 2147483647.0 is negated directly and skips the near-zero test.
        // The result matches what the general branch would give.
        if (value == int.MaxValue) {
            *(double*)self = -value;
            return self;
        }
        // Values strictly between -1e-9 and 1e-9 are written as exact 0 instead of being negated.
        // For example, 5e-10 becomes 0 and 2.5 becomes -2.5, so tiny noise never turns into a
        // signed residue.
        if (value > -1e-09 && value < 1e-09) {
            *(double*)self = 0d;
        } else {
            *(double*)self = -value;
        }
        return self;
    }
    internal static unsafe void ResetOpaqueRecord14(OpaqueRecord14* self) {
        FreeOpaqueRecord14(self);
    }
    internal static unsafe void ResetOpaqueRecord15(OpaqueRecord15* self) {
        FreeOpaqueRecord15(self);
    }
    internal static unsafe void ResetOpaqueRecord20(OpaqueRecord20* self) {
        FreeOpaqueRecord20(self);
    }
    /// <summary>
    /// The three annotation option types return consecutive constants, 29110401 for align type,
    /// 29110402 for view type and 29110403 for mod. None of them reads self.
    /// </summary>
    internal static unsafe int GetAnnotModTag(AnnotMod* self) {
        return 29110403;
    }
    internal static unsafe int GetAnnotAlignTypeTag(AnnotAlignType* self) {
        return 29110401;
    }
    internal static unsafe int GetAnnotationViewTypeTag(AnnotationViewType* self) {
        return 29110402;
    }
    internal static unsafe void ResetOpaqueRecord13(OpaqueRecord13* self) {
        FreeOpaqueRecord13(self);
    }
    internal static unsafe int GetAnnotationTag(Annotation* self) {
        return -1987766895;
    }
    /// <summary>
    /// Takes the full drawing context but draws nothing and always reports 0.
    /// </summary>
    internal static unsafe int DrawAnnotation(Annotation* self, AcGiViewportDraw* pV, AcGeVector3d* UpVec, int clipFront, MapReal* front, MapReal* back, ItemStruct* pItemStruct, DuctEndInfo* atEnd, AcDbDatabase* db) {
        return 0;
    }
    internal static unsafe void ResetAnnotation(Annotation* self) {
    }
    internal static unsafe void ApplyMapsItem(Annotation* self, MapsContainer* item, int atEnd) {
    }
    internal static unsafe int DrawAttacher(AttacherObj* self, AcGiWorldDraw* pW) {
        return 0;
    }
    internal static unsafe void ResetPointSet(PointSet* self) {
        FreePointSet(self);
    }
    internal static unsafe void ResetIndexList(OpaqueRecord21* self) {
        FreeIndexList(self);
    }
    internal static unsafe void ResetLineSegment(AcGeLineSeg3d* self) {
        DestroyGeEntity3d((AcGeEntity3d*)self);
    }
    /// <summary>
    /// Writes 0.0 into the caller-supplied result and returns that same pointer, so the value is
    /// usable inline. self is not read.
    /// </summary>
    internal static unsafe MapReal* ZeroConnBaseParam(ConnBase* self, MapReal* result) {
        *(double*)result = 0d;
        return result;
    }
    internal static unsafe int ConnectItems(ConnBase* self, ItemStruct* item, AcGeVector3d* xAxis, AcGeVector3d* yAxis, int openEnd, OpaqueRecord24* newEnts) {
        return 0;
    }
    internal static unsafe int GetConnBaseStatus(ConnBase* self) {
        return 0;
    }
    internal static unsafe Acad.ErrorStatus GetConnBaseFilerStatus(ConnBase* self, AcDbDxfFiler* pfiler) {
        return Acad.ErrorStatus.eOk;
    }
    /// <summary>
    /// zVec is handed to DestroyPoint3D before returning 0. No other argument is used, so a caller
    /// should not rely on zVec's contents after this call.
    /// </summary>
    internal static unsafe int DrawConnBase(ConnBase* self, AcGiViewportDraw* pV, ItemStruct* item, Point3D* zVec, int isClipped, MapReal* Front, MapReal* Back, int hidden, int openEnd, AcDbDatabase* itemsDb) {
        DestroyPoint3D(zVec);
        return 0;
    }
    internal static unsafe int GetCustomObjTextTag(CustomObjText* self) {
        return 17891654;
    }
    /// <summary>
    /// Chooses which database later Database() calls use, then keeps that database's custom flag in
    /// step with the choice. A null argument and the master database both fall back to the main
    /// database with the flag cleared. Any other database is made current with the flag set to 1.
    /// </summary>
    internal static unsafe void SetMapDatabase(MapDatabase* db) {
        if (db != null && (nint)db != (nint)MasterDatabase()) {
            UseCustomDatabase(db);
            // The flag is written only when it differs from the wanted value, so repeated calls
            // with the same database make no redundant writes.
            if (GetDatabaseCustomFlag(Database()) == 0) {
                SetDatabaseCustomFlag(Database(), 1);
            }
        } else {
            UseMainDatabase();
            if (GetDatabaseCustomFlag(Database()) != 0) {
                SetDatabaseCustomFlag(Database(), 0);
            }
        }
    }
    /// <summary>
    /// DXF input changes the object, so it must be open for write before the base object fields are
    /// read. The paired write method below needs only read access.
    /// </summary>
    internal static unsafe Acad.ErrorStatus ReadMapsDbArchive(MapsDbArchive* self, AcDbDxfFiler* pfiler) {
        AssertWriteEnabled((AcDbObject*)self, true, true);
        return ObjectDxfInFields((AcDbObject*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus WriteMapsDbArchive(MapsDbArchive* self, AcDbDxfFiler* pfiler) {
        AssertReadEnabled((AcDbObject*)self);
        return ObjectDxfOutFields((AcDbObject*)self, pfiler);
    }
    internal static unsafe void ResetOpaqueRecord46(OpaqueRecord46* self) {
        FreeOpaqueRecord46(self, 0);
    }
    /// <summary>
    /// Exchanges the two SpoolOutput pointers held by the callers. The pointed-to objects are not
    /// touched.
    /// </summary>
    internal static unsafe void SwapSpoolOutput(SpoolOutput** Swap1, SpoolOutput** Swap2) {
        SpoolOutput* temp = *Swap1;
        *Swap1 = *Swap2;
        *Swap2 = temp;
    }
    internal static unsafe MapsDbArchive* IdentityMapsDbArchive(MapsDbArchive* self) {
        return self;
    }
    /// <summary>
    /// Always answers false, whatever extents are passed.
    /// </summary>
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsDrawableExtentsEmpty(AcGiDrawable* self, AcDbExtents* extents) {
        return false;
    }
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsDrawableRangeValid(AcGiDrawable* self, ulong subentId, ulong mouseFlags, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool reset) {
        return false;
    }
    internal static unsafe void ResetOpaqueRecord41(OpaqueRecord41* self) {
        FreeOpaqueRecord41(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord35(OpaqueRecord35* self) {
        FreeOpaqueRecord35(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord31(OpaqueRecord31* self) {
        FreeOpaqueRecord31(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord37(OpaqueRecord37* self) {
        FreeOpaqueRecord37(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord47(OpaqueRecord47* self) {
        FreeOpaqueRecord47(self, 0);
    }
    internal static unsafe int GetMapsXtraInfoTag(MapsXtraInfo* self) {
        return 1104200501;
    }
    /// <summary>
    /// Same loading order as the other annotation kinds: the disk file is prepared with
    /// BeginDiskFileRead, then the shared Annotation fields are read through the base loader.
    /// </summary>
    internal static unsafe void LoadDimension(Dimension* self, DiskFile* df) {
        BeginDiskFileRead(df);
        LoadAnnotation((Annotation*)self, df);
    }
    /// <summary>
    /// Checks the first 8 bytes for a live reference, then deletes through the ReleaseBlockE view
    /// of the same memory. A zero marker skips deletion.
    /// </summary>
    internal static unsafe void ReleaseCdBlock(ReleaseBlockD* self) {
        if (*(long*)self != 0L) {
            DeleteBlockE((ReleaseBlockE*)self);
        }
    }
    internal static unsafe int GetDimensionTag(Dimension* self) {
        return -1987766892;
    }
    /// <summary>
    /// SetupVictaulicLug runs first with the end info, and only then are sides 0 and 1 drawn in
    /// that order. The method always returns 0, whatever the draws do.
    /// </summary>
    internal static unsafe int DrawVictaulicLug(VictaulicLug* self, AcGiCommonDraw* pW, DuctEndInfo* info) {
        SetupVictaulicLug(self, info);
        DrawVictaulicLugSide(self, pW, 0);
        DrawVictaulicLugSide(self, pW, 1);
        return 0;
    }
    internal static unsafe void ResetOpaqueRecord28(OpaqueRecord28* self) {
        FreeOpaqueRecord28(self, 0);
    }
    internal static unsafe int GetConnDetailFrontStatus(ConnDetail* self, AcGiCommonDraw* pW, DuctEndInfo* info) {
        return 0;
    }
    internal static unsafe int GetConnDetailBackStatus(ConnDetail* self, AcGiCommonDraw* pW, DuctEndInfo* info) {
        return 0;
    }
    internal static unsafe void LoadDuctSets(DuctSets* self, DiskFile* df) {
        BeginDiskFileRead(df);
        LoadAnnotation((Annotation*)self, df);
    }
    internal static unsafe int GetDuctSetsTag(DuctSets* self) {
        return -1987766890;
    }
    internal static unsafe int GetDuctSizesTag(DuctSizes* self) {
        return -1987766889;
    }
    internal static unsafe int DrawDummyConn(DummyConn* self, AcGiCommonDraw* pW) {
        return 0;
    }
    internal static unsafe int DrawDummyConnGeometry(DummyConn* self, AcGiViewportDraw* pV, Point3D* offset, int layerColour, AcDbObjectId lineTypeId, int notused1, MapReal* notused2, MapReal* notused3, int plotting, int Create2D, int DrawFlange, AcDbObjectId LayerId, int asHidden) {
        DestroyPoint3D(offset);
        return 0;
    }
    internal static unsafe int GetElevationsTag(Elevations* self) {
        return -1987766891;
    }
    /// <summary>
    /// The connector type is the first 32-bit int of EndData, reinterpreted as the enum. No range
    /// check is made, so an unlisted stored value passes through as is.
    /// </summary>
    internal static unsafe ConnectorType GetEndDataConnectorType(EndData* self) {
        return (ConnectorType)(*(int*)self);
    }
    internal static unsafe Acad.ErrorStatus MaploadLineTypeFile(AcDbDatabase* pDb, char* pLtype, char* FileName) {
        return LoadLineTypeFile(pDb, pLtype, FileName);
    }
    internal static unsafe void ReleaseCvBlock(ReleaseBlockV* self) {
        if (*(long*)self != 0L) {
            DeleteBlockC((ReleaseBlockC*)self);
        }
    }
    internal static unsafe void ReleaseCwBlock(ReleaseBlockW* self) {
        if (*(long*)self != 0L) {
            DeleteBlockDd((ReleaseBlockDd*)self);
        }
    }
    internal static unsafe void ReleaseCxBlock(ReleaseBlockX* self) {
        if (*(long*)self != 0L) {
            DeleteBlockDe((ReleaseBlockDe*)self);
        }
    }
    /// <summary>
    /// A null container yields 0 and leaves offwidth and offdepth untouched. Callers should seed
    /// them beforehand if they read them regardless of the result.
    /// </summary>
    internal static unsafe int ReadCLineOffsets(MapsContainer* cont, MapReal* offwidth, MapReal* offdepth) {
        int result = 0;
        if (cont != null) {
            result = GetRealCLineOffsets(cont, offwidth, offdepth);
        }
        return result;
    }
    internal static unsafe Acad.ErrorStatus MapfromAcDbTextStyle(AcGiTextStyle* pStyle, char* pStyleName) {
        return fromAcDbTextStyle(pStyle, pStyleName);
    }
    internal static unsafe void ResetNewEntityList(OpaqueRecord24* self) {
        FreeOpaqueRecord24(self, 0);
    }
    /// <summary>
    /// Each Release*Block wrapper in this run follows the same rule: delete only when the leading
    /// 8-byte field is nonzero. Some wrappers delete through a differently named block type;
    /// ReleaseDgBlock, for instance, forwards to DeleteBlockJ.
    /// </summary>
    internal static unsafe void ReleaseDcBlock(ReleaseBlockC* self) {
        if (*(long*)self != 0L) {
            DeleteBlockC(self);
        }
    }
    internal static unsafe void ReleaseDdBlock(ReleaseBlockDd* self) {
        if (*(long*)self != 0L) {
            DeleteBlockDd(self);
        }
    }
    internal static unsafe void ReleaseDeBlock(ReleaseBlockDe* self) {
        if (*(long*)self != 0L) {
            DeleteBlockDe(self);
        }
    }
    internal static unsafe void ReleaseDgBlock(ReleaseBlockG* self) {
        if (*(long*)self != 0L) {
            DeleteBlockJ((ReleaseBlockJ*)self);
        }
    }
    internal static unsafe void ReleaseDhBlock(ReleaseBlockH* self) {
        if (*(long*)self != 0L) {
            DeleteBlockK((ReleaseBlockK*)self);
        }
    }
    internal static unsafe void ReleaseDiBlock(ReleaseBlockI* self) {
        if (*(long*)self != 0L) {
            DeleteBlockL((ReleaseBlockL*)self);
        }
    }
    internal static unsafe void ReleaseDjBlock(ReleaseBlockJ* self) {
        if (*(long*)self != 0L) {
            DeleteBlockJ(self);
        }
    }
    internal static unsafe void ReleaseDkBlock(ReleaseBlockK* self) {
        if (*(long*)self != 0L) {
            DeleteBlockK(self);
        }
    }
    internal static unsafe void ReleaseDlBlock(ReleaseBlockL* self) {
        if (*(long*)self != 0L) {
            DeleteBlockL(self);
        }
    }
    /// <summary>
    /// fromStretchReactor is static state shared by every caller in the process. Code that sets it
    /// should restore it once the operation it marks has finished.
    /// </summary>
    internal static int GetFromStretchReactor() {
        return fromStretchReactor;
    }
    /// <summary>
    /// Returns the value just stored, so the call can be used directly inside a condition.
    /// </summary>
    internal static int SetFromStretchReactor(int stretch) {
        fromStretchReactor = stretch;
        return stretch;
    }
    /// <summary>
    /// Opens for read and asks the wrapper for a transformed copy in ent. self is not modified.
    /// </summary>
    internal static unsafe Acad.ErrorStatus UpdateMapsContainerXform(MapsContainer* self, AcGeMatrix3d* xform, AcDbEntity** ent) {
        AssertReadEnabled((AcDbObject*)self);
        return TransformMapsWrapper((MapsWrapper*)self, xform, ent);
    }
    internal static unsafe void ReleaseDyBlock(ReleaseBlockY* self) {
        if (*(long*)self != 0L) {
            DeleteBlockFb((ReleaseBlockFb*)self);
        }
    }
    internal static unsafe void ReleaseEaBlock(ReleaseBlockEa* self) {
        if (*(long*)self != 0L) {
            DeleteBlockFc((ReleaseBlockFc*)self);
        }
    }
    internal static unsafe void ReleaseEcBlock(ReleaseBlockEc* self) {
        if (*(long*)self != 0L) {
            DeleteBlockFd((ReleaseBlockFd*)self);
        }
    }
    /// <summary>
    /// Unlike its neighbours, this wrapper frees through FreeHandleRecord, the same call
    /// ReleaseArchiveHandle uses.
    /// </summary>
    internal static unsafe void ReleaseEdBlock(ReleaseBlockEd* self) {
        if (*(long*)self != 0L) {
            FreeHandleRecord((HandleRecord*)self);
        }
    }
    /// <summary>
    /// All four DWG status queries ignore the filer and report 0.
    /// </summary>
    internal static unsafe int GetMapsContainerDwgInStatus(MapsContainer* self, AcDbDwgFiler* pfiler) {
        return 0;
    }
    internal static unsafe int GetMapsContainerDwgOutStatus(MapsContainer* self, AcDbDwgFiler* pfiler) {
        return 0;
    }
    internal static unsafe int GetMapsContainerDwgLoadStatus(MapsContainer* self, AcDbDwgFiler* pfiler) {
        return 0;
    }
    internal static unsafe int GetMapsContainerDwgSaveStatus(MapsContainer* self, AcDbDwgFiler* pfiler) {
        return 0;
    }
    /// <summary>
    /// Every item query below works only on item 1 from GetItemStruct. When that item is null,
    /// startIndex and endIndex keep whatever the caller put in them.
    /// </summary>
    internal static unsafe void GetItemIndexRange(MapsContainer* self, int* startIndex, int* endIndex) {
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            GetItemStructIndexRange(item, startIndex, endIndex);
        }
    }
    /// <summary>
    /// Returns null when the container has no item 1. Otherwise atEnd and metalOnly pass unchanged
    /// to the item lookup.
    /// </summary>
    internal static unsafe ConnDef* GetConnDefAtEnd(MapsContainer* self, int atEnd, int metalOnly) {
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            return GetItemConnDefAtEnd(item, atEnd, metalOnly);
        }
        return null;
    }
    /// <summary>
    /// Folds any nonzero flag value into exactly 1, so callers can compare the result with 1. The
    /// second and third flag queries follow the same rule.
    /// </summary>
    internal static unsafe int HasFirstItemFlag(MapsContainer* self) {
        int result = 0;
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            if (GetItemFirstFlag(item) != 0) {
                result = 1;
            }
        }
        return result;
    }
    internal static unsafe int HasSecondItemFlag(MapsContainer* self) {
        int result = 0;
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            if (GetItemSecondFlag(item) != 0) {
                result = 1;
            }
        }
        return result;
    }
    internal static unsafe int HasThirdItemFlag(MapsContainer* self) {
        int result = 0;
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            if (GetItemThirdFlag(item) != 0) {
                result = 1;
            }
        }
        return result;
    }
    internal static unsafe void ResetLine3d(AcGeLine3d* self) {
        DestroyGeEntity3d((AcGeEntity3d*)self);
    }
    /// <summary>
    /// When item 1 is missing the nominal size is silently not applied and nothing reports the
    /// skip.
    /// </summary>
    internal static unsafe void SetItemNominalSize(MapsContainer* self, int endindex, MapReal* nomwidth, MapReal* nomDepth) {
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            SetItemStructNominalSize(item, endindex, nomwidth, nomDepth);
        }
    }
    /// <summary>
    /// An item that reports itself straight returns that result at once. Otherwise, with
    /// treatCouplerAsStraight nonzero, an item whose first flag is set also counts as straight (1).
    /// A missing item falls through to the coupler test, which then also sees no item and returns
    /// 0.
    /// </summary>
    internal static unsafe int IsItemStraight(MapsContainer* self, int treatCouplerAsStraight) {
        int result = 0;
        ItemStruct* item = GetItemStruct(self, 1);
        if (item != null) {
            result = IsItemStructStraight(item);
            if (result != 0) {
                return result;
            }
        }
        if (treatCouplerAsStraight != 0) {
            if (HasFirstItemFlag(self) != 0) {
                result = 1;
            }
        }
        return result;
    }
    internal static unsafe void ResetOpaqueRecord38(OpaqueRecord38* self) {
        FreeOpaqueRecord38(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord50(OpaqueRecord50* self) {
        FreeOpaqueRecord50(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord27(OpaqueRecord27* self) {
        FreeOpaqueRecord27(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord32(OpaqueRecord32* self) {
        FreeOpaqueRecord32(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord33(OpaqueRecord33* self) {
        FreeOpaqueRecord33(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord34(OpaqueRecord34* self) {
        FreeOpaqueRecord34(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord19(OpaqueRecord19* self) {
        FreeOpaqueRecord19(self);
    }
    internal static unsafe void ResetOpaqueRecord22(OpaqueRecord22* self) {
        FreeOpaqueRecord22(self);
    }
    internal static unsafe void ResetSlotDx(SlotDx* self) {
        FreeSlotDx(self, 0);
    }
    internal static unsafe void ResetHeaderBlock24(HeaderBlock24* self) {
        FreeHeaderBlock24(self);
    }
    internal static unsafe MapsContainer* IdentityMapsContainer(MapsContainer* self) {
        return self;
    }
    /// <summary>
    /// Exchanges the two ints in place through their pointers.
    /// </summary>
    internal static unsafe void SwapInts(int* Swap1, int* Swap2) {
        int temp = *Swap1;
        *Swap1 = *Swap2;
        *Swap2 = temp;
    }
    /// <summary>
    /// Ints are 4 bytes, so nBufLen 8 and nCount 3 give a 32-byte destination and a 12-byte source.
    /// </summary>
    internal static unsafe void CopyIntBuffer(int* pDest, ulong nBufLen, int* pSource, ulong nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer) {
        CheckIntCopy(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0ul) {
            if (bSameBuffer) {
                SafeMemMoveInts((void*)pDest, nBufLen * 4ul, (void*)pSource, nCount * 4ul);
            } else {
                SafeMemCopyInts((void*)pDest, nBufLen * 4ul, (void*)pSource, nCount * 4ul);
            }
        }
    }
    internal static unsafe void CheckIntCopy([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer, int* pDest, ulong nBufLen, int* pSource, ulong nCount) {
    }
    /// <summary>
    /// Grip data entries are pointers copied at 8 bytes each through the int-named move and copy
    /// helpers. nCount 2 moves 16 bytes.
    /// </summary>
    internal static unsafe void CopyGripDataBuffer(AcDbGripData** pDest, ulong nBufLen, AcDbGripData** pSource, ulong nCount, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer) {
        CheckGripDataCopy(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0ul) {
            if (bSameBuffer) {
                SafeMemMoveInts((void*)pDest, nBufLen * 8ul, (void*)pSource, nCount * 8ul);
            } else {
                SafeMemCopyInts((void*)pDest, nBufLen * 8ul, (void*)pSource, nCount * 8ul);
            }
        }
    }
    internal static unsafe void CheckGripDataCopy([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool bSameBuffer, AcDbGripData** pDest, ulong nBufLen, AcDbGripData** pSource, ulong nCount) {
    }
    internal static unsafe int GetMapsWrapperStatus(MapsWrapper* self) {
        return 0;
    }
    /// <summary>
    /// Planarity is never computed, and the plane and planarity outputs are left as they were.
    /// </summary>
    internal static unsafe Acad.ErrorStatus GetEntityPlanarityStatus(AcDbEntity* self, AcGePlane* plane, AcDb.Planarity* planarity) {
        return Acad.ErrorStatus.eNotApplicable;
    }
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsEntityUnsupported(AcDbEntity* self) {
        return false;
    }
    /// <summary>
    /// Opens for write, then defers to the wrapper's DXF reader, which asserts write access again
    /// before reading the entity fields.
    /// </summary>
    internal static unsafe Acad.ErrorStatus ReadMapsContainerDxf(MapsContainer* self, AcDbDxfFiler* pfiler) {
        AssertWriteEnabled((AcDbObject*)self, true, true);
        return ReadMapsWrapperDxf((MapsWrapper*)self, pfiler);
    }
    internal static unsafe void ReleaseVoidPointer(void* p) {
    }
    /// <summary>
    /// Forwards to the generic symbol-table lookup. With getErasedRecord true, erased entries can
    /// be returned as well.
    /// </summary>
    internal static unsafe Acad.ErrorStatus FindViewportRecord(AcDbViewportTable* self, char* entryName, AcDbObjectId* recordId, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool getErasedRecord) {
        return SymbolTableGetAt((AcDbSymbolTable*)self, entryName, recordId, getErasedRecord);
    }
    internal static unsafe void ResetDataBlock24(DataBlock24* self) {
        FreeDataBlock24(self);
    }
    internal static unsafe void ResetOpaqueRecord18(OpaqueRecord18* self) {
        FreeOpaqueRecord18(self);
    }
    internal static unsafe void ResetIdListBlock(IdListBlock* self) {
        FreeIdListBlock(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord26(OpaqueRecord26* self) {
        FreeOpaqueRecord26(self, 0);
    }
    internal static unsafe int GetMapsCadInfoTag(MapsCadInfo* self) {
        return -1987766896;
    }
    /// <summary>
    /// Same contract as the other bounded move helpers. Zero-size requests succeed before any
    /// pointer or capacity check.
    /// </summary>
    internal static unsafe int SafeMemMoveInts(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize) {
        if (_SourceSize == 0ul) {
            return 0;
        }
        if (_Destination == null) {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        if (_Source == null) {
            *_errno() = 22;
            _invalid_parameter_noinfo();
            return 22;
        }
        if (_DestinationSize < _SourceSize) {
            *_errno() = 34;
            _invalid_parameter_noinfo();
            return 34;
        }
        memmove(_Destination, _Source, _SourceSize);
        return 0;
    }
    internal static unsafe void LoadItemNum(ItemNum* self, DiskFile* df) {
        BeginDiskFileRead(df);
        LoadAnnotation((Annotation*)self, df);
    }
    internal static unsafe int GetItemNumTag(ItemNum* self) {
        return -1987766894;
    }
    internal static void RegisterDesignObjClasses() {
    }
    /// <summary>
    /// Design objects keep no fields of their own on file. Their DWG and DXF I/O go straight
    /// through the MapsWrapper routines.
    /// </summary>
    internal static unsafe Acad.ErrorStatus ReadMapDesignObjDwg(MapDesignObj* self, AcDbDwgFiler* pfiler) {
        return MapsWrapperDwgInFields((MapsWrapper*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus ReadMapDesignObjDxf(MapDesignObj* self, AcDbDxfFiler* pfiler) {
        return ReadMapsWrapperDxf((MapsWrapper*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus WriteMapDesignObjDxf(MapDesignObj* self, AcDbDxfFiler* pfiler) {
        return WriteMapsWrapperDxf((MapsWrapper*)self, pfiler);
    }
    /// <summary>
    /// Adds nothing when the design object is absent. The extra arguments passed are 0u and 0L.
    /// </summary>
    internal static unsafe void AddPointsToDesignObj(MapDesignObj* self, PointSet* pts) {
        DesignObj* designObj = GetDesignObj(self);
        if (designObj != null) {
            AddDesignObjPoints(designObj, pts, 0u, 0L);
        }
    }
    /// <summary>
    /// Modifies only when both the design object and newNode exist. The entity is opened for write
    /// before the insert, and graphics are flagged as modified afterwards so the change gets
    /// redrawn. If either pointer is null the result is 0 and no write assertion happens.
    /// </summary>
    internal static unsafe int InsertLineNode(MapDesignObj* self, LineNode* newNode, int nodePosIsAbs) {
        DesignObj* designObj;
        int result = 0;
        designObj = GetDesignObj(self);
        if (designObj != null && newNode != null) {
            AssertWriteEnabled((AcDbObject*)self, true, true);
            result = InsertDesignObjNode(designObj, newNode, nodePosIsAbs);
            RecordGraphicsModified((AcDbEntity*)self, true);
        }
        return result;
    }
    internal static unsafe Acad.ErrorStatus UpdateDesignObjXform(MapDesignObj* self, AcGeMatrix3d* xform, AcDbEntity** ent) {
        return Acad.ErrorStatus.eOk;
    }
    internal static unsafe Acad.ErrorStatus IntersectWithEntity(MapDesignObj* self, AcDbEntity* ent, AcDb.Intersect intType, PointBlock* points, int thisGsMarker, int otherGsMarker) {
        return EntityIntersectWith((AcDbEntity*)self, ent, intType, points, thisGsMarker, otherGsMarker);
    }
    internal static unsafe Acad.ErrorStatus IntersectWithPlane(MapDesignObj* self, AcDbEntity* ent, AcDb.Intersect intType, AcGePlane* projPlane, PointBlock* points, int thisGsMarker, int otherGsMarker) {
        return Acad.ErrorStatus.eOk;
    }
    internal static unsafe void DrawLineSection(MapDesignObj* self, AcGiCommonDraw* pMode, LineSection* pLine) {
    }
    /// <summary>
    /// Returns 0 without touching pLineIndexes when there is no design object. Otherwise the design
    /// object's count or status is passed back. GetFaceNodeIndexes follows the same pattern for
    /// nodes.
    /// </summary>
    internal static unsafe int GetFaceLineIndexes(MapDesignObj* self, Face3D* pFace, Point3D* pViewDir, OpaqueRecord21* pLineIndexes) {
        int result = 0;
        DesignObj* designObj = GetDesignObj(self);
        if (designObj != null) {
            result = GetDesignObjFaceLines(designObj, pFace, pViewDir, pLineIndexes);
        }
        return result;
    }
    internal static unsafe int GetFaceNodeIndexes(MapDesignObj* self, Face3D* pFace, Point3D* pViewDir, OpaqueRecord21* pNodeIndexes) {
        int result = 0;
        DesignObj* designObj = GetDesignObj(self);
        if (designObj != null) {
            result = GetDesignObjFaceNodes(designObj, pFace, pViewDir, pNodeIndexes);
        }
        return result;
    }
    internal static unsafe void ResetOpaqueRecord39(OpaqueRecord39* self) {
        FreeOpaqueRecord39(self, 0);
    }
    internal static unsafe void ResetOpaqueRecord16(OpaqueRecord16* self) {
        FreeOpaqueRecord16(self);
    }
    internal static unsafe MapDesignObj* IdentityMapDesignObj(MapDesignObj* self) {
        return self;
    }
    internal static unsafe int GetMapsWrapperTag(MapsWrapper* self) {
        return 0;
    }
    internal static unsafe void ReleaseHandlePointer(void* p) {
    }
    /// <summary>
    /// The attribute flags come from the base entity's setAttributes on the same object.
    /// </summary>
    internal static unsafe uint GetDrawableTraitsFlags(MapsWrapper* self, AcGiDrawableTraits* pTrait) {
        return EntitySetAttributes((AcDbObject*)self, pTrait);
    }
    /// <summary>
    /// The wrapper DXF pair enforces access: reading needs write access because it changes the
    /// entity, and writing needs only read access.
    /// </summary>
    internal static unsafe Acad.ErrorStatus ReadMapsWrapperDxf(MapsWrapper* self, AcDbDxfFiler* pfiler) {
        AssertWriteEnabled((AcDbObject*)self, true, true);
        return EntityDxfInFields((AcDbEntity*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus WriteMapsWrapperDxf(MapsWrapper* self, AcDbDxfFiler* pfiler) {
        AssertReadEnabled((AcDbObject*)self);
        return EntityDxfOutFields((AcDbEntity*)self, pfiler);
    }
    [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
    internal static unsafe bool IsMapsWrapperWorldDrawn(MapsWrapper* self, AcGiWorldDraw* mode) {
        return EntityWorldDraw((AcDbObject*)self, mode);
    }
    internal static unsafe Acad.ErrorStatus GetMapsWrapperExtents(MapsWrapper* self, AcDbExtents* extents) {
        return EntityGetGeomExtents((AcDbEntity*)self, extents);
    }
    /// <summary>
    /// A transformed copy is written to ent, and the wrapper itself stays unchanged.
    /// </summary>
    internal static unsafe Acad.ErrorStatus TransformMapsWrapper(MapsWrapper* self, AcGeMatrix3d* xform, AcDbEntity** ent) {
        return EntityGetTransformedCopy((AcDbEntity*)self, xform, ent);
    }
    internal static unsafe Acad.ErrorStatus GetMapsWrapperGripPoints(MapsWrapper* self, PointBlock* gripPoints, SlotDx* osnapModes, SlotDx* geomIds) {
        return EntityGetGripPoints((AcDbEntity*)self, gripPoints, osnapModes, geomIds);
    }
    internal static unsafe Acad.ErrorStatus MoveMapsWrapperGrips(MapsWrapper* self, SlotDx* indices, AcGeVector3d* offset) {
        return EntityMoveGripPointsAt((AcDbEntity*)self, indices, offset);
    }
    internal static unsafe void ReleaseHandleBlock(void* p) {
    }
    /// <summary>
    /// Closes the entity through its AcDbObject base, so it must not be used after this call.
    /// </summary>
    internal static unsafe void CloseEntityObject(AcDbEntity* self) {
        CloseObject((AcDbObject*)self);
    }
    internal static unsafe void ResetMslMap(MSLMapWrapper* self) {
    }
    internal static unsafe void FinishMslMap(MSLMapWrapper* self) {
    }
    internal static unsafe void DisposeMslMap(MSLMapWrapper* self) {
    }
    internal static unsafe void DrawMslMap(MSLMapWrapper* self, AcGiViewportDraw* vport) {
    }
    /// <summary>
    /// The MSL map wrapper reuses the MapsWrapper DWG and DXF routines without adding its own
    /// fields.
    /// </summary>
    internal static unsafe Acad.ErrorStatus ReadMslMapDwg(MSLMapWrapper* self, AcDbDwgFiler* pfiler) {
        return MapsWrapperDwgInFields((MapsWrapper*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus WriteMslMapDwg(MSLMapWrapper* self, AcDbDwgFiler* pfiler) {
        return MapsWrapperDwgOutFields((MapsWrapper*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus ReadMslMapDxf(MSLMapWrapper* self, AcDbDxfFiler* pfiler) {
        return ReadMapsWrapperDxf((MapsWrapper*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus WriteMslMapDxf(MSLMapWrapper* self, AcDbDxfFiler* pfiler) {
        return WriteMapsWrapperDxf((MapsWrapper*)self, pfiler);
    }
    internal static unsafe Acad.ErrorStatus GetMslMapStretchStatus(MSLMapWrapper* self, PointBlock* stretchPoints) {
        return Acad.ErrorStatus.eOk;
    }
    /// <summary>
    /// Requires the object to be open for write, yet moves no grips and always returns eOk.
    /// </summary>
    internal static unsafe Acad.ErrorStatus MoveMslMapGrips(MSLMapWrapper* self, SlotDx* indices, AcGeVector3d* offset) {
        AssertWriteEnabled((AcDbObject*)self, true, true);
        return Acad.ErrorStatus.eOk;
    }
    internal static unsafe Acad.ErrorStatus TransformMslMap(MSLMapWrapper* self, AcGeMatrix3d* xform, AcDbEntity** ent) {
        return Acad.ErrorStatus.eOk;
    }
    internal static unsafe Acad.ErrorStatus GetMslMapExtents(MSLMapWrapper* self, AcDbExtents* extents) {
        return Acad.ErrorStatus.eOk;
    }
    internal static unsafe MSLMapWrapper* IdentityMslMap(MSLMapWrapper* self) {
        return self;
    }
    internal static unsafe void ReleaseMslHandle(void* p) {
    }
    internal static unsafe int ConnectOvalItems(OvalConn* self, ItemStruct* item, AcGeVector3d* xAxis, AcGeVector3d* yAxis, int openEnd, OpaqueRecord24* newEnts) {
        return 0;
    }
    /// <summary>
    /// Frees offset through DestroyPoint3D and returns 0. No geometry is drawn and no other
    /// argument is read.
    /// </summary>
    internal static unsafe int DrawFishPlateRectConn(FishPlateRectConn* self, AcGiViewportDraw* pV, Point3D* offset, int layerColour, AcDbObjectId lineTypeId, int notused1, MapReal* notused2, MapReal* notused3, int plotting, int Create2D, int DrawFlange, AcDbObjectId LayerId, int asHidden) {
        DestroyPoint3D(offset);
        return 0;
    }
    internal static unsafe int ConnectRectItems(RectConn* self, ItemStruct* item, AcGeVector3d* xAxis, AcGeVector3d* yAxis, int openEnd, OpaqueRecord24* newEnts) {
        return 0;
    }
}
