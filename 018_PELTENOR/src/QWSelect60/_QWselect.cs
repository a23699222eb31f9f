/*
 * Declares a managed view of a COM dual interface so C# can drive the component behind it. Each
 * member is marked MethodImplOptions.InternalCall, so the runtime forwards every call through COM
 * and no managed code runs here. Guid with TypeIdentifier lets the runtime treat this local
 * declaration as the same type as any other declaration with that GUID. Object-typed members cross
 * as VARIANTs and strings cross as BSTRs.
 */
namespace QWSelect60
{
  using System;
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;
  
  [ComImport, Guid("1CA15EE6-9E9E-48B5-A97B-793910C26355"), TypeIdentifier]
  public interface _QWselect
  {
    /// <summary>
    /// Member order fixes the vtable slots that early-bound calls use, so inserting or reordering
    /// members would send calls to the wrong COM method. The DispId values matter for late-bound
    /// IDispatch calls.
    /// </summary>
    [DispId(0x68030037)]
    object DisplayPacifier { [DispId(0x68030037), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x68030037), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    WhereTypes Where { [DispId(0x68030036), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    
    ResultFieldTypes ResultField { [DispId(0x68030034), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    
    [DispId(0x6803002F)]
    object Filename { [DispId(0x6803002F), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x6803002F), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x6803002C)]
    object SumBy { [DispId(0x6803002C), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x6803002C), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x6803000D)]
    object CurrentViewName { [DispId(0x6803000D), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x6803000D), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x6803000A)]
    string UserIdentification { [DispId(0x6803000A), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0x6803000A), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x68030009)]
    object QWaccess { [DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; [param: In, MarshalAs(UnmanagedType.IDispatch)] [DispId(0x68030009), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    /// <summary>
    /// RunFromQW defaults to false, so a call with no argument passes false across COM.
    /// </summary>
    [DispId(0x60030044), MethodImpl(MethodImplOptions.InternalCall)]
    void Initialize([In] bool RunFromQW = false);
    
    /// <summary>
    /// ViewName is passed by reference as a BSTR in both directions, so whatever string the
    /// component leaves in it replaces the caller's variable after the call.
    /// </summary>
    [DispId(0x60030045), MethodImpl(MethodImplOptions.InternalCall)]
    void LoadView([MarshalAs(UnmanagedType.BStr), In, Out] ref string ViewName);
    
    /// <summary>
    /// Both parameters are ref, so the caller passes variables, and any value the component writes
    /// back lands in them. FireEvent is declared optional with a default of false.
    /// </summary>
    [DispId(0x6003004C), MethodImpl(MethodImplOptions.InternalCall)]
    void Refresh([MarshalAs(UnmanagedType.Interface), In, Out] ref QwRep60.QWRepository DataSource, [Optional, DefaultParameterValue(false), In, Out] ref bool FireEvent);
    
    [DispId(0x60030052), MethodImpl(MethodImplOptions.InternalCall)]
    void ReleaseObject();
    
    [DispId(0x68030087)]
    bool SumByCalculateAlarms { [DispId(0x68030087), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x68030087), MethodImpl(MethodImplOptions.InternalCall)] set; }
  }
}
