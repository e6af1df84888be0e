/*
 * Static helpers on Module1 connect CAD host callbacks, dialog and toolbar events, and native
 * memory to other Module1 routines, mostly by casting a pointer and forwarding the call. Element
 * arrays are moved by scaling counts to bytes and choosing either a memmove-based checked copy or
 * memcpy_s, depending on whether source and destination share a buffer. Document-level state is
 * reached through the shared DocVars and AFill globals, and each method that uses them checks for
 * null first. Fill and run commands call GotLicense first and do nothing without a license. The
 * last group throws module-load exceptions and clears or reports loader fields.
 */
using System;
using System.Runtime.CompilerServices;
using Microsoft.VisualC;
using d;
using c;
using System.Security;

internal partial class Module1
{
	internal unsafe static void PrepareObjectIdMove(bool bSameBuffer, AcDbObjectId* pDest, ulong nBufLen, AcDbObjectId* pSource, ulong nCount)
	{
	}

	/// <summary>
	/// Checks run in a fixed order: zero size, null destination, null source, capacity. A zero
	/// _SourceSize returns 0 before any pointer is checked, so two null pointers with size 0 still
	/// succeed. Example: _DestinationSize 16 and _SourceSize 24 sets errno to 34, calls the
	/// invalid-parameter hook and returns 34 with nothing copied. Because the copy uses memmove,
	/// overlapping ranges in one buffer are allowed.
	/// </summary>
	internal unsafe static int CopyBytesChecked(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
	{
		int result;
		if (_SourceSize == 0UL)
		{
			result = 0;
		}
		else
		{
			if (_Destination == null)
			{
				*Module1._errno() = 22;
				Module1._invalid_parameter_noinfo();
				result = 22;
			}
			else
			{
				if (_Source == null)
				{
					*Module1._errno() = 22;
					Module1._invalid_parameter_noinfo();
					result = 22;
				}
				else
				{
					if (_DestinationSize < _SourceSize)
					{
						*Module1._errno() = 34;
						Module1._invalid_parameter_noinfo();
						result = 34;
					}
					else
					{
						Module1.memmove(_Destination, _Source, _SourceSize);
						result = 0;
					}
				}
			}
		}
		return result;
	}

	/// <summary>
	/// nBufLen and nCount are element counts and are multiplied by 8 to give byte sizes. For
	/// example, nBufLen 4 and nCount 3 pass a 32-byte destination and a 24-byte source. bSameBuffer
	/// selects CopyBytesChecked, whose memmove tolerates overlap; separate buffers go through
	/// memcpy_s. Neither copy's status code is returned to the caller, and a zero nCount copies
	/// nothing.
	/// </summary>
	internal unsafe static void MoveObjectIds(AcDbObjectId* pDest, ulong nBufLen, AcDbObjectId* pSource, ulong nCount, bool bSameBuffer)
	{
		Module1.PrepareObjectIdMove(bSameBuffer, pDest, nBufLen, pSource, nCount);
		if (nCount > 0UL)
		{
			if (bSameBuffer)
			{
				Module1.CopyBytesChecked((void*)pDest, nBufLen * 8UL, (void*)pSource, nCount * 8UL);
			}
			else
			{
				Module1.memcpy_s((void*)pDest, nBufLen * 8UL, (void*)pSource, nCount * 8UL);
			}
		}
	}

	/// <summary>
	/// Both table and record are passed to kme as their symbol-table base types, and its error
	/// status is returned unchanged.
	/// </summary>
	internal unsafe static Acad.ErrorStatus LookUpBlockRecord(AcDbBlockTable* blockTable, AcDbObjectId* recordId, AcDbBlockTableRecord* pRecord)
	{
		return Module1.kme((AcDbSymbolTable*)blockTable, recordId, (AcDbSymbolTableRecord*)pRecord);
	}

	internal unsafe static MapText* GetMapTextAt(MapTextArray* texts, int which)
	{
		return Module1.GetMapTextSlot(texts, which);
	}

	/// <summary>
	/// The first 8 bytes of the MapReal are treated as a double and updated in place, and the same
	/// pointer is returned so calls can be chained. Example: a stored 10.0 divided by 4 becomes
	/// 2.5. Division by 0.0 follows IEEE rules and gives an infinity or NaN rather than throwing.
	/// </summary>
	internal unsafe static MapReal* DivideMapReal(MapReal* value, double val)
	{
		*(double*)value /= val;
		return value;
	}

	/// <summary>
	/// Multiplies the double in the MapReal's first 8 bytes in place and returns the same pointer.
	/// For example, 2.5 times 4 stores 10.0.
	/// </summary>
	internal unsafe static MapReal* MultiplyMapReal(MapReal* value, double val)
	{
		*(double*)value *= val;
		return value;
	}

	/// <summary>
	/// Passes the name and the getErasedRecord choice straight to SymbolTableGetAt, which writes
	/// the found id through recordId.
	/// </summary>
	internal unsafe static Acad.ErrorStatus LookUpViewportRecord(AcDbViewportTable* viewportTable, char* entryName, AcDbObjectId* recordId, bool getErasedRecord)
	{
		return Module1.SymbolTableGetAt((AcDbSymbolTable*)viewportTable, entryName, recordId, getErasedRecord);
	}

	internal unsafe static void ResetStateDefault(cl* state)
	{
		Module1.icd(state, 0);
	}

	internal unsafe static void ResetDefaultFlags(cl* state)
	{
		Module1.icf(state, 0);
	}

	/// <summary>
	/// The object id's storage is read and written directly as one stub pointer. This setter and
	/// GetObjectIdValue are therefore exact inverses, and a returned id pointer lets calls be
	/// chained.
	/// </summary>
	internal unsafe static AcDbObjectId* SetObjectIdValue(AcDbObjectId* objectId, AcDbStub* stub)
	{
		*(AcDbStub**)objectId = stub;
		return objectId;
	}

	internal unsafe static AcDbStub* GetObjectIdValue(AcDbObjectId* objectId)
	{
		return *(AcDbStub**)objectId;
	}

	/// <summary>
	/// Compares the two ids as raw 64-bit values, so ids holding the same stub pointer count as
	/// equal whatever else they reference.
	/// </summary>
	internal unsafe static bool ObjectIdsDiffer(AcDbObjectId* left, AcDbObjectId* right)
	{
		return *(long*)left != *(long*)right;
	}

	/// <summary>
	/// Zeroes the id's 8-byte value in place and returns the same pointer.
	/// </summary>
	internal unsafe static AcDbHardPointerId* ClearObjectId(AcDbHardPointerId* objectId)
	{
		*(long*)objectId = 0L;
		return objectId;
	}

	internal unsafe static int PtrToInt(void* p)
	{
		return (int)((IntPtr)p);
	}

	/// <summary>
	/// Casts the entity slot to the generic object slot so the returned object is written where the
	/// caller expects an entity.
	/// </summary>
	internal unsafe static Acad.ErrorStatus acdbOpenAcDbEntity(AcDbEntity** pEnt, AcDbObjectId id, AcDb.OpenMode mode, bool openErasedEntity)
	{
		return Module1.acdbOpenObject((AcDbObject**)pEnt, id, mode, openErasedEntity);
	}

	/// <summary>
	/// Forwards to the five-argument overload, passing 0 as the extra final argument.
	/// </summary>
	internal unsafe static Acad.ErrorStatus acdbOpenObject(AcDbObject** pObj, AcDbObjectId id, AcDb.OpenMode mode, bool openErased)
	{
		return Module1.acdbOpenObject(pObj, id, mode, openErased, 0L);
	}

	internal unsafe static Storable* CreateItemTextInfo()
	{
		// Allocates 560 bytes and constructs the text info in place. If the constructor throws,
		// completed stays false and the finally block frees the raw block, so no memory leaks. A failed
		// allocation returns null without constructing anything.
		ItemTextInfo* ptr = (ItemTextInfo*)Module1.@new(560UL);
		bool completed = false;
		Storable* result;
		try
		{
			if (ptr != null)
			{
				result = (Storable*)Module1.ConstructItemTextInfo(ptr);
				completed = true;
			}
			else
			{
				result = null;
				completed = true;
			}
		}
		finally
		{
			if (!completed)
			{
				Module1.delete((void*)ptr, 560UL);
			}
		}
		return result;
	}

	internal unsafe static void ReleaseBuffer(void* p)
	{
		Module1.delete(p);
	}

	internal unsafe static void ResetSettingsState(da* settings)
	{
		Module1.icz(settings, 0);
	}

	/// <summary>
	/// Passes the service to DestroyRxService through its AcRxService base type.
	/// </summary>
	internal unsafe static void ShutdownService(CadductService* service)
	{
		Module1.DestroyRxService((AcRxService*)service);
	}

	/// <summary>
	/// The service argument is not read; the shared AFill global is returned, and it may be null.
	/// </summary>
	internal unsafe static Filler* GetFiller(CadductService* service)
	{
		return Module1.AFill;
	}

	internal unsafe static void SetDocVarsFlag(CadductService* service, int flag)
	{
		// Both the document variables and their entry from GetDocData must exist before the flag is
		// written. GetDocData is called twice, once to test and once to use.
		if (Module1.DocVars != null && Module1.GetDocData(Module1.DocVars, 0L, 0, 0) != null)
		{
			Module1.SetDocDataFlag(Module1.GetDocData(Module1.DocVars, 0L, 0, 0), flag);
		}
	}

	/// <summary>
	/// Returns 1 only when DocVars exists and GetDataManagerStatus reports nonzero. Otherwise it returns 0.
	/// </summary>
	internal unsafe static int GetDocVarsStatus(CadductService* service)
	{
		// 0 covers both a missing DocVars and a zero status from GetDataManagerStatus, so callers
		// cannot tell those cases apart.
		int result = 0;
		if (Module1.DocVars != null)
		{
			if (Module1.GetDataManagerStatus(Module1.DocVars) != 0)
			{
				result = 1;
			}
		}
		return result;
	}

	internal unsafe static void ReleaseOwnedHandle(NativeValueTwo* handle)
	{
		// The first 8 bytes are read as a handle, and only a nonzero handle is closed. The field
		// is not reset, so calling this twice on the same value calls CloseNativeValueNine twice.
		if (*(long*)handle != 0L)
		{
			Module1.CloseNativeValueNine((NativeValueNine*)handle);
		}
	}

	internal unsafe static void DisposeUiContext(AcEdUIContext* context)
	{
	}

	internal unsafe static void ResetMonitorState(md* monitor)
	{
		Module1.igb(monitor, 0);
	}

	internal unsafe static void DisposeInputMonitor(AcEdInputPointMonitor* monitor)
	{
	}

	/// <summary>
	/// Always reports the nested entity as not selectable, whatever selection mark is given.
	/// </summary>
	internal unsafe static bool IsNestedEntitySelectable(CursorMonitor* monitor, ObjectIdArray* nestedEntity, int gsSelectionMark)
	{
		return false;
	}

	internal unsafe static void OnCursorItemDrawn(CursorMonitor* monitor, MapsContainer* pItem, int cadEndIndex)
	{
	}

	/// <summary>
	/// Always returns false, so no input point is skipped by this monitor.
	/// </summary>
	internal unsafe static bool ShouldSkipInputPoint(AcEdInputPointMonitor* monitor, ObjectIdArray* entity, long marker)
	{
		return false;
	}

	/// <summary>
	/// Returns eOk without writing through appendToTooltip, additionalTooltip or computedPoint, so
	/// any values there stay as the caller set them.
	/// </summary>
	internal unsafe static Acad.ErrorStatus ProcessInputPoint(AcEdInputPointMonitor* monitor, bool* appendToTooltip, char** additionalTooltip, AcGiViewportDraw* drawContext, AcApDocument* document, bool pointComputed, int history, AcGePoint3d* lastPoint, AcGePoint3d* rawPoint, AcGePoint3d* grippedPoint, AcGePoint3d* cartesianSnappedPoint, AcGePoint3d* osnappedPoint, AcDb.OsnapMask osnapMask, HostRecordTwo* customOsnapModes, AcDb.OsnapMask osnapOverrides, HostRecordTwo* customOsnapOverrides, ObjectIdArray* apertureEntities, HostRecordOne* nestedApertureEntities, HostRecordNine* gsSelectionMarks, ObjectIdArray* keyPointEntities, HostRecordOne* nestedKeyPointEntities, HostRecordNine* keyPointGsSelectionMarks, HostRecordFour* alignmentPaths, AcGePoint3d* computedPoint, char* tooltipString)
	{
		return Acad.ErrorStatus.eOk;
	}

	internal unsafe static void OpenRun()
	{
		// Without a license the command returns quietly and the three-argument OpenRun is never
		// reached.
		bool flag = Module1.GotLicense() != 0;
		if (flag)
		{
			Module1.OpenRun(0L, 0L, -1);
		}
	}

	internal unsafe static void ResetNodeState(no* node)
	{
		Module1.ihm(node, 0);
	}

	internal unsafe static void ResetEntityState(nm* entity)
	{
		Module1.iho(entity, 0);
	}

	internal unsafe static void ResetNodeList(nn* list)
	{
		Module1.ihq(list, 0);
	}

	/// <summary>
	/// The object is always destroyed through DestroyFace3D. Its 112-byte storage is freed only when bit 0 of
	/// flags is set. The original pointer is returned either way, so after a freeing call the
	/// caller must not dereference it.
	/// </summary>
	internal unsafe static void* ReleaseFace3D(Face3D* face, uint flags)
	{
		Module1.DestroyFace3D(face);
		if ((flags & 1u) != 0u)
		{
			Module1.delete((void*)face, 112UL);
		}
		return (void*)face;
	}

	internal static int AbsoluteInt(int val)
	{
		// In C#'s default unchecked context, negating int.MinValue wraps back to int.MinValue, so
		// that one input comes back negative.
		return (val < 0) ? (-val) : val;
	}

	internal unsafe static void ResetConnector(cn* connector)
	{
		Module1.hdx(connector, 0);
	}

	internal unsafe static LineSection* GetFirstLineSection(DesignLineJig* jig)
	{
		// Returns null when the jig has no line node or the node reports zero (or fewer) sections.
		// Otherwise it returns section index 0.
		LineNode* lineNode = Module1.GetJigLineNode(jig);
		LineSection* result = null;
		if (lineNode != null && Module1.GetLineSectionCount(lineNode) > 0)
		{
			result = Module1.GetLineSection(lineNode, 0);
		}
		return result;
	}

	internal unsafe static void DisposeCircArc(AcGeCircArc3d* arc)
	{
		Module1.DestroyGeEntity3d((AcGeEntity3d*)arc);
	}

	/// <summary>
	/// Closing the editor removes the menus only, through CleanUpUserInterface; toolbars are left
	/// alone.
	/// </summary>
	internal unsafe static void OnEditorClosed(EditorReactor* reactor)
	{
		Module1.CleanUpUserInterface();
	}

	internal unsafe static void OnEditorReactorEvent(EditorReactor* reactor)
	{
	}

	internal unsafe static void ReleaseNativeValueThirteen(NativeValueThirteen* value)
	{
		// Same pattern as ReleaseOwnedHandle: a zero first field means nothing to close, and the
		// field is not cleared afterwards.
		if (*(long*)value != 0L)
		{
			Module1.CloseNativeValueFour((NativeValueFour*)value);
		}
	}

	internal unsafe static void OnDoubleClickEditEnd(AcDbDoubleClickEdit* edit)
	{
	}

	internal unsafe static void OnDoubleClickMapItem(DoubleClickMapItem* item)
	{
	}

	/// <summary>
	/// The reactor callbacks from here down to OnDatabaseActivated accept their notification
	/// arguments and return without reading or changing them.
	/// </summary>
	internal unsafe static void OnRxReactorUnloaded(AcRxEventReactor* reactor)
	{
	}

	internal unsafe static void OnEditorReactorUnloaded(AcEditorReactor* reactor)
	{
	}

	internal unsafe static void OnRxDatabaseOpened(AcRxEventReactor* reactor, AcDbDatabase* database, char* fileName)
	{
	}

	internal unsafe static void OnCommandEnded(AcEditorReactor* reactor, char* commandName)
	{
	}

	internal unsafe static void OnDwgBeginSave(AcEditorReactor* reactor, AcDbDatabase* database, CAdUiPathname* pathname)
	{
	}

	internal unsafe static void OnDwgEndSave(AcEditorReactor* reactor, AcDbDatabase* database, CAdUiPathname* pathname)
	{
	}

	internal unsafe static void OnCommandCancelled(AcEditorReactor* reactor, char* commandName, int flags)
	{
	}

	internal unsafe static void OnSelectionChanged(AcEditorReactor* reactor, int first, int second)
	{
	}

	internal unsafe static void OnUndoStep(AcEditorReactor* reactor, char* first, char* second)
	{
	}

	internal unsafe static void OnLayoutChanged(AcEditorReactor* reactor, long value)
	{
	}

	internal unsafe static void OnDatabaseMessage(AcEditorReactor* reactor, AcDbDatabase* database, HostRecordTen* message)
	{
	}

	internal unsafe static void OnPreviewStarted(AcEditorReactor* reactor, int mode)
	{
	}

	internal unsafe static void OnPreviewEnded(AcEditorReactor* reactor, int mode)
	{
	}

	internal unsafe static void OnDatabaseCreated(AcEditorReactor* reactor, AcDbDatabase* database)
	{
	}

	internal unsafe static void OnDatabaseDestroyed(AcEditorReactor* reactor, AcDbDatabase* database)
	{
	}

	internal unsafe static void OnDatabaseRenamed(AcEditorReactor* reactor, AcDbDatabase* database)
	{
	}

	internal unsafe static void OnIdle(AcEditorReactor* reactor)
	{
	}

	internal unsafe static void OnDatabaseActivated(AcEditorReactor* reactor, AcDbDatabase* database)
	{
	}

	internal static void PolyFill()
	{
		// PolyFill and ESTFill share PlyFill and differ only in the argument, 0 here and 1 in
		// ESTFill. Both are gated on GotLicense.
		bool flag = Module1.GotLicense() != 0;
		if (flag)
		{
			Module1.PlyFill(0);
		}
	}

	internal static void ESTFill()
	{
		bool flag = Module1.GotLicense() != 0;
		if (flag)
		{
			Module1.PlyFill(1);
		}
	}

	internal unsafe static int HandleElevationCommand(ElevationDlg* dialog, CommandEvt* ev)
	{
		// The three elevation handlers call kwb on the dialog as a FormDialog first, then a
		// dialog-specific step (ile, ilj or ilk), and always return 0 whatever either call did.
		Module1.kwb((FormDialog*)dialog);
		Module1.ile(dialog);
		return 0;
	}

	internal unsafe static int HandleElevationApply(ElevationDlg* dialog, CommandEvt* ev)
	{
		Module1.kwb((FormDialog*)dialog);
		Module1.ilj(dialog);
		return 0;
	}

	internal unsafe static int HandleElevationCancel(ElevationDlg* dialog, CommandEvt* ev)
	{
		Module1.kwb((FormDialog*)dialog);
		Module1.ilk(dialog);
		return 0;
	}

	/// <summary>
	/// A result is computed only when AFill and cont are both non-null and GetItemStruct(cont, 1)
	/// finds an item. ink maps the item to a value and inh maps that value to the returned type. In
	/// every other case the result is 0, which callers cannot tell apart from a type that inh
	/// itself reports as 0.
	/// </summary>
	internal unsafe static int GetTypeOfItem(MapsContainer* cont)
	{
		int result = 0;
		if (Module1.AFill != null && cont != null)
		{
			ItemStruct* item = Module1.GetItemStruct(cont, 1);
			if (item != null)
			{
				int value = Module1.ink(Module1.AFill, item);
				result = Module1.inh(Module1.AFill, value);
			}
		}
		return result;
	}

	/// <summary>
	/// Only the two pointers are exchanged; the DuctEndInfo records they point at are not touched.
	/// </summary>
	internal unsafe static void SwapDuctEndInfo(DuctEndInfo** Swap1, DuctEndInfo** Swap2)
	{
		DuctEndInfo* ptr = *Swap1;
		*Swap1 = *Swap2;
		*Swap2 = ptr;
	}

	internal unsafe static FabricationJob* GetCurrentPMJob()
	{
		FabricationJob* result = null;
		// Null is returned when DocVars is null or GetDocData finds no entry. Otherwise the job
		// comes from GetDocDataJob on a second GetDocData call made with the same arguments.
		if (Module1.DocVars != null && Module1.GetDocData(Module1.DocVars, 0L, 0, 0) != null)
		{
			result = Module1.GetDocDataJob(Module1.GetDocData(Module1.DocVars, 0L, 0, 0));
		}
		return result;
	}

	/// <summary>
	/// The first 8 bytes are read as a handle. Short-circuit evaluation means kza is called only
	/// for a nonzero handle, and the result is 1 only when kza also reports nonzero.
	/// </summary>
	internal unsafe static int IsGfnParamsSet(GFNParams* parameters)
	{
		ulong handle = (ulong)(*(long*)parameters);
		return (handle != 0UL && Module1.kza(handle) != 0) ? 1 : 0;
	}

	internal unsafe static void ResetPositionDialog(PositionDlg* dialog)
	{
		// Both reset paths end with ipj after their own first step (ioz or ipa), and
		// OnPositionCommand calls ipj alone.
		Module1.ioz(dialog, 0);
		Module1.ipj(dialog);
	}

	internal unsafe static void ApplyPositionDefaults(PositionDlg* dialog)
	{
		Module1.ipa(dialog, 0);
		Module1.ipj(dialog);
	}

	internal unsafe static int OnPositionCommand(PositionDlg* dialog, CommandEvt* ev)
	{
		Module1.ipj(dialog);
		return 0;
	}

	internal unsafe static int OnPositionUpdateCommand(PositionDlg* dialog, CommandEvt* ev)
	{
		// OnPositionUpdateCommand, OnPositionEvent and RefreshPositionDialog all reduce to the
		// same iph(dialog, 0) call; the two handlers ignore their event and return 0.
		Module1.iph(dialog, 0);
		return 0;
	}

	internal unsafe static int OnPositionEvent(PositionDlg* dialog, Event* ev)
	{
		Module1.iph(dialog, 0);
		return 0;
	}

	internal unsafe static void RefreshPositionDialog(PositionDlg* dialog)
	{
		Module1.iph(dialog, 0);
	}

	internal unsafe static void ClearSpoolSection(oj* section)
	{
		Module1.ipm(section, 0);
	}

	internal unsafe static void ClearMenuEntry(oi* entry)
	{
		Module1.ipv(entry, 0);
	}

	internal unsafe static void FinalizeMappedItem(mh* item)
	{
		Module1.iqg(item);
	}

	internal unsafe static void SwapItemStructs(ItemStruct** Swap1, ItemStruct** Swap2)
	{
		ItemStruct* ptr = *Swap1;
		*Swap1 = *Swap2;
		*Swap2 = ptr;
	}

	internal unsafe static int GetItemTextCode(ItemTextInfo* info)
	{
		// Returns the same fixed code for every info object; the argument is not read.
		return 520101;
	}

	internal unsafe static void FinalizeDpHandle(dp* handle)
	{
		Module1.iqn(handle);
	}

	internal unsafe static int CanConfineFill(FillObject* fill, Rect3D* confineTo)
	{
		// Always reports that the fill can be confined, without looking at the rectangle.
		return 1;
	}

	internal unsafe static void OnFillItemMoved(FillObject* fill, MapsContainer* item, Point3D* offsetVec)
	{
	}

	internal unsafe static int GetFillPriority(FillObject* fill)
	{
		return 0;
	}

	internal unsafe static int GetFillCount(FillObject* fill)
	{
		return 0;
	}

	internal unsafe static int HandleFillStartCommand(FillStartDlg* dialog, CommandEvt* ev)
	{
		// Example: id 768 runs isz on the dialog, id 769 closes it through CloseFillStartDialog,
		// and any other id does nothing. Every path returns 0, so the return value carries no
		// information about which branch ran.
		int commandId = Module1.GetCommandId(ev);
		int result;
		if (commandId != 768)
		{
			if (commandId == 769)
			{
				Module1.CloseFillStartDialog(dialog);
			}
			result = 0;
		}
		else
		{
			Module1.isz(dialog);
			result = 0;
		}
		return result;
	}

	internal unsafe static int CloseFillStartDialog(FillStartDlg* dialog)
	{
		// The dialog is closed through its AppFrame base with kzt, and 0 is returned regardless of
		// the result of kzt.
		Module1.kzt((AppFrame*)dialog);
		return 0;
	}

	internal unsafe static MapsContainer* FindFoNodeItem(FONode* node, int skipStraight, int* endin, int* endout)
	{
		return null;
	}

	internal unsafe static void SerializeObject(CObject* obj, CArchive* ar)
	{
	}

	internal unsafe static void ValidateCObject(CObject* obj)
	{
	}

	internal unsafe static void DumpCObject(CObject* obj, CDumpContext* dc)
	{
	}

	internal unsafe static void ExchangeCWndData(CWnd* window, CDataExchange* pDX)
	{
	}

	internal unsafe static int HandleContextGroupCommand(ContextGroupObj* group, CommandEvt* ev)
	{
		// The system database is edited through EditSystemDB before iwa runs on the group, and the
		// event is not read.
		Module1.EditSystemDB();
		Module1.iwa(group);
		return 0;
	}

	internal unsafe static int QueryInitialDims(InitialDimsObj* dims)
	{
		return 0;
	}

	internal unsafe static int AdjustInitialDimsButtons(InitialDimsObj* dims, wRect* adjustBtnHt)
	{
		return 0;
	}

	internal unsafe static int AdjustElevGroupButtons(ElevGroupObj* group, wRect* adjustBtnHt)
	{
		return 0;
	}

	internal unsafe static int AdjustModeGroupButtons(ModeGroupObj* group, wRect* adjustBtnHt)
	{
		return 0;
	}

	internal unsafe static bool IsGroupEnabled(GroupObj* group)
	{
		return true;
	}

	internal unsafe static int GetPreviewResult(PreviewDlg* dialog)
	{
		// GetPreviewResult, GetItemsListResult and GetDefinedSpoolsResult all return kzs on the
		// dialog viewed as a FormDialog.
		return Module1.kzs((FormDialog*)dialog);
	}

	internal unsafe static void ReleaseKernelDescriptor(AcGsKernelDescriptor* descriptor)
	{
		// Destroys the descriptor through its HostRecordEight view, passing 0 as the second
		// argument.
		Module1.DestroyHostRecordEight((HostRecordEight*)descriptor, 0);
	}

	internal unsafe static void PrepareUniqueStringMove(bool bSameBuffer, AcUniqueString** pDest, ulong nBufLen, AcUniqueString** pSource, ulong nCount)
	{
	}

	/// <summary>
	/// Same check sequence as CopyBytesChecked. A zero size returns 0 first, a null pointer returns
	/// 22, and a destination smaller than the source returns 34. Otherwise it copies with memmove
	/// and returns 0.
	/// </summary>
	internal unsafe static int CopyUniqueStringsChecked(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
	{
		int result;
		if (_SourceSize == 0UL)
		{
			result = 0;
		}
		else
		{
			if (_Destination == null)
			{
				*Module1._errno() = 22;
				Module1._invalid_parameter_noinfo();
				result = 22;
			}
			else
			{
				if (_Source == null)
				{
					*Module1._errno() = 22;
					Module1._invalid_parameter_noinfo();
					result = 22;
				}
				else
				{
					if (_DestinationSize < _SourceSize)
					{
						*Module1._errno() = 34;
						Module1._invalid_parameter_noinfo();
						result = 34;
					}
					else
					{
						Module1.memmove(_Destination, _Source, _SourceSize);
						result = 0;
					}
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Each AcUniqueString pointer takes 8 bytes, so counts are multiplied by 8. For example,
	/// nCount 5 copies 40 bytes. Shared buffers use the memmove-based CopyUniqueStringsChecked, and
	/// separate buffers use memcpy_s.
	/// </summary>
	internal unsafe static void MoveUniqueStrings(AcUniqueString** pDest, ulong nBufLen, AcUniqueString** pSource, ulong nCount, bool bSameBuffer)
	{
		Module1.PrepareUniqueStringMove(bSameBuffer, pDest, nBufLen, pSource, nCount);
		if (nCount > 0UL)
		{
			if (bSameBuffer)
			{
				Module1.CopyUniqueStringsChecked((void*)pDest, nBufLen * 8UL, (void*)pSource, nCount * 8UL);
			}
			else
			{
				Module1.memcpy_s((void*)pDest, nBufLen * 8UL, (void*)pSource, nCount * 8UL);
			}
		}
	}

	internal unsafe static void OnExtensionModuleUnload(CAcExtensionModule* module)
	{
	}

	internal unsafe static void RedrawOrbitDrawable(OrbitGadget* gadget)
	{
		// The gadget is passed to lcp as a plain AcGiDrawable; nothing else is done with it here.
		Module1.lcp((AcGiDrawable*)gadget);
	}

	internal unsafe static bool IsOrbitGadgetSelectable(OrbitGadget* gadget)
	{
		return false;
	}

	/// <summary>
	/// The drawable-query helpers that follow answer with fixed values: a geometry type, no
	/// subentity hit, no extents, no world draw and zero viewport flags.
	/// </summary>
	internal unsafe static AcGiDrawable.DrawableType GetDrawableType(AcGiDrawable* drawable)
	{
		return AcGiDrawable.DrawableType.kGeometry;
	}

	internal unsafe static bool IsDrawableSubentityHit(AcGiDrawable* drawable, ulong first, ulong second, bool flag)
	{
		return false;
	}

	internal unsafe static bool TryGetDrawableExtents(AcGiDrawable* drawable, AcDbExtents* extents)
	{
		return false;
	}

	internal unsafe static bool ShouldWorldDraw(OrbitGadget* gadget, AcGiWorldDraw* wd)
	{
		return false;
	}

	internal unsafe static uint GetViewportDrawFlags(AcGiDrawable* drawable, AcGiViewportDraw* vd)
	{
		return 0U;
	}

	internal unsafe static void ReleaseCx(cx* value)
	{
		Module1.izs(value);
	}

	internal unsafe static int HandleHyperLinkCommand(HyperLinkList* list, CommandEvt* ev)
	{
		int result = Module1.ldm((DialogFrame*)list);
		Module1.kzt((AppFrame*)list);
		return result;
	}

	internal unsafe static void DisposePlane(AcGePlane* plane)
	{
		Module1.DestroyGeEntity3d((AcGeEntity3d*)plane);
	}

	internal unsafe static void ResetPlState(pl* state)
	{
		Module1.jax(state, 0);
	}

	internal unsafe static void ClearHostRecordSeven(HostRecordSeven* state)
	{
		Module1.DestroyHostRecordSeven(state, 0);
	}

	/// <summary>
	/// AcGeVector3d holds three doubles, so element counts are multiplied by 24. Example: nBufLen 4
	/// and nCount 2 give a 96-byte destination and a 48-byte source. The same buffer goes through
	/// the memmove-based CopyVector3dChecked, and different buffers through memcpy_s.
	/// </summary>
	internal unsafe static void MoveVector3dArray(AcGeVector3d* pDest, ulong nBufLen, AcGeVector3d* pSource, ulong nCount, bool bSameBuffer)
	{
		Module1.PrepareVector3dMove(bSameBuffer, pDest, nBufLen, pSource, nCount);
		if (nCount > 0UL)
		{
			if (bSameBuffer)
			{
				Module1.CopyVector3dChecked((void*)pDest, nBufLen * 24UL, (void*)pSource, nCount * 24UL);
			}
			else
			{
				Module1.memcpy_s((void*)pDest, nBufLen * 24UL, (void*)pSource, nCount * 24UL);
			}
		}
	}

	internal unsafe static void PrepareVector3dMove(bool bSameBuffer, AcGeVector3d* pDest, ulong nBufLen, AcGeVector3d* pSource, ulong nCount)
	{
	}

	/// <summary>
	/// Identical checks and codes to CopyBytesChecked; only the callers' element size differs, and
	/// it is already folded into the byte sizes passed in.
	/// </summary>
	internal unsafe static int CopyVector3dChecked(void* _Destination, ulong _DestinationSize, void* _Source, ulong _SourceSize)
	{
		int result;
		if (_SourceSize == 0UL)
		{
			result = 0;
		}
		else
		{
			if (_Destination == null)
			{
				*Module1._errno() = 22;
				Module1._invalid_parameter_noinfo();
				result = 22;
			}
			else
			{
				if (_Source == null)
				{
					*Module1._errno() = 22;
					Module1._invalid_parameter_noinfo();
					result = 22;
				}
				else
				{
					if (_DestinationSize < _SourceSize)
					{
						*Module1._errno() = 34;
						Module1._invalid_parameter_noinfo();
						result = 34;
					}
					else
					{
						Module1.memmove(_Destination, _Source, _SourceSize);
						result = 0;
					}
				}
			}
		}
		return result;
	}

	internal unsafe static void ResetPmState(pm* state)
	{
		Module1.jbw(state, 0);
	}

	/// <summary>
	/// Exchanges the two ContainerEndPoint pointers, not the end-point data itself.
	/// </summary>
	internal unsafe static void SwapContainerEndPoints(ContainerEndPoint** Swap1, ContainerEndPoint** Swap2)
	{
		ContainerEndPoint* ptr = *Swap1;
		*Swap1 = *Swap2;
		*Swap2 = ptr;
	}

	internal unsafe static int GetItemsListResult(ItemsList* list)
	{
		return Module1.kzs((FormDialog*)list);
	}

	internal unsafe static void DisposeWrappedPane(WrappedPane* pane)
	{
		// The wrapped pane is destroyed through its Pane base, with no extra cleanup of its own.
		Module1.DestroyPane((Pane*)pane);
	}

	internal unsafe static int HandleOleTreeExpand(OleTreeView* view, CommandEvt* ev)
	{
		// The expand, collapse and select handlers differ only in the code passed to jcp (3, 4 and
		// 5), and each returns jcp's result.
		return Module1.jcp(view, 3U);
	}

	internal unsafe static int HandleOleTreeCollapse(OleTreeView* view, CommandEvt* ev)
	{
		return Module1.jcp(view, 4U);
	}

	internal unsafe static int HandleOleTreeSelect(OleTreeView* view, CommandEvt* ev)
	{
		return Module1.jcp(view, 5U);
	}

	internal unsafe static CRuntimeClass* GetCommonRuntimeClass()
	{
		return Module1.lhe();
	}

	internal unsafe static AFX_MSGMAP* GetMapControlBarMessageMap(MapControlBar* bar)
	{
		return Module1.MapControlBarMessageMap();
	}

	internal unsafe static bool IsMapControlBarVisible(MapControlBar* bar)
	{
		// Visibility is decided by lhb on the bar's CAdUiDockControlBar base.
		return Module1.lhb((CAdUiDockControlBar*)bar);
	}

	/// <summary>
	/// Creation is delegated to the dock control bar's create handler, and its result is returned
	/// unchanged.
	/// </summary>
	internal unsafe static int CreateMapControlBar(MapControlBar* bar, tagCREATESTRUCTW* lpCreateStruct)
	{
		return Module1.DockControlBarOnCreate((CAdUiDockControlBar*)bar, lpCreateStruct);
	}

	internal unsafe static CRuntimeClass* GetDockBarRuntimeClass()
	{
		// The dock bar, item toolbar, fill toolbar, icon toolbar and control toolbar runtime-class
		// getters all return the same jcr() result.
		return Module1.jcr();
	}

	internal unsafe static AFX_MSGMAP* GetItemToolBarMessageMap(ItemToolBar* bar)
	{
		return Module1.ItemToolBarMessageMap();
	}

	internal unsafe static CRuntimeClass* GetToolBarRuntimeClass()
	{
		return Module1.jcr();
	}

	internal unsafe static AFX_MSGMAP* GetFillToolBarMessageMap(FillToolBar* bar)
	{
		return Module1.FillToolBarMessageMap();
	}

	internal unsafe static int CreateFillToolBar(FillToolBar* bar)
	{
		// Passes 0 as jec's second argument and returns whatever jec reports.
		return Module1.jec(bar, 0L);
	}

	internal unsafe static int ValidateFillToolBar(FillToolBar* bar)
	{
		// The fill and icon toolbar checks both run jdb on the bar viewed as a MapControlBar.
		return Module1.jdb((MapControlBar*)bar);
	}

	internal unsafe static CRuntimeClass* GetFillToolBarRuntimeClass()
	{
		return Module1.jcr();
	}

	internal unsafe static AFX_MSGMAP* GetIconToolBarMessageMap(IconToolBar* bar)
	{
		return Module1.IconToolBarMessageMap();
	}

	internal unsafe static int OnIconToolBarCreate(IconToolBar* bar, tagCREATESTRUCTW* lpCreateStruct)
	{
		// The result of MapControlBarOnCreate is ignored, so this handler reports 0 even if
		// creation fails. CreateControlToolBarChecked keeps -1 in that case instead.
		Module1.MapControlBarOnCreate((MapControlBar*)bar, lpCreateStruct);
		return 0;
	}

	internal unsafe static int CreateIconToolBar(IconToolBar* bar, tagCREATESTRUCTW* lpCreateStruct)
	{
		// Goes through CreateMapControlBar, which uses the dock control bar create handler rather
		// than MapControlBarOnCreate.
		return Module1.CreateMapControlBar((MapControlBar*)bar, lpCreateStruct);
	}

	internal unsafe static int ValidateIconToolBar(IconToolBar* bar)
	{
		return Module1.jdb((MapControlBar*)bar);
	}

	internal unsafe static CRuntimeClass* GetIconToolBarRuntimeClass()
	{
		return Module1.jcr();
	}

	internal unsafe static AFX_MSGMAP* GetControlToolBarMessageMap(ControlToolBar* bar)
	{
		return Module1.ControlToolBarMessageMap();
	}

	internal unsafe static int CreateControlToolBar(ControlToolBar* bar, tagCREATESTRUCTW* lpCreateStruct)
	{
		return Module1.CreateMapControlBar((MapControlBar*)bar, lpCreateStruct);
	}

	internal unsafe static int CreateControlToolBarChecked(ControlToolBar* bar, tagCREATESTRUCTW* lpCreateStruct)
	{
		int result = -1;
		if (Module1.MapControlBarOnCreate((MapControlBar*)bar, lpCreateStruct) != -1)
		{
			// Bitwise complement of -1 is 0, so a successful create returns 0 and a failed one
			// (MapControlBarOnCreate returned -1) keeps -1.
			result = ~result;
		}
		return result;
	}

	internal unsafe static CRuntimeClass* GetControlToolBarRuntimeClass()
	{
		return Module1.jcr();
	}

	internal unsafe static AFX_MSGMAP* GetPositionBarMessageMap(PositionDlgBar* bar)
	{
		return Module1.PositionBarMessageMap();
	}

	internal unsafe static int HandleWrappedPaneCommand(WrappedPane* pane, CommandEvt* ev)
	{
		// The wrapped pane's command, popup, click, right-click and mouse-move events are
		// forwarded to the generic Window handlers, and their results are returned unchanged.
		return Module1.HandleWindowCommand((Window*)pane, ev);
	}

	internal unsafe static int HandleWrappedPanePopup(WrappedPane* pane, PopupEvt* ev)
	{
		return Module1.HandleWindowPopup((Window*)pane, ev);
	}

	internal unsafe static int HandleWrappedPaneClick(WrappedPane* pane, MouseClickEvt* ev)
	{
		return Module1.lhn((Window*)pane, ev);
	}

	internal unsafe static int HandleWrappedPaneRightClick(WrappedPane* pane, MouseClickEvt* ev)
	{
		return Module1.lhm((Window*)pane, ev);
	}

	internal unsafe static int HandleWrappedPaneMouseMove(WrappedPane* pane, MouseMoveEvt* ev)
	{
		return Module1.HandleWindowMouseMove((Window*)pane, ev);
	}

	internal unsafe static void ReleaseNativeValueFourteen(NativeValueFourteen* handle)
	{
		// Closes through CloseNativeValueSeven only when the first 8 bytes are nonzero, and leaves
		// the field as it was.
		if (*(long*)handle != 0L)
		{
			Module1.CloseNativeValueSeven((NativeValueSeven*)handle);
		}
	}

	internal unsafe static bool CanTextJigContinue(MapsTextJig* jig)
	{
		return true;
	}

	internal unsafe static void SwapStorables(Storable** Swap1, Storable** Swap2)
	{
		// Swaps the two Storable pointers; the objects stay where they are.
		Storable* ptr = *Swap1;
		*Swap1 = *Swap2;
		*Swap2 = ptr;
	}

	internal unsafe static void DisposeLine3d(AcGeLine3d* line)
	{
		Module1.DestroyGeEntity3d((AcGeEntity3d*)line);
	}

	internal unsafe static int HandleNewFillSize(NewFillDlg* dialog, SizeEvt* ev)
	{
		// A null size event returns 0 without calling jia; otherwise jia's result is returned.
		int result = 0;
		if (ev != null)
		{
			result = Module1.jia(dialog);
		}
		return result;
	}

	internal unsafe static int HandleNewFillEvent(NewFillDlg* dialog, int eventId, void* eventData)
	{
		// Only event id 1076 is handled. Any other id returns -1 without touching the dialog, and
		// the three Dispatch methods below follow the same rule.
		int result = -1;
		if (eventId == 1076)
		{
			result = Module1.jid(dialog, eventData);
		}
		return result;
	}

	internal unsafe static int DispatchNewFillUpdate(NewFillDlg* dialog, int eventId, void* eventData)
	{
		int result = -1;
		if (eventId == 1076)
		{
			result = Module1.HandleNewFillValueChanged(dialog, eventData);
		}
		return result;
	}

	/// <summary>
	/// eventData must point at an int. Null data gives -1. Non-null data gives 0 even when AFill is
	/// null, in which case nothing is updated. Example: data holding 7 with AFill set calls
	/// imv(AFill, 7, 1, 0).
	/// </summary>
	internal unsafe static int HandleNewFillValueChanged(NewFillDlg* dialog, void* eventData)
	{
		int result = -1;
		if (eventData != null)
		{
			result = 0;
			if (Module1.AFill != null)
			{
				Module1.imv(Module1.AFill, *(int*)eventData, 1, 0L);
			}
		}
		return result;
	}

	internal unsafe static int DispatchNewFillNotify(NewFillDlg* dialog, int eventId, void* eventData)
	{
		int result = -1;
		if (eventId == 1076)
		{
			result = Module1.jir(dialog, eventData);
		}
		return result;
	}

	internal unsafe static int DispatchNewFillCommand(NewFillDlg* dialog, int eventId, void* eventData)
	{
		int result = -1;
		if (eventId == 1076)
		{
			result = Module1.jiw(dialog, eventData);
		}
		return result;
	}

	internal unsafe static int HandleNewFillCommand(NewFillDlg* dialog, CommandEvt* ev)
	{
		return Module1.HandleWindowCommand((Window*)dialog, ev);
	}

	internal unsafe static int ReleaseFittingInserter(DesignFittingInserter* inserter)
	{
		// Reads the first 8 bytes of the inserter as a handle. It returns 1 only when a handle was
		// present and passed to ReleaseInserterHandle; it returns 0 when there was nothing to release. The field is
		// not cleared here.
		ulong handle = (ulong)(*(long*)inserter);
		int result;
		if (handle == 0UL)
		{
			result = 0;
		}
		else
		{
			Module1.ReleaseInserterHandle(handle);
			result = 1;
		}
		return result;
	}

	internal unsafe static void ResetPvState(pv* state)
	{
		Module1.jjj(state, 0);
	}

	internal unsafe static int HandleOlePageActivate(OlePageView* view)
	{
		// jkl runs only when the list has exactly one entry, that entry is non-null and a drawing
		// view exists. The checks short-circuit left to right, and the method returns 0 in every
		// case.
		if (Module1.GetListViewCount((ListView*)view) == 1 && Module1.GetListViewEntry((ListView*)view, 0) != null && Module1.acedGetAcadDwgView() != null)
		{
			Module1.jkl(view, 0L);
		}
		return 0;
	}

	internal unsafe static int OnOlePageNotify(OlePageView* view, LVNotifyEvt* ev)
	{
		// Every notification is answered with 1, whatever the event.
		return 1;
	}

	internal unsafe static int RouteOlePageCommandA(OlePageView* view, void* who, c.gh how)
	{
		// RouteOlePageCommandA and RouteOlePageCommandB differ only in the command constant passed
		// to lkw; the remaining arguments are the same fixed values.
		return Module1.lkw((EvtFul*)view, who, how, 32966U, -1, 0U, 0L);
	}

	internal unsafe static int RouteOlePageCommandB(OlePageView* view, void* who, c.gh how)
	{
		return Module1.lkw((EvtFul*)view, who, how, 32967U, -1, 0U, 0L);
	}

	internal unsafe static int HandlePolyFillCommand(PolyFillDlg* dialog, CommandEvt* ev)
	{
		// SetSpec runs for every command event, which is not inspected, and 0 is returned.
		Module1.SetSpec();
		return 0;
	}

	internal unsafe static void ResetPzState(pz* state)
	{
		Module1.jmn(state, 0);
	}

	internal unsafe static void ResetPyState(py* state)
	{
		Module1.jmp(state, 0);
	}

	internal unsafe static void ResetCkState(ck* state)
	{
		Module1.hnw(state, 0);
	}

	internal unsafe static int CanSpoolerClose(Spooler* spooler, CommandEvt* ev)
	{
		// Always allows the spooler to close.
		return 1;
	}

	internal unsafe static int GetDefinedSpoolsResult(DefinedSpools* dialog)
	{
		return Module1.kzs((FormDialog*)dialog);
	}

	internal unsafe static int couldBeAuto(ItemStruct* item, MapReal* val, int DimPos)
	{
		// Always answers 0, whatever the item, value or dimension position.
		return 0;
	}

	internal unsafe static int getApplication(IDispatch** pVal)
	{
		// *pVal is written only when an IDispatch is obtained. On failure it keeps its previous
		// contents and the method returns 0, so callers should test the return value before
		// reading *pVal.
		IDispatch* ptr = Module1.GetIDispatch((CCmdTarget*)Module1.acedGetAcadWinApp(), 1);
		int result;
		if (ptr == null)
		{
			result = 0;
		}
		else
		{
			*pVal = ptr;
			result = 1;
		}
		return result;
	}

	internal static void UpdateUserInterface(int doToolBar)
	{
		// A nonzero doToolBar cleans up toolbars, then menus, then recreates the menus before the
		// toolbars are created. Zero skips the cleanup and menu work and only calls
		// CreateToolbars.
		if (doToolBar != 0)
		{
			Module1.CleanUpToolbars();
			Module1.CleanUpMenus();
			Module1.CreateMenus();
		}
		Module1.CreateToolbars();
	}

	internal static void CleanUpUserInterface()
	{
		Module1.CleanUpMenus();
	}

	internal unsafe static void ReleaseBstr(_bstr_t* bstr)
	{
		// The bstr's first 8 bytes are its data pointer. After ReleaseBstrData the field is set to
		// zero, so a second call on the same _bstr_t finds zero and does nothing.
		ulong data = (ulong)(*(long*)bstr);
		if (data != 0UL)
		{
			Module1.ReleaseBstrData(data);
			*(long*)bstr = 0L;
		}
	}

	/// <summary>
	/// Always throws, carrying the primary and the nested exception together.
	/// </summary>
	internal static void ThrowModuleLoadNestedError(Exception innerException, Exception nestedException)
	{
		throw new ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
	}

	internal static void ThrowModuleLoadError(string errorMessage)
	{
		throw new ModuleLoadException(errorMessage);
	}

	internal static void ThrowModuleLoadError(string errorMessage, Exception innerException)
	{
		throw new ModuleLoadException(errorMessage, innerException);
	}

	/// <summary>
	/// Adds the handler to the module uninitializer's list.
	/// </summary>
	internal static void RegisterUninitializeHandler(EventHandler handler)
	{
		ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
	}

	internal static bool __scrt_is_safe_for_managed_code()
	{
		// True only when the stored native reason value is above 1, so stored values 0 and 1 give
		// false.
		return Module1.__scrt_native_dllmain_reason > 1U;
	}

	[SecuritySafeCritical]
	internal unsafe static int ReleaseCookie(void* cookie)
	{
		GC.KeepAlive(2147483647);
		return 0;
	}

	[SecuritySafeCritical]
	internal unsafe static bool IsNativeStartupPending()
	{
		// True in either of two cases. In the first, jqb is true and gtw is false. In the second,
		// jqc is true, guc is false and the native startup state is still uninitialized. The &&
		// and || operators short-circuit, so later fields are read only when needed.
		return (Module1.jqb() && !Module1.gtw) || (Module1.jqc() && !Module1.guc && Module1.__scrt_current_native_startup_state == Module1.__scrt_native_startup_state.uninitialized);
	}

	internal static bool IsNativeInitialized()
	{
		return Module1.gtu;
	}

	/// <summary>
	/// The reset methods from here to ResetLoadProgressD each clear one loader field: counters and
	/// indexes to 0, the flag to false, and each Progress to its default value.
	/// </summary>
	internal static void ClearLoaderCounter()
	{
		Module1.gty = 0;
	}

	internal static void ClearLoaderIndex()
	{
		Module1.gtp = 0;
	}

	internal static void ClearLoaderFlag()
	{
		Module1.gua = false;
	}

	internal static void ResetLoadProgressA()
	{
		Module1.gub = default(Progress);
	}

	internal static void ResetLoadProgressB()
	{
		Module1.gtr = default(Progress);
	}

	internal static void ResetLoadProgressC()
	{
		Module1.gud = default(Progress);
	}

	internal static void ResetLoadProgressD()
	{
		Module1.gtt = default(Progress);
	}

	[SecuritySafeCritical]
	internal unsafe static void ReportModuleLoadFailure(LanguageSupport* support)
	{
		// The fixed failure message is passed to jrd through the support object's ql view, and jqf
		// runs afterwards.
		Module1.jrd((ql*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		Module1.jqf();
	}
}
