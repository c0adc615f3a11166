/*
 * Declares a COM interface, bound by its Guid and its IUnknown vtable layout, together with the
 * PresentationType values that GetPresentationType returns; each method returns void and passes
 * any result back through a ref parameter.
 */
using System;
using System.Runtime.InteropServices;

namespace RALVONO.TaskModuleInterface
{
    public enum PresentationType
    {
        None = 0,
        Application = 1,
        Dialog = 2,
        Control = 3
    }



    /// <summary>
    /// Methods bind by vtable slot in declaration order, so reordering or inserting members breaks
    /// existing COM callers.
    /// </summary>
    [ComImport]
    [Guid("9B3FF998-82F6-4476-AA38-642999A25E50")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [CLSCompliant(false)]
    public interface ITaskModule
    {
        void SetHost([MarshalAs(UnmanagedType.IUnknown)] object Value);

        void GetProcessID([MarshalAs(UnmanagedType.U4)] ref uint ProcessID);

        void GetHandle([MarshalAs(UnmanagedType.U4)] ref uint Handle);

        void GetPresentationType(ref PresentationType Value);

        void Go(TaskModuleCommand i_Command, [MarshalAs(UnmanagedType.IUnknown)] object i_InputData, [MarshalAs(UnmanagedType.IUnknown)] object i_OutputData);

        void Terminate(bool ForceTerminate);

        void ResizeDisplay();

        void BringToFront();

        void GetErrorString(ref string Value);
    }
}
