// Plain stand-in of the plug-in core's window toolkit (dialogs, panes, tool bars, menus, events) that Module1 calls: no windows are drawn, state words record what was asked.
using c;

internal unsafe partial class Module1
{
    // Menus present, and tool bar sets created since the last clean-up.
    internal static int Menus, Toolbars;
    static CRuntimeClass* runtimeClass = Zeroed<CRuntimeClass>();
    static AFX_MSGMAP* messageMap = Zeroed<AFX_MSGMAP>();

    internal static void CreateMenus() => Menus = 1;
    internal static void CleanUpMenus() => Menus = 0;
    internal static void CreateToolbars() => Toolbars++;
    internal static void CleanUpToolbars() => Toolbars = 0;
    internal static void UpdateTitleBarText(int withDocument) { }

    // Dialog state words: 1 started, 2 closed; a form's state is its result.
    internal static void isz(FillStartDlg* dialog) => dialog->State = 1;
    internal static void kzt(AppFrame* frame) => frame->State = 2;
    internal static int kzs(FormDialog* dialog) => dialog->State;
    internal static int ldm(DialogFrame* frame) => frame->State;
    internal static void kwb(FormDialog* dialog) { }
    internal static void ile(ElevationDlg* dialog) => dialog->State = 1;
    internal static void ilj(ElevationDlg* dialog) => dialog->State = 1;
    internal static void ilk(ElevationDlg* dialog) => dialog->State = 2;
    internal static void ioz(PositionDlg* dialog, int flags) => dialog->Count = 0;
    internal static void ipa(PositionDlg* dialog, int flags) => dialog->Count = 0;
    internal static void iph(PositionDlg* dialog, int flags) => dialog->Count++;
    internal static void ipj(PositionDlg* dialog) => dialog->Count++;
    internal static void iwa(ContextGroupObj* group) => group->Count++;
    internal static int jia(NewFillDlg* dialog) => 0;
    internal static int jid(NewFillDlg* dialog, void* eventData) => 0;
    internal static int jir(NewFillDlg* dialog, void* eventData) => 0;
    internal static int jiw(NewFillDlg* dialog, void* eventData) => 0;

    // Events and list views: a command event carries its id; a list view's buffer holds its entries.
    internal static int GetCommandId(CommandEvt* ev) => ev->Id;
    internal static int GetListViewCount(ListView* view) => view->Count;
    internal static void* GetListViewEntry(ListView* view, int index) => index < view->Count ? ((void**)view->Data)[index] : null;
    internal static void jkl(OlePageView* view, long data) => view->State = 1;
    internal static int jcp(OleTreeView* view, uint action) => 0;
    internal static int HandleWindowCommand(Window* window, CommandEvt* ev) => 0;
    internal static int HandleWindowPopup(Window* window, PopupEvt* ev) => 0;
    internal static int lhn(Window* window, MouseClickEvt* ev) => 0;
    internal static int lhm(Window* window, MouseClickEvt* ev) => 0;
    internal static int HandleWindowMouseMove(Window* window, MouseMoveEvt* ev) => 0;
    internal static int lkw(EvtFul* target, void* who, gh how, uint command, int index, uint flags, long data) => 0;
    internal static void DestroyPane(Pane* pane) => Release(pane, 0);

    // Tool bars: created is state 1, and the runtime class and message map are one shared block each.
    internal static int MapControlBarOnCreate(MapControlBar* bar, tagCREATESTRUCTW* createStruct)
    {
        bar->State = 1;
        return 0;
    }
    internal static int jdb(MapControlBar* bar) => bar->State != 0 ? 1 : 0;
    internal static int jec(FillToolBar* bar, long style)
    {
        bar->State = 1;
        return 0;
    }
    internal static CRuntimeClass* jcr() => runtimeClass;
    internal static CRuntimeClass* lhe() => runtimeClass;
    internal static AFX_MSGMAP* MapControlBarMessageMap() => messageMap;
    internal static AFX_MSGMAP* ItemToolBarMessageMap() => messageMap;
    internal static AFX_MSGMAP* FillToolBarMessageMap() => messageMap;
    internal static AFX_MSGMAP* IconToolBarMessageMap() => messageMap;
    internal static AFX_MSGMAP* ControlToolBarMessageMap() => messageMap;
    internal static AFX_MSGMAP* PositionBarMessageMap() => messageMap;
}
