namespace RALVONO.TaskModuleInterface
{
    public enum PresentationType
    {
        None = 0,
        Application = 1,
        Dialog = 2,
        Control = 3
    }



    [global::System.Runtime.InteropServices.ComImportAttribute()]
    [global::System.Runtime.InteropServices.GuidAttribute("9B3FF998-82F6-4476-AA38-642999A25E50")]
    [global::System.Runtime.InteropServices.InterfaceTypeAttribute(global::System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [global::System.CLSCompliantAttribute(false)]
    public interface ITaskModule
    {
        void SetHost([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] object Value);

        void GetProcessID([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U4)] ref uint Handle);

        void GetHandle([global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U4)] ref uint Handle);

        void GetPresentationType(ref RALVONO.TaskModuleInterface.PresentationType Value);

        void Go(RALVONO.TaskModuleInterface.TaskModuleCommand i_Command, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] object i_InputData, [global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.IUnknown)] object i_OutputData);

        void Terminate(bool ForceTerminate);

        void ResizeDisplay();

        void BringToFront();

        void GetErrorString(ref string Value);
    }
}
