// Plain stand-in of the CAD host functions that Module1 calls (prompts, heap, object open/close, entity base members, arrays, symbol tables, save): enough for its code to run.
using System;
using System.Globalization;
using System.IO;

internal unsafe partial class Module1
{
    // Prompt results of the stand-in host.
    internal const int PromptOk = 0, PromptCancel = -1, PromptError = -2;

    // The shape every opaque stand-in object starts with.
    struct Block { public void* Data; public int Count; public int State; }

    // A zeroed block from the heap that new and delete use.
    internal static T* Zeroed<T>() where T : unmanaged
    {
        T* p = (T*)@new((ulong)sizeof(T));
        *p = default(T);
        return p;
    }

    // What a destructor does here: frees the owned buffer, and the object itself when bit 0 of flags is set.
    static void Release(void* p, long flags)
    {
        if (p == null) return;
        Block* b = (Block*)p;
        delete(b->Data);
        b->Data = null;
        b->Count = 0;
        if ((flags & 1) != 0) delete(p);
    }

    static int FindSlot(void* array, void* what, int start, int upto)
    {
        Block* a = (Block*)array;
        int end = upto < 0 || upto > a->Count ? a->Count : upto;
        for (int i = start; i < end; i++) if (((void**)a->Data)[i] == what) return i;
        return -1;
    }

    static int AppendSlot(void* array, void* what)
    {
        Block* a = (Block*)array;
        void** grown = (void**)@new((ulong)(a->Count + 1) * 8);
        memcpy_s(grown, (ulong)(a->Count + 1) * 8, a->Data, (ulong)a->Count * 8);
        delete(a->Data);
        grown[a->Count] = what;
        a->Data = grown;
        return a->Count++;
    }

    static string ReadReply(char* prompt)
    {
        if (prompt != null) Console.Write(new string(prompt));
        return Console.ReadLine();
    }

    static void PutText(string text, char* buf, ulong len)
    {
        int n = (int)Math.Min((ulong)text.Length, len - 1);
        for (int i = 0; i < n; i++) buf[i] = text[i];
        buf[n] = '\0';
    }

