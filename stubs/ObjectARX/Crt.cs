// C runtime and mixed-mode module support that Module1 calls and no file holds, done for real in C#: memory, errno, checked copies, new/delete, module-load errors.
using System;
using System.Runtime.InteropServices;
using d;

internal unsafe partial class Module1
{
    static int* errnoSlot = (int*)Marshal.AllocHGlobal(sizeof(int));

    internal static int* _errno() => errnoSlot;

    // No invalid-parameter handler is installed in this process, so the report returns to the caller.
    internal static void _invalid_parameter_noinfo() { }

    // Copies backwards when the destination starts inside the source, so overlapping ranges come out right.
    internal static void* memmove(void* dest, void* src, ulong count)
    {
        byte* d = (byte*)dest, s = (byte*)src;
        if (d < s) for (ulong i = 0; i < count; i++) d[i] = s[i];
        else for (ulong i = count; i > 0; i--) d[i - 1] = s[i - 1];
        return dest;
    }

    // memcpy_s: 0 copies nothing; a null destination gives 22; a null source or a short destination clears the destination and gives 22 or 34.
    internal static int memcpy_s(void* dest, ulong destSize, void* src, ulong count)
    {
        if (count == 0) return 0;
        if (dest == null) { *_errno() = 22; _invalid_parameter_noinfo(); return 22; }
        if (src == null || destSize < count)
        {
            for (ulong i = 0; i < destSize; i++) ((byte*)dest)[i] = 0;
            *_errno() = src == null ? 22 : 34;
            _invalid_parameter_noinfo();
            return *_errno();
        }
        Buffer.MemoryCopy(src, dest, destSize, count);
        return 0;
    }
    // The inline copies of memcpy_s under the names the plug-in was built with.
    internal static int CopyBytesDirect(void* dest, ulong destSize, void* src, ulong count) => memcpy_s(dest, destSize, src, count);
    internal static int SafeMemCopyBytes(void* dest, ulong destSize, void* src, ulong count) => memcpy_s(dest, destSize, src, count);
    internal static int SafeMemCopyRefs(void* dest, ulong destSize, void* src, ulong count) => memcpy_s(dest, destSize, src, count);
    internal static int SafeMemCopyInts(void* dest, ulong destSize, void* src, ulong count) => memcpy_s(dest, destSize, src, count);

    // operator new and the plain and sized operator delete; every native block of the stand-ins comes from this one heap.
    internal static void* @new(ulong size) => (void*)Marshal.AllocHGlobal((IntPtr)(long)size);
    internal static void delete(void* p) { if (p != null) Marshal.FreeHGlobal((IntPtr)p); }
    internal static void delete(void* p, ulong size) => delete(p);

    // Mixed-mode module start-up state.
    internal enum __scrt_native_startup_state { uninitialized, initializing, initialized }
    internal static __scrt_native_startup_state __scrt_current_native_startup_state;
    internal static uint __scrt_native_dllmain_reason;
    internal static bool gtw, guc, gtu, gua;
    internal static int gty, gtp;
    internal static Progress gub, gtr, gud, gtt;
    // This module has both per-process and native parts.
    internal static bool jqb() => true;
    internal static bool jqc() => true;
    internal static void jrd(ql* support, string message) => Console.Error.Write(message);
    internal static void jqf() { }

    // COM and window helpers: the dispatch interface of a command target, a string release, a window-handle check.
    internal static IDispatch* GetIDispatch(CCmdTarget* target, int addRef) => target == null ? null : (IDispatch*)target->Data;
    internal static void ReleaseBstrData(ulong data) => delete((void*)data);
    internal static int kza(ulong window) => window != 0 ? 1 : 0;
}

internal struct Progress { }
internal unsafe struct LanguageSupport { public void* Data; public int Count; public int State; }

internal class ModuleLoadException : Exception
{
    internal ModuleLoadException(string message) : base(message) { }
    internal ModuleLoadException(string message, Exception inner) : base(message, inner) { }
}

internal class ModuleLoadExceptionHandlerException : ModuleLoadException
{
    internal Exception NestedException { get; }
    internal ModuleLoadExceptionHandlerException(string message, Exception inner, Exception nested) : base(message, inner) { NestedException = nested; }
}

// Runs the registered handlers when the process leaves.
internal class ModuleUninitializer
{
    internal static readonly ModuleUninitializer _ModuleUninitializer = new ModuleUninitializer();
    internal void AddHandler(EventHandler handler) => AppDomain.CurrentDomain.ProcessExit += handler;
}
