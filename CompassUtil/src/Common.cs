namespace CompassUtil
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Coclass interface of CompassUtil's Common object: `new Common()` creates a CommonClass.
    /// </summary>
    [ComImport()]
    [Guid("CBC49A85-E484-4CDE-A199-9AB2CF5F0389")]
    [CoClass(typeof(CommonClass))]
    public interface Common : _Common, __WaitForEvent_Event
    {
    }

    /// <summary>
    /// The .NET event view of the __WaitForEvent source interface; its handlers are added and
    /// removed through __WaitForEvent_EventProvider.
    /// </summary>
    [ComEventInterface(typeof(__WaitForEvent), typeof(__WaitForEvent_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface __WaitForEvent_Event
    {
        event __WaitForEvent_EventReceivedEventHandler EventReceived;
    }
}