    /// <summary>
    /// The keyword list and the control bits are ignored, and nothing is kept for the next prompt.
    /// In ObjectARX, acedInitGet sets both for the next user-input call.
    /// </summary>
    internal static int acedInitGet(int val, char* keyWordList) => PromptOk;
    /// <summary>
    /// Any reply is accepted and trimmed. In ObjectARX, acedGetKword accepts only a keyword from
    /// the list that acedInitGet set.
    /// </summary>
    internal static int acedGetKword(char* prompt, char* result, ulong bufLen)
    {
        string reply = ReadReply(prompt);
        if (reply == null) return PromptCancel;
        PutText(reply.Trim(), result, bufLen);
        return PromptOk;
    }
    // Without crOnly a space ends the input, as a return does.
    internal static int acedGetString(int crOnly, char* prompt, char* result, ulong bufLen)
    {
        string reply = ReadReply(prompt);
        if (reply == null) return PromptCancel;
        if (crOnly == 0 && reply.IndexOf(' ') >= 0) reply = reply.Substring(0, reply.IndexOf(' '));
        PutText(reply, result, bufLen);
        return PromptOk;
    }
    /// <summary>
    /// This reads a new line from the console. In ObjectARX, acedGetInput gives back the keyword
    /// typed during the previous user-input call.
    /// </summary>
    internal static int acedGetInput(char* result, ulong bufLen) => acedGetKword(null, result, bufLen);
    /// <summary>
    /// Any 32-bit integer is accepted. In ObjectARX, acedGetInt takes only values from -32768 to
    /// 32767.
    /// </summary>
    internal static int acedGetInt(char* prompt, int* result)
    {
        string reply = ReadReply(prompt);
        if (reply == null) return PromptCancel;
        return int.TryParse(reply.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out *result) ? PromptOk : PromptError;
    }
    internal static int acedGetReal(char* prompt, double* result)
    {
        string reply = ReadReply(prompt);
        if (reply == null) return PromptCancel;
        return double.TryParse(reply.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out *result) ? PromptOk : PromptError;
    }
    // A point is typed as x,y or x,y,z.
    internal static int acedGetPoint(double* basePoint, char* prompt, double* result)
    {
        // The base point is ignored. In ObjectARX, acedGetPoint draws a rubber-band line from the
        // base point while the user picks.
        string reply = ReadReply(prompt);
        if (reply == null) return PromptCancel;
        string[] parts = reply.Split(',');
        if (parts.Length < 2 || parts.Length > 3) return PromptError;
        result[2] = 0;
        for (int i = 0; i < parts.Length; i++)
            if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out result[i])) return PromptError;
        return PromptOk;
    }
    // A console run has no drawing view and no application window.
    internal static void* acedGetAcadDwgView() => null;
    internal static void* acedGetAcadWinApp() => null;

    internal static void* acHeapAlloc(void* heap, ulong size) => @new(size);
    internal static void acHeapFree(void* heap, void* p) => delete(p);
    internal static void acHeapFree(long heap, void* p) => delete(p);

    // An object id holds its stub, and the stub holds the object.
    internal static Acad.ErrorStatus acdbOpenObject(AcDbObject** pObj, AcDbObjectId id, AcDb.OpenMode mode, bool openErased, long forceOpen)
    {
        // forceOpen is ignored, and an object that is already open is simply opened again with the
        // new mode. ObjectARX refuses to open an object that is already open for write.
        if (id.Word == 0) return Acad.ErrorStatus.eInvalidInput;
        AcDbObject* obj = ((AcDbStub*)id.Word)->Object;
        if (obj->Erased != 0 && !openErased) return Acad.ErrorStatus.eWasErased;
        obj->Open = mode == AcDb.OpenMode.kForWrite ? 2 : 1;
        *pObj = obj;
        return Acad.ErrorStatus.eOk;
    }

    internal static void AssertReadEnabled(AcDbObject* obj)
    {
        if (obj->Open == 0) throw new InvalidOperationException("object is not open");
    }
    internal static void AssertWriteEnabled(AcDbObject* obj, bool autoUndo, bool recordModified)
    {
        if (obj->Open != 2) throw new InvalidOperationException("object is not open for write");
    }
    internal static Acad.ErrorStatus Close(AcDbObject* obj)
    {
        obj->Open = 0;
        return Acad.ErrorStatus.eOk;
    }
    internal static Acad.ErrorStatus CloseObject(AcDbObject* obj) => Close(obj);
    internal static Acad.ErrorStatus Erase(AcDbObject* obj, bool erasing, bool force)
    {
        AssertWriteEnabled(obj, true, true);
        obj->Erased = erasing ? 1 : 0;
        return Acad.ErrorStatus.eOk;
    }
    internal static void ForceUpdate(AcDbObject* obj, bool redraw) => obj->Updates++;
    internal static void RecordGraphicsModified(AcDbEntity* ent, bool modified) { if (modified) ent->Object.Updates++; }

    // The object and entity base members: a base object files no fields and has no geometry, grips or intersections of its own.
    internal static Acad.ErrorStatus ObjectDxfInFields(AcDbObject* obj, AcDbDxfFiler* filer) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus ObjectDxfOutFields(AcDbObject* obj, AcDbDxfFiler* filer) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus EntityDxfInFields(AcDbEntity* ent, AcDbDxfFiler* filer) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus EntityDxfOutFields(AcDbEntity* ent, AcDbDxfFiler* filer) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus EntityGetGeomExtents(AcDbEntity* ent, AcDbExtents* extents) => Acad.ErrorStatus.eNotApplicable;
    internal static Acad.ErrorStatus EntityGetGripPoints(AcDbEntity* ent, PointBlock* gripPoints, SlotDx* osnapModes, SlotDx* geomIds) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus EntityMoveGripPointsAt(AcDbEntity* ent, SlotDx* indices, AcGeVector3d* offset) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus EntityIntersectWith(AcDbEntity* ent, AcDbEntity* other, AcDb.Intersect intType, PointBlock* points, int thisGsMarker, int otherGsMarker) => Acad.ErrorStatus.eOk;
    internal static Acad.ErrorStatus EntityGetTransformedCopy(AcDbEntity* ent, AcGeMatrix3d* xform, AcDbEntity** copy)
    {
        *copy = null;
        return Acad.ErrorStatus.eNotApplicable;
    }
    internal static uint EntitySetAttributes(AcDbObject* obj, AcGiDrawableTraits* traits) => 0;
    internal static bool EntityWorldDraw(AcDbObject* obj, AcGiWorldDraw* mode) => true;

    // Symbol tables hold their records in their buffer; an iterator's state is its position.
    internal static Acad.ErrorStatus SymbolTableGetAt(AcDbSymbolTable* table, char* entryName, AcDbObjectId* recordId, bool getErasedRecord)
    {
        string name = new string(entryName);
        for (int i = 0; i < table->Count; i++)
        {
            AcDbSymbolTableRecord* rec = ((AcDbSymbolTableRecord**)table->Data)[i];
            if ((rec->Object.Erased == 0 || getErasedRecord) && string.Equals(new string(rec->Name), name, StringComparison.OrdinalIgnoreCase))
            {
                *recordId = rec->Object.Id;
                return Acad.ErrorStatus.eOk;
            }
        }
        return Acad.ErrorStatus.eKeyNotFound;
    }
    // The record joins the table when it is not there yet, and its id is given back.
    internal static Acad.ErrorStatus kme(AcDbSymbolTable* table, AcDbObjectId* recordId, AcDbSymbolTableRecord* record)
    {
        if (FindSlot(table, record, 0, -1) < 0) AppendSlot(table, record);
        *recordId = record->Object.Id;
        return Acad.ErrorStatus.eOk;
    }
    internal static Acad.ErrorStatus GetSymbolTableRecord(AcDbSymbolTableIterator* it, AcDbTextStyleTableRecord** entry, AcDb.OpenMode openMode, bool openErasedRec)
        => GetIteratorObject((AcDbDictionaryIterator*)it, (AcDbObject**)entry, openMode);
    internal static Acad.ErrorStatus GetIteratorObject(AcDbDictionaryIterator* it, AcDbObject** value, AcDb.OpenMode mode)
    {
        if (it->State >= it->Count) return Acad.ErrorStatus.eKeyNotFound;
        AcDbObject* obj = ((AcDbObject**)it->Data)[it->State];
        obj->Open = mode == AcDb.OpenMode.kForWrite ? 2 : 1;
        *value = obj;
        return Acad.ErrorStatus.eOk;
    }
    internal static Acad.ErrorStatus GetTextStyleTable(AcDbDatabase* db, AcDbTextStyleTable** value, AcDb.OpenMode openMode)
    {
        *value = (AcDbTextStyleTable*)db->Data;
        return db->Data == null ? Acad.ErrorStatus.eKeyNotFound : Acad.ErrorStatus.eOk;
    }
    /// <summary>
    /// The style is left untouched. In ObjectARX, fromAcDbTextStyle fills the style from the named
    /// text style.
    /// </summary>
    internal static Acad.ErrorStatus fromAcDbTextStyle(AcGiTextStyle* style, char* styleName) => Acad.ErrorStatus.eOk;

    // Saving writes the drawing file; its content is the stand-in's own one-line form.
    internal static Acad.ErrorStatus SaveDatabase(AcDbDatabase* db, char* fileName, bool bBakAndRename, AcDb.AcDbDwgVersion version, SecurityParams* secParams)
    {
        // bBakAndRename, the version and the security parameters are ignored. ObjectARX writes a
        // DWG file of the requested version and, when bBakAndRename is set, keeps the old file as
        // a backup.
        try { File.WriteAllText(new string(fileName), "drawing " + db->Count + "\n"); }
        catch (Exception e) when (e is IOException || e is UnauthorizedAccessException) { return Acad.ErrorStatus.eFileAccessErr; }
        return Acad.ErrorStatus.eOk;
    }
    // A line type file is text; the type is there when its name is.
    internal static Acad.ErrorStatus LoadLineTypeFile(AcDbDatabase* db, char* ltypeName, char* fileName)
    {
        // The file is only searched for the name, and nothing is added to the database. In
        // ObjectARX, loadLineTypeFile loads the line type into the drawing's line type table.
        string path = new string(fileName);
        if (!File.Exists(path)) return Acad.ErrorStatus.eFileAccessErr;
        return File.ReadAllText(path).IndexOf(new string(ltypeName), StringComparison.OrdinalIgnoreCase) >= 0 ? Acad.ErrorStatus.eOk : Acad.ErrorStatus.eKeyNotFound;
    }
    // The handle in hexadecimal; false when the buffer is too small.
    internal static bool GetIntoAsciiBuffer(AcDbHandle* handle, char* buf, ulong len)
    {
        string text = handle->Word.ToString("X", CultureInfo.InvariantCulture);
        if ((ulong)text.Length + 1 > len) return false;
        PutText(text, buf, len);
        return true;
    }

    // Arrays: pointer or id slots in the owned buffer.
    internal static int IndexOf(ObjectIdArray* array, AcDbObjectId* value, int start)
    {
        for (int i = start; i < array->Count; i++) if (((long*)array->Data)[i] == value->Word) return i;
        return -1;
    }
    internal static int FindEntity(EntityArray* array, AcDbEntity* what, int start, int upto) => FindSlot(array, what, start, upto);
    internal static int AppendEntity(EntityArray* array, AcDbEntity* what, int growBy) => AppendSlot(array, what);
    internal static AcDbEntity* GetEntitySlot(EntityArray* array, int which, int unused) => ((AcDbEntity**)array->Data)[which];
    internal static int FindLayoutInfo(LayoutInfoArray* array, DisplayableInformationByLayout* what, int start, int upto) => FindSlot(array, what, start, upto);
    internal static int AppendLayoutInfo(LayoutInfoArray* array, DisplayableInformationByLayout* what, int growBy) => AppendSlot(array, what);
    internal static void ResetEntityArray(EntityArray* array, int flags) => array->Count = 0;
    internal static void DestroyEntityArray(EntityArray* array, int flags) => Release(array, flags);
    internal static void DestroyObjectIdArray(ObjectIdArray* array, int flags) => Release(array, flags);
    internal static void FreePointBlock(PointBlock* array, int flags) => Release(array, flags);
    internal static void FreeSlotDx(SlotDx* array, int flags) => Release(array, flags);
    internal static void DestroyHostRecordEight(HostRecordEight* array, int flags) => Release(array, flags);
    internal static void DestroyHostRecordThree(HostRecordThree* array, int flags) => Release(array, flags);
    internal static void DestroyHostRecordFive(HostRecordFive* array, int flags) => Release(array, flags);
    internal static void DestroyHostRecordSix(HostRecordSix* array, int flags) => Release(array, flags);
    internal static void DestroyHostRecordTen(HostRecordTen* array, int flags) => Release(array, flags);
    internal static void DestroyHostRecordEleven(HostRecordEleven* array, int flags) => Release(array, flags);
    internal static void CopyHostRecordThree(HostRecordThree* dest, HostRecordThree* source)
    {
        ulong size = (ulong)source->Count * 8;
        delete(dest->Data);
        dest->Data = @new(size);
        memcpy_s(dest->Data, size, source->Data, size);
        dest->Count = source->Count;
    }

    // Object pointers close the object they hold.
    static void CloseHeld(void* pointer) { if (((Block*)pointer)->Data != null) Close((AcDbObject*)((Block*)pointer)->Data); }
    internal static void CloseNativeValueThree(NativeValueThree* p) => CloseHeld(p);
    internal static void CloseNativeValueFour(NativeValueFour* p) => CloseHeld(p);
    internal static void CloseNativeValueFive(NativeValueFive* p) => CloseHeld(p);
    internal static void CloseNativeValueSix(NativeValueSix* p) => CloseHeld(p);
    internal static void CloseNativeValueSeven(NativeValueSeven* p) => CloseHeld(p);
    internal static void CloseNativeValueEight(NativeValueEight* p) => CloseHeld(p);
    internal static void CloseNativeValueNine(NativeValueNine* p) => CloseHeld(p);

    // Geometry, service and drawable destructors and the docking bar.
    internal static void DestroyGeEntity3d(AcGeEntity3d* ent) => Release(ent, 0);
    internal static void DestroyRxService(AcRxService* service) => Release(service, 0);
    internal static void lcp(AcGiDrawable* drawable) => drawable->State++;
    internal static bool lhb(CAdUiDockControlBar* bar) => bar->State != 0;
    internal static int DockControlBarOnCreate(CAdUiDockControlBar* bar, tagCREATESTRUCTW* createStruct)
    {
        bar->State = 1;
        return 0;
    }
}
