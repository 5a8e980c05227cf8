/*
 * Declares a COM interface, identified by its GUID, so managed code can call these five methods on
 * a native object.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>
/// As an IUnknown-based interface, methods bind to vtable slots in declaration order, so reordering
/// them would call the wrong native functions.
/// </summary>
[ComImport, Guid("3D8B0590-F691-11d2-8EA9-006097DF5BD4"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
interface IAsyncOperation
{
    void SetAsyncMode([In] int fDoOpAsync);
    void GetAsyncMode(out int pfIsOpAsync);
    void StartOperation([In] System.Runtime.InteropServices.ComTypes.IBindCtx pbcReserved);
    void InOperation(out int pfInAsyncOp);
    void EndOperation([In] int hResult, [In] System.Runtime.InteropServices.ComTypes.IBindCtx pbcReserved, [In] uint dwEffects);
}
