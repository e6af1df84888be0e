/*
 * Wraps a raw native window handle as a WinForms IWin32Window, so an IntPtr can be passed, through
 * the implicit conversion, wherever an IWin32Window is expected.
 */
using System;

namespace RVTFabExchange
{
    class WindowHandle : System.Windows.Forms.IWin32Window
    {
        IntPtr handle;

        public static implicit operator WindowHandle(IntPtr Handle)
        {
            return new WindowHandle(Handle);
        }

        public WindowHandle(IntPtr Handle)
        {
            this.handle = Handle;
        }

        public IntPtr Handle
        {
            get
            {
                return handle;
            }
        }
    }
}
