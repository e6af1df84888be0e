/*
 * Thin static helpers that sit between managed code and a native CAD host, built almost entirely
 * on raw pointers into native memory. Most of them fall into a few groups: host prompt wrappers,
 * native list and record teardown, indexed slot accessors, tolerance-based arithmetic on MapReal
 * values, and design-object lookup and update through a CadDesignInterface. MapReal, AcDbObjectId
 * and AcDbHandle are each read and written as a single 8-byte word. Equality and ordering on
 * MapReal use a fixed 1e-9 tolerance. The design-object methods that modify state bracket their
 * work between UpdateLabelIDWithVerify and UpdateLabelIDDone, and they close every object they
 * open before returning.
 */
using System.Runtime.InteropServices;

internal unsafe partial class Module1
{
    /// <summary>
    /// Zeroing the 8-byte id word produces exactly the value that IsNullObjectId tests for. The
    /// same pointer is returned so calls can be chained.
    /// </summary>
    internal static unsafe AcDbObjectId* ClearObjectId(AcDbObjectId* self)
    {
        *(long*)self = 0L;
        return self;
    }
    /// <summary>
    /// Copies the whole 8-byte id word; ObjectIdEquals compares this same word.
    /// </summary>
    internal static unsafe AcDbObjectId* CopyObjectId(AcDbObjectId* self, AcDbObjectId* source)
    {
        *(long*)self = *(long*)source;
        return self;
    }
    /// <summary>
    /// A MapReal is treated as one double at its address, so assignment is a single 8-byte store
    /// that returns self for chaining.
    /// </summary>
    internal static unsafe MapReal* AssignReal(MapReal* self, MapReal* other)
    {
        *(double*)self = *(double*)other;
        return self;
    }
    /// <summary>
    /// Same store as SetReal: the raw double replaces the previous value with no tolerance
    /// snapping.
    /// </summary>
    internal static unsafe MapReal* AssignRealValue(MapReal* self, double val)
    {
        *(double*)self = val;
        return self;
    }
    /// <summary>
    /// The int buffer length is widened to ulong for the host call, so a negative bufLen would
    /// become a huge unsigned size; pass the true capacity of result in characters.
    /// </summary>
    internal static unsafe int MapacedGetKword(char* prompt, char* result, int bufLen)
    {
        return acedGetKword(prompt, result, (ulong)bufLen);
    }
    /// <summary>
    /// crOnly and the buffer length are passed through unchanged; the same length rule as
    /// MapacedGetKword applies.
    /// </summary>
    internal static unsafe int MapacedGetString(int crOnly, char* prompt, char* result, int bufLen)
    {
        return acedGetString(crOnly, prompt, result, (ulong)bufLen);
    }
    /// <summary>
    /// pt may name a base point and result receives the picked point; both are arrays of doubles
    /// owned by the caller.
    /// </summary>
    internal static unsafe int MapacedGetPoint(double* pt, char* prompt, double* result)
    {
        return acedGetPoint(pt, prompt, result);
    }
    internal static unsafe int MapacedGetInt(char* prompt, int* result)
    {
        return acedGetInt(prompt, result);
    }
    internal static unsafe int MapacedGetReal(char* prompt, double* result)
    {
        return acedGetReal(prompt, result);
    }
    /// <summary>
    /// acedInitGet settings apply to the next acedGetXxx call, so call this immediately before the
    /// Mapaced getter it is meant to configure.
    /// </summary>
    internal static unsafe int MapacedInitGet(int val, char* keyWordList)
    {
        return acedInitGet(val, keyWordList);
    }
    internal static void DoNothing()
    {
    }
    /// <summary>
    /// The interface pointer is cast without a check, so a null result comes back as null.
    /// </summary>
    internal static unsafe AppEntry* GetAppVar()
    {
        return (AppEntry*)GetAppInterface();
    }
    /// <summary>
    /// bOut starts at 1, so archive mode is reported whenever the service cannot be obtained; only
    /// a present service can answer 0.
    /// </summary>
    internal static unsafe int IsArchive()
    {
        int bOut = 1;
        CadductService* cadductServiceObject = GetCadductService();
        if (cadductServiceObject != null)
        {
            bOut = IsHostRunningAsArchive(cadductServiceObject);
        }
        return bOut;
    }
    internal static unsafe void ArxDbArchiveDeconstructor()
    {
        // Afiller() is evaluated twice, once for the null test and once for the argument; the
        // second argument 0L is passed unchanged.
        if (Afiller() != null)
        {
            DestroyFiller(Afiller(), 0L);
        }
    }
    /// <summary>
    /// ClearItems and ResetItems both pass 0 as the extra argument but call different native
    /// routines, so they are not interchangeable.
    /// </summary>
    internal static unsafe void ClearItems(ItemArray* self)
    {
        DestroyItemArray(self, 0);
    }
    internal static unsafe void ResetItems(ItemArray* self)
    {
        ResetItemArray(self, 0);
    }
    /// <summary>
    /// Both arguments are ignored, and every activation triggers the same UpdateTitleBarText(1)
    /// call, whichever document is passed.
    /// </summary>
    internal static unsafe void RefreshTitleBar(AsdkDataManager* self, AcApDocument* pActivatedDoc)
    {
        UpdateTitleBarText(1);
    }
    internal static unsafe void ClearBuffer(CharBuffer* self)
    {
        DestroyCharBuffer(self, 0);
    }
    /// <summary>
    /// Empty callback bodies mean these reactor, object and filter notifications are accepted and
    /// then dropped.
    /// </summary>
    internal static unsafe void NoOpDocReactor(AcApDocManagerReactor* self)
    {
    }
    internal static unsafe void NoOpObject(AcRxObject* self)
    {
    }
    /// <summary>
    /// Inverts IsFillerActive: a result of 0 gives 1, and any nonzero result gives 0.
    /// </summary>
    internal static unsafe int IsFillerIdle(BaseFiller* self)
    {
        int result;
        if (IsFillerActive(self) == 0)
        {
            result = 1;
        }
        else
        {
            result = 0;
        }
        return result;
    }
    internal static unsafe void NoOpPointFilter(AcEdInputPointFilter* self)
    {
    }
    /// <summary>
    /// Each ClearNativeListN forwards to its own Destroy routine with a second argument of 0;
    /// DisposeNativeListSeven below takes no second argument.
    /// </summary>
    internal static unsafe void ClearNativeListOne(NativeListOne* self)
    {
        DestroyNativeListOne(self, 0);
    }
    internal static unsafe void ClearNativeListTwo(NativeListTwo* self)
    {
        DestroyNativeListTwo(self, 0);
    }
    internal static unsafe void ClearNativeListThree(NativeListThree* self)
    {
        DestroyNativeListThree(self, 0);
    }
    internal static unsafe void ClearNativeListFour(NativeListFour* self)
    {
        DestroyNativeListFour(self, 0);
    }
    internal static unsafe void ClearNativeListFive(NativeListFive* self)
    {
        DestroyNativeListFive(self, 0);
    }
    internal static unsafe void ClearNativeListSix(NativeListSix* self)
    {
        DestroyNativeListSix(self, 0);
    }
    internal static unsafe void DisposeNativeListSeven(NativeListSeven* self)
    {
        DestroyNativeListSeven(self);
    }
    /// <summary>
    /// Returns a pointer into the array's own storage, so writing through it changes the stored
    /// value.
    /// </summary>
    internal static unsafe MapReal* GetRealAt(RealArray* self, int which)
    {
        return GetRealSlot(self, which);
    }
    /// <summary>
    /// Only the two pointer variables are exchanged; the arrays they point to are not touched.
    /// </summary>
    internal static unsafe void SwapDbPointers(RealArray** Swap1, RealArray** Swap2)
    {
        RealArray* temp = *Swap1;
        *Swap1 = *Swap2;
        *Swap2 = temp;
    }
    /// <summary>
    /// On a tie, first is returned, because the test is strict.
    /// </summary>
    internal static int MaxInt(int first, int second)
    {
        int result;
        if (first < second)
        {
            result = second;
        }
        else
        {
            result = first;
        }
        return result;
    }
    /// <summary>
    /// Negative zero is not less than 0.0, so it is returned as is; NaN fails the test and is also
    /// returned unchanged.
    /// </summary>
    internal static double AbsDouble(double val)
    {
        double result;
        if (val < 0.0)
        {
            result = -val;
        }
        else
        {
            result = val;
        }
        return result;
    }
    /// <summary>
    /// Chooses between the two values with the 1e-9 tolerance, then copies the chosen double into
    /// result.
    /// </summary>
    internal static unsafe MapReal* MaxReal(MapReal* result, MapReal* first, MapReal* second)
    {
        double firstValue = *(double*)first;
        double secondValue = *(double*)second;
        MapReal* chosen;
        // first wins unless second exceeds it by at least 1e-9. For example, first=1.0 and
        // second=1.0000000005 selects first, while second=1.00000001 selects second.
        if (firstValue == secondValue || firstValue > secondValue - 0.000000001)
        {
            chosen = first;
        }
        else
        {
            chosen = second;
        }
        *(double*)result = *(double*)chosen;
        return result;
    }
    /// <summary>
    /// Mirror of MaxReal: first wins unless it exceeds second by at least 1e-9, so near-ties keep
    /// first.
    /// </summary>
    internal static unsafe MapReal* MinReal(MapReal* result, MapReal* first, MapReal* second)
    {
        double firstValue = *(double*)first;
        double secondValue = *(double*)second;
        MapReal* chosen;
        if (firstValue == secondValue || firstValue < secondValue + 0.000000001)
        {
            chosen = first;
        }
        else
        {
            chosen = second;
        }
        *(double*)result = *(double*)chosen;
        return result;
    }
    internal static unsafe void SwapContainers(MapsContainer** Swap1, MapsContainer** Swap2)
    {
        MapsContainer* temp = *Swap1;
        *Swap1 = *Swap2;
        *Swap2 = temp;
    }
    /// <summary>
    /// other is ignored, and self is returned unchanged.
    /// </summary>
    internal static unsafe AcEdInputPointFilter* FilterIdentity(AcEdInputPointFilter* self, AcEdInputPointFilter* other)
    {
        return self;
    }
    /// <summary>
    /// None of the 29 parameters is read or written, including the bool and point out-parameters,
    /// and eOk is always returned.
    /// </summary>
    internal static unsafe Acad.ErrorStatus PointFilterStub(AcEdInputPointFilter* param0, bool* param1, AcGePoint3d* param2, bool* param3, bool* param4, char** param5, bool* param6, AcGiViewportDraw* param7, AcApDocument* param8, [MarshalAs(UnmanagedType.U1)] bool param9, int param10, AcGePoint3d* param11, AcGePoint3d* param12, AcGePoint3d* param13, AcGePoint3d* param14, AcGePoint3d* param15, AcDb.OsnapMask param16, HostRecordTwo* param17, AcDb.OsnapMask param18, HostRecordTwo* param19, ObjectIdArray* param20, HostRecordOne* param21, HostRecordNine* param22, ObjectIdArray* param23, HostRecordOne* param24, HostRecordNine* param25, HostRecordFour* param26, AcGePoint3d* param27, char* param28)
    {
        return Acad.ErrorStatus.eOk;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealGreaterOrEqual(MapReal* self, MapReal* other)
    {
        // True when value is at least otherValue minus 1e-9. For example, 0.9999999995 against 1.0
        // is true.
        double value = *(double*)self;
        double otherValue = *(double*)other;
        // The exact-equality test is needed for infinities: infinity minus 1e-9 is still infinity,
        // so only == makes two equal infinities compare true.
        return value == otherValue || value > otherValue - 0.000000001;
    }
    internal static unsafe void ClearEntities(EntityArray* self)
    {
        DestroyEntityArray(self, 0);
    }
    internal static unsafe void ResetEntities(EntityArray* self)
    {
        ResetEntityArray(self, 0);
    }
    /// <summary>
    /// result receives value plus scalar; result may be the same MapReal as value.
    /// </summary>
    internal static unsafe MapReal* AddScalarInto(MapReal* result, double scalar, MapReal* value)
    {
        *(double*)result = *(double*)value + scalar;
        return result;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealEqualValue(MapReal* self, double other)
    {
        double value = *(double*)self;
        // True inside the open band (other - 1e-9, other + 1e-9) or on exact equality. For
        // example, 2.0000000005 against 2.0 is true.
        return value == other || (value > other - 0.000000001 && value < other + 0.000000001);
    }
    /// <summary>
    /// Adds the raw double in place with no snapping of tiny results to zero.
    /// </summary>
    internal static unsafe MapReal* AddScalarToReal(MapReal* self, double val)
    {
        *(double*)self = *(double*)self + val;
        return self;
    }
    internal static unsafe void ClearPoint3DArray(Point3DArray* self)
    {
        DestroyPoint3DArray(self);
    }
    /// <summary>
    /// result = value * scalar, written through result and returned.
    /// </summary>
    internal static unsafe MapReal* MultiplyScalarInto(MapReal* result, double scalar, MapReal* value)
    {
        *(double*)result = *(double*)value * scalar;
        return result;
    }
    /// <summary>
    /// In-place product: self becomes other * self.
    /// </summary>
    internal static unsafe MapReal* MultiplyRealInPlace(MapReal* self, MapReal* other)
    {
        *(double*)self = *(double*)other * *(double*)self;
        return self;
    }
    /// <summary>
    /// The roles of the arguments differ from the name order: result = value * self, and self is
    /// not modified.
    /// </summary>
    internal static unsafe MapReal* MultiplyRealInto(MapReal* self, MapReal* result, MapReal* value)
    {
        *(double*)result = *(double*)value * *(double*)self;
        return result;
    }
    /// <summary>
    /// The operand order is reversed from the name: result = scalar - value. For example, scalar 10
    /// and value 3 give 7.
    /// </summary>
    internal static unsafe MapReal* SubtractFromScalar(MapReal* result, double scalar, MapReal* value)
    {
        *(double*)result = scalar - *(double*)value;
        return result;
    }
    /// <summary>
    /// result = self / divisor. A zero divisor follows IEEE rules and yields infinity or NaN rather
    /// than an exception.
    /// </summary>
    internal static unsafe MapReal* DivideRealInto(MapReal* self, MapReal* result, MapReal* divisor)
    {
        *(double*)result = *(double*)self / *(double*)divisor;
        return result;
    }
    /// <summary>
    /// Returns a pointer into the array's storage, as GetRealAt does.
    /// </summary>
    internal static unsafe Point3D* GetPoint3DAt(Point3DArray* self, int which)
    {
        return GetPoint3DSlot(self, which);
    }
    /// <summary>
    /// self becomes other + self in place.
    /// </summary>
    internal static unsafe MapReal* AddRealToReal(MapReal* self, MapReal* other)
    {
        *(double*)self = *(double*)other + *(double*)self;
        return self;
    }
    /// <summary>
    /// result = value + self, leaving self unchanged.
    /// </summary>
    internal static unsafe MapReal* AddRealInto(MapReal* self, MapReal* result, MapReal* value)
    {
        *(double*)result = *(double*)value + *(double*)self;
        return result;
    }
    /// <summary>
    /// Converts to int by truncating toward zero after nudging the value 1e-9 away from zero, so
    /// results that are a hair below a whole number land on it.
    /// </summary>
    internal static unsafe int RoundToInt(MapReal* self)
    {
        double value = *(double*)self;
        long result;
        // A value exactly equal to int.MaxValue is converted with no nudge.
        if (value == int.MaxValue)
        {
            result = (long)value;
        }
        else if (value < 0.0)
        {
            // For example, -2.9999999995 becomes -3.0000000005 and truncates to -3, while -2.5
            // gives -2.
            result = (long)(value - 0.000000001);
        }
        else
        {
            // For example, 2.9999999995 becomes 3.0000000005 and gives 3, while 2.5 gives 2; the
            // nudge does not round halves.
            result = (long)(value + 0.000000001);
        }
        return (int)result;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealLessOrEqual(MapReal* self, MapReal* other)
    {
        double value = *(double*)self;
        double otherValue = *(double*)other;
        // True when value is no more than otherValue plus 1e-9. For example, 1.0000000005 against
        // 1.0 is true.
        return value == otherValue || value < otherValue + 0.000000001;
    }
    /// <summary>
    /// Returns the raw double with no tolerance applied.
    /// </summary>
    internal static unsafe double ReadReal(MapReal* self)
    {
        return *(double*)self;
    }
    /// <summary>
    /// self becomes self - other in place.
    /// </summary>
    internal static unsafe MapReal* SubtractRealInPlace(MapReal* self, MapReal* other)
    {
        *(double*)self = *(double*)self - *(double*)other;
        return self;
    }
    /// <summary>
    /// result = self - value; self is unchanged.
    /// </summary>
    internal static unsafe MapReal* SubtractRealInto(MapReal* self, MapReal* result, MapReal* value)
    {
        *(double*)result = *(double*)self - *(double*)value;
        return result;
    }
    internal static unsafe MapReal* SetReal(MapReal* self, double val)
    {
        *(double*)self = val;
        return self;
    }
    /// <summary>
    /// Negates in place, snapping near-zero values to an exact 0.0.
    /// </summary>
    internal static unsafe MapReal* NegateReal(MapReal* self)
    {
        double value = *(double*)self;
        // A value equal to int.MaxValue is negated directly and returns early.
        if (value == int.MaxValue)
        {
            *(double*)self = -value;
            return self;
        }
        // Values within 1e-9 of zero are stored as +0.0, so negating never produces -0.0 or a tiny
        // residue. For example, 5e-10 becomes 0.0.
        if (value > -0.000000001 && value < 0.000000001)
        {
            *(double*)self = 0.0;
        }
        else
        {
            *(double*)self = -value;
        }
        return self;
    }
    /// <summary>
    /// ComputeAbsolute takes its arguments in the order (value, result), the reverse of this
    /// method's; result is returned for chaining.
    /// </summary>
    internal static unsafe MapReal* Abs(MapReal* result, MapReal* value)
    {
        ComputeAbsolute(value, result);
        return result;
    }
    internal static unsafe void ClearNativeListTwentyThree(NativeListTwentyThree* self)
    {
        DestroyNativeListTwentyThree(self);
    }
    internal static unsafe void ClearRealArray(RealArray* self)
    {
        DestroyRealArray(self);
    }
    internal static unsafe void ClearNativeListTwentyFour(NativeListTwentyFour* self)
    {
        DestroyNativeListTwentyFour(self);
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealEqual(MapReal* self, MapReal* other)
    {
        // Same banded equality as IsRealEqualValue, with the right-hand side read from a MapReal.
        double value = *(double*)self;
        double otherValue = *(double*)other;
        return value == otherValue || (value > otherValue - 0.000000001 && value < otherValue + 0.000000001);
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealLess(MapReal* self, MapReal* other)
    {
        // Strict: true only when value is below otherValue by more than 1e-9. For example,
        // 0.9999999995 against 1.0 is false.
        double value = *(double*)self;
        double otherValue = *(double*)other;
        return value != otherValue && value < otherValue - 0.000000001;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealGreater(MapReal* self, MapReal* other)
    {
        // Strict: true only when value exceeds otherValue by more than 1e-9.
        double value = *(double*)self;
        double otherValue = *(double*)other;
        return value != otherValue && value > otherValue + 0.000000001;
    }
    /// <summary>
    /// Always returns 1, whatever object is passed.
    /// </summary>
    internal static unsafe int BendFillFlag(BendFillObject* self)
    {
        return 1;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealNonZero(MapReal* self)
    {
        // True when |value| exceeds 1e-9. NaN fails both comparisons and returns false.
        double value = *(double*)self;
        return value > 0.000000001 || value < -0.000000001;
    }
    /// <summary>
    /// Only capability codes 1 and 2 return 1; every other code returns 0.
    /// </summary>
    internal static unsafe int IsBasicCapability(CadDesignInterface* self, int capability)
    {
        int result = 0;
        if (capability == 1 || capability == 2)
        {
            result = 1;
        }
        return result;
    }
    internal static unsafe void ClearCutRun(CutRunParams* self)
    {
        // The record is released as a MapText, so CutRunParams must be laid out so that this cast
        // is valid.
        DestroyMapText((MapText*)self);
    }
    /// <summary>
    /// The object is removed only after a successful label-id update starts, and listeners are
    /// notified while the object is still open.
    /// </summary>
    internal static unsafe void RemoveDesignObject(CadDesignInterface* self, UniqueId* id)
    {
        // UpdateLabelIDDone runs only when this call succeeds, so each begin has exactly one
        // matching done.
        if (UpdateLabelIDWithVerify(self, 1) != 0)
        {
            MapDesignObj* mapDesignObj = MapDesignObject(self, id, 1, 1);
            if (mapDesignObj != null)
            {
                DesignObj* designObjectFromId = MapDesignObjectToDesignObject(mapDesignObj);
                // OnDesignChanging fires before Close, so listeners see the object before it is
                // released.
                InvokeOnDesignChanging1((DesignInterface*)self, designObjectFromId);
                Close((AcDbObject*)mapDesignObj);
            }
            UpdateLabelIDDone(self);
        }
    }
    /// <summary>
    /// Returns 1 on every path, including when verification fails or no object is found, so callers
    /// cannot detect failure from the result.
    /// </summary>
    internal static unsafe int ReplaceDesignObject(CadDesignInterface* self, UniqueId* id)
    {
        int result;
        if (UpdateLabelIDWithVerify(self, 1) == 0)
        {
            result = 1;
        }
        else
        {
            MapDesignObj* mapDesignObj = MapDesignObject(self, id, 1, 1);
            if (mapDesignObj != null)
            {
                // The object is closed before the label update, and the design object is resolved
                // from the same pointer afterwards.
                Close((AcDbObject*)mapDesignObj);
                UpdateLabel(self);
                DesignObj* designInterface = MapDesignObjectToDesignObject(mapDesignObj);
                if (designInterface != null)
                {
                    // OnDesignChanged fires only when the design object resolves and IsInvalid
                    // reports 0.
                    if (IsInvalid(designInterface) == 0)
                    {
                        InvokeOnDesignChanged1((DesignInterface*)self, designInterface);
                    }
                }
                // UpdateLabel and UpdateLabelDone are paired inside the found branch, nested
                // within the label-id bracket.
                UpdateLabelDone(self);
            }
            UpdateLabelIDDone(self);
            result = 1;
        }
        return result;
    }
    /// <summary>
    /// The job attached to the design interface takes precedence; the current job is used only when
    /// none is attached.
    /// </summary>
    internal static unsafe FabricationJob* GetJobOrCurrent(CadDesignInterface* self)
    {
        FabricationJob* fabricationJob = GetFabricationJobFromDesignInterface((DesignInterface*)self);
        if (fabricationJob == null)
        {
            fabricationJob = GetCurrentPMJob();
        }
        return fabricationJob;
    }
    internal static unsafe DesignObj* FindDesignObject(CadDesignInterface* self, UniqueId* id)
    {
        DesignObj* designObj = null;
        // Passes 0 where the modifying methods pass 1, and returns null when verification fails.
        if (UpdateLabelIDWithVerify(self, 0) == 0)
        {
            designObj = null;
        }
        else
        {
            MapDesignObj* mapDesignObj = MapDesignObject(self, id, 0, 1);
            if (mapDesignObj != null)
            {
                designObj = MapDesignObjectToDesignObject(mapDesignObj);
                // The design-object pointer is taken before Close and returned afterwards.
                Close((AcDbObject*)mapDesignObj);
            }
            UpdateLabelIDDone(self);
        }
        return designObj;
    }
    /// <summary>
    /// A null item returns 0 without calling the host; otherwise the host's result is returned as
    /// is.
    /// </summary>
    internal static unsafe int AddItem(CadDesignInterface* self, ItemStruct* pItem)
    {
        int result;
        if (pItem == null)
        {
            result = 0;
        }
        else
        {
            result = AddItemToDesign(self, pItem);
        }
        return result;
    }
    internal static unsafe ItemStruct* FindItem(CadDesignInterface* self, UniqueId* id)
    {
        ItemStruct* item = null;
        // A null unique id returns null before any job or database lookup.
        if (IsNullUID(id) != 0)
        {
            item = null;
        }
        else
        {
            FabricationJob* currentPMJob = GetFabricationJobFromDesignInterface((DesignInterface*)self);
            if (currentPMJob != null)
            {
                // When the interface has a job, the item comes from that job, with -1 passed as
                // the third argument.
                item = GetItemFromJob(currentPMJob, id, -1);
            }
            else
            {
                // Fallback with no job: the container is looked up by id, filled from the
                // database, copied, and then closed, so the returned item is a copy that outlives
                // the container.
                MapsContainer* cont = GetContainerFromId(id, 0, 0);
                if (cont != null)
                {
                    MapsContainerFillItemFromDB(cont);
                    item = CreateItemCopy(cont, 1);
                    Close((AcDbObject*)cont);
                }
            }
        }
        return item;
    }
    internal static unsafe void RemoveService(CadDesignInterface* self, int serviceId)
    {
        // Does nothing when AFill is null; otherwise it calls CADFillAddService with 1 and null as
        // the last arguments.
        if (AFill != null)
        {
            CADFillAddService(AFill, serviceId, 1, null);
        }
    }
    internal static unsafe int PromptForIds(CadDesignInterface* self, UniqueIdArray* idList, char* pPromptText)
    {
        int result = 0;
        // Returns 0 without prompting when AFill is null; otherwise it returns whatever
        // CADFillPickId returns.
        if (AFill != null)
        {
            result = CADFillPickId(AFill, idList, pPromptText);
        }
        return result;
    }

    /// <summary>
    /// Remaps individual bits from one flag set to another: 1→1, 2→512, 16→2, 64→8, 4096→32; all
    /// other bits are dropped. For example, 18 (2|16) becomes 514, and 0 returns 0.
    /// </summary>
    internal static unsafe int ConvertSnapFlags(CadDesignInterface* self, int camSnaps)
    {
        int flags = 0;
        if (camSnaps != 0)
        {
            if ((camSnaps & 1) != 0)
            {
                flags |= 1;
            }
            if ((camSnaps & 2) != 0)
            {
                flags |= 512;
            }
            if ((camSnaps & 16) != 0)
            {
                flags |= 2;
            }
            if ((camSnaps & 64) != 0)
            {
                flags |= 8;
            }
            if ((camSnaps & 4096) != 0)
            {
                flags |= 32;
            }
        }
        return flags;
    }
    internal static unsafe int ClearObjectFlag(CadDesignInterface* self, UniqueId* id)
    {
        // No label-id bracket is used here, unlike the other modifying methods. The object is
        // force-updated, then closed, and the method always returns 0.
        MapDesignObj* mapDesignObj = MapDesignObject(self, id, 1, 1);
        if (mapDesignObj != null)
        {
            ForceUpdate((AcDbObject*)mapDesignObj, true);
            Close((AcDbObject*)mapDesignObj);
        }
        return 0;
    }
    internal static unsafe int EraseDesignObject(CadDesignInterface* self, UniqueId* objectId)
    {
        int result = 0;
        // Returns 0 when verification fails, and 1 only when the object opened and was erased.
        if (UpdateLabelIDWithVerify(self, 1) == 0)
        {
            result = 0;
        }
        else
        {
            // Opens with flags 1 and 0, where the other modifying paths use 1 and 1.
            MapDesignObj* mapDesignObj = MapDesignObject(self, objectId, 1, 0);
            if (mapDesignObj != null)
            {
                result = 1;
                Erase((AcDbObject*)mapDesignObj, true, true);
                Close((AcDbObject*)mapDesignObj);
            }
            UpdateLabelIDDone(self);
        }
        return result;
    }
    /// <summary>
    /// Empty bodies: these MSL callbacks accept their arguments and do nothing.
    /// </summary>
    internal static unsafe void NoOpMslId(CadMSLInterface* self, UniqueId* id)
    {
    }
    internal static unsafe void NoOpMslObject(CadMSLInterface* self, MultipleServiceLineObj* obj)
    {
    }
    /// <summary>
    /// Always returns 0 and leaves elev and angle unwritten, so callers must not rely on them being
    /// set.
    /// </summary>
    internal static unsafe int ReturnZeroMsl(CadMSLInterface* self, UniqueId* id, MapReal* elev, MapReal* angle)
    {
        return 0;
    }
    internal static unsafe void ClearNativeListEight(NativeListEight* self)
    {
        DestroyNativeListEight(self, 0);
    }
    internal static unsafe void ClearNativeListNine(NativeListNine* self)
    {
        DestroyNativeListNine(self, 0);
    }
    internal static unsafe void ReleaseTimerRecord(TimerRecord* self)
    {
        DestroyTimerRecord(self);
    }
    internal static unsafe void ClearNativeListTen(NativeListTen* self)
    {
        DestroyNativeListTen(self, 0);
    }

    internal static unsafe UniqueId* GetIdAt(UniqueIdArray* self, int which)
    {
        return GetIdSlot(self, which);
    }
    /// <summary>
    /// Compares the raw 8-byte words, which hold the stub pointer stored by SetObjectIdFromStub.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ObjectIdEquals(AcDbObjectId* self, AcDbObjectId* other)
    {
        return *(long*)self == *(long*)other;
    }
    internal static unsafe void ClearChannelState(ChannelState* self)
    {
        DestroyPickobjs(self);
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealEqualToValue(MapReal* self, double other)
    {
        double value = *(double*)self;
        return value == other || (value > other - 0.000000001 && value < other + 0.000000001);
    }

    internal static unsafe void FreeHeap(void* p)
    {
        // A null pointer is skipped; otherwise the block is freed with a null heap argument, the
        // same one AllocHeap uses.
        if (p != null)
        {
            acHeapFree(null, p);
        }
    }
    /// <summary>
    /// Memory from this call should be released with FreeHeap, which uses the same null heap
    /// argument.
    /// </summary>
    internal static unsafe void* AllocHeap(ulong size)
    {
        return acHeapAlloc(null, size);
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsNullObjectId(AcDbObjectId* self)
    {
        return *(long*)self == 0L;
    }
    /// <summary>
    /// Releases the id vector through ResetUniqueIdVector, not a Destroy routine.
    /// </summary>
    internal static unsafe void ClearUniqueIdArray(UniqueIdArray* self)
    {
        ResetUniqueIdVector(self);
    }
    internal static unsafe void ClearNativeListTwentyTwo(NativeListTwentyTwo* self)
    {
        DestroyNativeListTwentyTwo(self, 0);
    }
    internal static unsafe AnnotMod* GetAnnotModAt(RoutePlan* self, int which)
    {
        return GetAnnotModSlot(self, which);
    }
    internal static unsafe AcDbObjectId* GetObjectIdAt(SessionRecord* self, int which)
    {
        return GetSessionObjectId(self, which);
    }
    internal static unsafe void ClearSessionRecord(SessionRecord* self)
    {
        DestroySessionRecord(self);
    }
    internal static unsafe void ClearNativeListEleven(NativeListEleven* self)
    {
        DestroyNativeListEleven(self, 0);
    }
    internal static unsafe void ClearNativeListTwelve(NativeListTwelve* self)
    {
        DestroyNativeListTwelve(self, 0);
    }
    /// <summary>
    /// Searches indices 0 up to checkupto; when the entity is not found there, it appends with -1
    /// and returns 1. Otherwise it returns 0 and leaves the array unchanged.
    /// </summary>
    internal static unsafe int AppendEntityIfAbsent(EntityArray* self, AcDbEntity* what, int checkupto)
    {
        int result = 0;
        if (FindEntity(self, what, 0, checkupto) < 0)
        {
            AppendEntity(self, what, -1);
            result = 1;
        }
        return result;
    }
    internal static unsafe AcDbEntity* GetEntityAt(EntityArray* self, int which)
    {
        // Passes 0 as the extra argument; a pointer to the stored entity is returned.
        return GetEntitySlot(self, which, 0);
    }
    internal static unsafe void ClearNativeListThirteen(NativeListThirteen* self)
    {
        DestroyNativeListThirteen(self, 0);
    }
    internal static unsafe void ClearNativeListFourteen(NativeListFourteen* self)
    {
        DestroyNativeListFourteen(self, 0);
    }
    internal static unsafe void ClearNativeListFifteen(NativeListFifteen* self)
    {
        DestroyNativeListFifteen(self, 0);
    }
    internal static unsafe void ClearNativeListSixteen(NativeListSixteen* self)
    {
        DestroyNativeListSixteen(self, 0);
    }
    /// <summary>
    /// Same find-then-append rule as AppendEntityIfAbsent. It returns 1 only when the entry was absent
    /// and has been appended.
    /// </summary>
    internal static unsafe int AppendLayoutInfoIfAbsent(LayoutInfoArray* self, DisplayableInformationByLayout* what, int checkupto)
    {
        int result = 0;
        if (FindLayoutInfo(self, what, 0, checkupto) < 0)
        {
            AppendLayoutInfo(self, what, -1);
            result = 1;
        }
        return result;
    }
    internal static unsafe void ClearNativeListSeventeen(NativeListSeventeen* self)
    {
        DestroyNativeListSeventeen(self, 0);
    }
    internal static unsafe void ClearNativeListEighteen(NativeListEighteen* self)
    {
        DestroyNativeListEighteen(self, 0);
    }
    internal static unsafe Rect3D* GetRectAt(RectArray* self, int which)
    {
        // Returns a pointer into the rectangle array's storage.
        return GetRectSlot(self, which);
    }
    internal static unsafe void ClearRectArray(RectArray* self)
    {
        DestroyRectArray(self);
    }
    internal static unsafe void ClearNativeListNineteen(NativeListNineteen* self)
    {
        DestroyNativeListNineteen(self, 0);
    }
    internal static unsafe ItemStruct* GetItemAt(ItemArray* self, int which)
    {
        // Like GetEntityAt, passes 0 as the extra argument.
        return GetItemSlot(self, which, 0);
    }
    internal static unsafe void ClearNativeListTwenty(NativeListTwenty* self)
    {
        DestroyNativeListTwenty(self);
    }
    /// <summary>
    /// The array's first word is read as the element buffer pointer, and the index steps in units
    /// of sizeof(AcDbObjectId). Callers must keep index within the array's length.
    /// </summary>
    internal static unsafe AcDbObjectId* GetObjectIdSlot(ObjectIdArray* self, int index)
    {
        return *(AcDbObjectId**)self + index;
    }
    internal static unsafe AcDbObjectId* GetObjectIdAtIndex(ObjectIdArray* self, int index)
    {
        // Same computation as GetObjectIdSlot.
        return *(AcDbObjectId**)self + index;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ContainsObjectId(ObjectIdArray* self, AcDbObjectId* value, int start)
    {
        // IndexOf returns -1 when the id is absent from start onward, so any other index means the
        // id is present.
        return IndexOf(self, value, start) != -1;
    }
    internal static unsafe void ClearHostRecordEleven(HostRecordEleven* self)
    {
        DestroyHostRecordEleven(self, 0);
    }
    internal static unsafe void** GetPointerSlot(HostRecordEleven* self, int index)
    {
        // The first word is the buffer of pointers; the result is the address of slot index, not
        // the pointer stored there.
        return *(void***)self + index;
    }
    internal static unsafe void ClearHostRecordSix(HostRecordSix* self)
    {
        DestroyHostRecordSix(self, 0);
    }
    /// <summary>
    /// Returns the address of point index inside the record's point buffer.
    /// </summary>
    internal static unsafe AcGePoint3d* GetPoint3dAt(HostRecordSix* self, int index)
    {
        return *(AcGePoint3d**)self + index;
    }
    internal static unsafe void ClearHostRecordTen(HostRecordTen* self)
    {
        DestroyHostRecordTen(self, 0);
    }
    internal static unsafe void ClearHostRecordThree(HostRecordThree* self)
    {
        DestroyHostRecordThree(self, 0);
    }
    internal static unsafe HostRecordThree* AssignHostRecordThree(HostRecordThree* self, HostRecordThree* source)
    {
        // The self-assignment guard skips CopyHostRecordThree when both pointers are the same
        // record.
        if (self != source)
        {
            CopyHostRecordThree(self, source);
        }
        return self;
    }
    internal static unsafe AcDbDatabase** GetDatabaseSlot(HostRecordThree* self, int index)
    {
        // Returns the address of the database pointer at index in the record's buffer.
        return *(AcDbDatabase***)self + index;
    }
    internal static unsafe void ClearHostRecordFive(HostRecordFive* self)
    {
        DestroyHostRecordFive(self, 0);
    }
    internal static unsafe AcGePoint2d* GetPoint2dAt(HostRecordFive* self, int index)
    {
        // Returns the address of the 2D point at index in the record's buffer.
        return *(AcGePoint2d**)self + index;
    }
    internal static unsafe int ReadInput(NativeBuffers.InputBuffer* buf)
    {
        // The buffer is handed to the host as a character array with a fixed capacity of 80, so
        // InputBuffer must hold at least 80 characters.
        return acedGetInput((char*)buf, 80uL);
    }
    internal static unsafe void ReleaseLayerRecord(NativeValueFour* self)
    {
        // The first 8 bytes hold the open native record pointer; zero means nothing is held, so
        // the close is skipped.
        if (*(long*)self != 0L)
        {
            CloseNativeValueFour(self);
        }
    }
    internal static unsafe AcDbLayerTableRecord* GetLayerRecord(NativeValueFour* self)
    {
        // Reads the same first word that ReleaseLayerRecord tests, which may be null.
        return *(AcDbLayerTableRecord**)self;
    }
    internal static unsafe void SwapEntities(AcDbEntity** Swap1, AcDbEntity** Swap2)
    {
        // Exchanges the two entity pointer variables only.
        AcDbEntity* temp = *Swap1;
        *Swap1 = *Swap2;
        *Swap2 = temp;
    }
    internal static unsafe void ReleaseViewportTable(NativeValueEight* self)
    {
        // Same release rule: close only when the stored pointer word is nonzero.
        if (*(long*)self != 0L)
        {
            CloseNativeValueEight(self);
        }
    }
    internal static unsafe AcDbViewportTable* GetViewportTable(NativeValueEight* self)
    {
        // Returns the stored table pointer without opening or checking it.
        return *(AcDbViewportTable**)self;
    }
    internal static unsafe void ReleaseTextStyleRecord(NativeValueSeven* self)
    {
        // Closes the text style record only when the stored word is nonzero.
        if (*(long*)self != 0L)
        {
            CloseNativeValueSeven(self);
        }
    }
    internal static unsafe AcDbTextStyleTableRecord* GetTextStyleRecord(NativeValueSeven* self)
    {
        return *(AcDbTextStyleTableRecord**)self;
    }
    internal static unsafe void ReleaseLayout(NativeValueFive* self)
    {
        // Closes the layout only when the stored word is nonzero.
        if (*(long*)self != 0L)
        {
            CloseNativeValueFive(self);
        }
    }
    internal static unsafe AcDbLayout* GetLayout(NativeValueFive* self)
    {
        return *(AcDbLayout**)self;
    }
    internal static unsafe void ReleaseBlockTableRecord(NativeValueThree* self)
    {
        // Closes the block table record only when the stored word is nonzero.
        if (*(long*)self != 0L)
        {
            CloseNativeValueThree(self);
        }
    }
    internal static unsafe AcDbBlockTableRecord* GetBlockTableRecord(NativeValueThree* self)
    {
        return *(AcDbBlockTableRecord**)self;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool TryGetHandleString(AcDbHandle* self, NativeBuffers.HandleBuffer* buf)
    {
        // Writes the handle as text into a buffer with a fixed capacity of 20 characters; the
        // host's success flag is returned.
        return GetIntoAsciiBuffer(self, (char*)buf, 20uL);
    }
    internal static unsafe void CopyPointers(void** pDest, ulong nBufLen, void** pSource, ulong nCount, [MarshalAs(UnmanagedType.U1)] bool sameBuffer)
    {
        // The capacity nBufLen and count nCount are in elements and are scaled to bytes at 8 per
        // pointer. For example, nBufLen 4 and nCount 3 pass 32 and 24 bytes.
        PrepareCopyPointers(sameBuffer, pDest, nBufLen, pSource, nCount);
        // A count of zero skips both copy routines.
        if (nCount > 0)
        {
            // sameBuffer only selects CopyBytesChecked or CopyBytesDirect; both receive the same
            // destination capacity and source byte counts.
            if (sameBuffer)
            {
                CopyBytesChecked((void*)pDest, nBufLen * 8uL, (void*)pSource, nCount * 8uL);
            }
            else
            {
                CopyBytesDirect((void*)pDest, nBufLen * 8uL, (void*)pSource, nCount * 8uL);
            }
        }
    }
    internal static unsafe void ReleaseNativeValueSix(NativeValueSix* self)
    {
        // Closes only when the stored pointer word is nonzero.
        if (*(long*)self != 0L)
        {
            CloseNativeValueSix(self);
        }
    }
    /// <summary>
    /// Has an empty body, so the copy step that follows alone decides the result.
    /// </summary>
    internal static unsafe void PrepareCopyPointers([MarshalAs(UnmanagedType.U1)] bool bSameBuffer, void** pDest, ulong nBufLen, void** pSource, ulong nCount)
    {
    }
    /// <summary>
    /// Same shape as CopyPointers, with 8 bytes per database pointer.
    /// </summary>
    internal static unsafe void CopyDatabases(AcDbDatabase** pDest, ulong nBufLen, AcDbDatabase** pSource, ulong nCount, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        PrepareCopyDatabases(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0)
        {
            if (bSameBuffer)
            {
                CopyBytesChecked((void*)pDest, nBufLen * 8uL, (void*)pSource, nCount * 8uL);
            }
            else
            {
                CopyBytesDirect((void*)pDest, nBufLen * 8uL, (void*)pSource, nCount * 8uL);
            }
        }
    }
    /// <summary>
    /// Scales at 4 bytes per int. For example, nBufLen 10 gives a 40-byte destination capacity.
    /// </summary>
    internal static unsafe void CopyInts(int* pDest, ulong nBufLen, int* pSource, ulong nCount, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        PrepareCopyInts(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0)
        {
            if (bSameBuffer)
            {
                CopyBytesChecked((void*)pDest, nBufLen * 4uL, (void*)pSource, nCount * 4uL);
            }
            else
            {
                CopyBytesDirect((void*)pDest, nBufLen * 4uL, (void*)pSource, nCount * 4uL);
            }
        }
    }
    /// <summary>
    /// Scales at 24 bytes per AcGePoint3d, which is three doubles. For example, nCount 5 copies 120
    /// bytes.
    /// </summary>
    internal static unsafe void CopyPoints3d(AcGePoint3d* pDest, ulong nBufLen, AcGePoint3d* pSource, ulong nCount, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        PrepareCopyPoints3d(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0)
        {
            if (bSameBuffer)
            {
                CopyBytesChecked((void*)pDest, nBufLen * 24uL, (void*)pSource, nCount * 24uL);
            }
            else
            {
                CopyBytesDirect((void*)pDest, nBufLen * 24uL, (void*)pSource, nCount * 24uL);
            }
        }
    }
    /// <summary>
    /// Scales at 16 bytes per AcGePoint2d, which is two doubles.
    /// </summary>
    internal static unsafe void CopyPoints2d(AcGePoint2d* pDest, ulong nBufLen, AcGePoint2d* pSource, ulong nCount, [MarshalAs(UnmanagedType.U1)] bool bSameBuffer)
    {
        PrepareCopyPoints2d(bSameBuffer, pDest, nBufLen, pSource, nCount);
        if (nCount > 0)
        {
            if (bSameBuffer)
            {
                CopyBytesChecked((void*)pDest, nBufLen * 16uL, (void*)pSource, nCount * 16uL);
            }
            else
            {
                CopyBytesDirect((void*)pDest, nBufLen * 16uL, (void*)pSource, nCount * 16uL);
            }
        }
    }
    internal static unsafe void PrepareCopyDatabases([MarshalAs(UnmanagedType.U1)] bool bSameBuffer, AcDbDatabase** pDest, ulong nBufLen, AcDbDatabase** pSource, ulong nCount)
    {
    }
    internal static unsafe void PrepareCopyInts([MarshalAs(UnmanagedType.U1)] bool bSameBuffer, int* pDest, ulong nBufLen, int* pSource, ulong nCount)
    {
    }
    internal static unsafe void PrepareCopyPoints3d([MarshalAs(UnmanagedType.U1)] bool bSameBuffer, AcGePoint3d* pDest, ulong nBufLen, AcGePoint3d* pSource, ulong nCount)
    {
    }
    internal static unsafe void PrepareCopyPoints2d([MarshalAs(UnmanagedType.U1)] bool bSameBuffer, AcGePoint2d* pDest, ulong nBufLen, AcGePoint2d* pSource, ulong nCount)
    {
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsNullHandle(AcDbHandle* self)
    {
        // A handle is one 8-byte word, and zero is the null handle.
        return *(long*)self == 0L;
    }
    internal static unsafe AcDbObjectId* SetObjectIdFromStub(AcDbObjectId* self, AcDbStub* stub)
    {
        *(AcDbStub**)self = stub;
        return self;
    }
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsRealNotEqual(MapReal* self, MapReal* other)
    {
        double value = *(double*)self;
        double otherValue = *(double*)other;
        // True only when the values differ by more than 1e-9. At exactly 1e-9 apart, neither this
        // nor IsRealEqual returns true.
        return value != otherValue && (value > otherValue + 0.000000001 || value < otherValue - 0.000000001);
    }
    /// <summary>
    /// On a tie, first is returned.
    /// </summary>
    internal static int MinInt(int first, int second)
    {
        int result;
        if (first > second)
        {
            result = second;
        }
        else
        {
            result = first;
        }
        return result;
    }
    internal static unsafe AcDbHandle* SetHandleValue(AcDbHandle* self, ulong value)
    {
        *(ulong*)self = value;
        return self;
    }
    internal static unsafe Acad.ErrorStatus SaveDatabaseAs(AcDbDatabase* self, char* fileName, SecurityParams* pSecParams)
    {
        // Always saves in the current DWG version and passes true as the third argument, with the
        // caller's security parameters.
        return SaveDatabase(self, fileName, true, AcDb.AcDbDwgVersion.kDHL_CURRENT, pSecParams);
    }
    internal static unsafe void ClearNativeListTwentyOne(NativeListTwentyOne* self)
    {
        DestroyNativeListTwentyOne(self, 0);
    }

    internal static unsafe Acad.ErrorStatus GetDictionaryObject(AcDbDictionaryIterator* self, AcDbObject** value, AcDb.OpenMode mode)
    {
        // Forwards the open mode unchanged to the host's dictionary iterator.
        return GetIteratorObject(self, value, mode);
    }
    internal static unsafe Acad.ErrorStatus OpenTextStyleRecord(AcDbTextStyleTableIterator* self, AcDbTextStyleTableRecord** entry, AcDb.OpenMode openMode, [MarshalAs(UnmanagedType.U1)] bool openErasedRec)
    {
        // Reinterprets the text style iterator as the generic symbol table iterator for the host
        // call.
        return GetSymbolTableRecord((AcDbSymbolTableIterator*)self, entry, openMode, openErasedRec);
    }
    internal static unsafe Acad.ErrorStatus OpenTextStyleTable(AcDbDatabase* self, AcDbTextStyleTable** value, AcDb.OpenMode openMode)
    {
        return GetTextStyleTable(self, value, openMode);
    }
    internal static unsafe AcDbHandle* CopyHandle(AcDbHandle* self, AcDbHandle* source)
    {
        *(long*)self = *(long*)source;
        return self;
    }
    internal static unsafe AcDbHandle* ClearHandle(AcDbHandle* self)
    {
        *(long*)self = 0L;
        return self;
    }
    internal static unsafe void ClearObjectIdArray(ObjectIdArray* self)
    {
        DestroyObjectIdArray(self, 0);
    }
    /// <summary>
    /// The placement form of delete has an empty body, so it frees nothing.
    /// </summary>
    internal static unsafe void delete(void* pointer, void* place)
    {
    }
}
