/*
 * Declares one enum and three COM interfaces, each tied by Guid and TypeIdentifier to its COM
 * definition so this local copy counts as the same type wherever that GUID appears. _Connection
 * takes record numbers as VARIANTs or ints. The two property interfaces expose enumerable
 * name/value entries. Every interface member is an InternalCall stub that the runtime routes to
 * the COM object.
 */
namespace QWaccess60
{
  using System.Collections;
  using System.Reflection;
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;
  
  /// <summary>
  /// TypeIdentifier gives a scope and a full type name for type equivalence. QWtool60.OpenModes has
  /// the same members under another scope, so the two are distinct types and converting between
  /// them needs a cast through int.
  /// </summary>
  [Guid("2937D862-4FA4-4A1A-B061-97CE0437C0A0"), TypeIdentifier("1365ded6-8ef3-40c1-ba1c-1f687895395c", "QWaccess60.OpenModes")]
  public enum OpenModes
  {
    /// <summary>
    /// The implicit values are FileReadOnly 0, FileCreate 1 and FileUpdate 2. They must match the
    /// COM enum, so the members cannot be reordered.
    /// </summary>
    FileReadOnly,
    FileCreate,
    FileUpdate,
  }
  
  [ComImport, Guid("417161C1-EDF5-4890-845B-BCD2CA3A2000"), TypeIdentifier]
  public interface _Connection
  {
    /// <summary>
    /// As in any ComImport dual interface, declaration order fixes the vtable slots for early-bound
    /// calls, so the members must keep their order.
    /// </summary>
    [DispId(0x6803004F)]
    bool CalcStatistics { [DispId(0x6803004F), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x6803004F), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    Fields Fields { [DispId(0x6803004E), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    
    Views Views { [DispId(0x6803004D), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    
    Filter Filter { [DispId(0x6803004A), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    
    [DispId(0x68030044)]
    object Title { [DispId(0x68030044), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x68030044), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x68030036)]
    object DefaultView { [DispId(0x68030036), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x68030036), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x6803001C)]
    int RecordCount { [DispId(0x6803001C), MethodImpl(MethodImplOptions.InternalCall)] get; }
    
    [DispId(0x6803001B)]
    int RecordNo { [DispId(0x6803001B), MethodImpl(MethodImplOptions.InternalCall)] get; }
    
    [DispId(0x6803000C)]
    OpenModes OpenMode { [DispId(0x6803000C), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x6803000C), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x6803000B)]
    bool Deleted { [DispId(0x6803000B), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x6803000B), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x68030008)]
    bool FlushBuffers { [DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x68030008), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x68030007)]
    bool CheckDatesBeforeWrite { [DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(0x68030007), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    /// <summary>
    /// C# reaches this member as connection[index], while IndexerName makes its metadata name
    /// value. The index is sent as a VARIANT, so the call compiles with an argument of any type.
    /// </summary>
    [IndexerName("value"), DispId(0x68030004)]
    object this[[MarshalAs(UnmanagedType.Struct), In] object index] { [DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] [DispId(0x68030004), MethodImpl(MethodImplOptions.InternalCall)] set; }
    
    [DispId(0x68030003)]
    object ReCalcMaxBack { [DispId(0x68030003), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; }
    
    [DispId(0x68030002)]
    object BegDateRecord { [DispId(0x68030002), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; }
    
    [DispId(0x68030001)]
    object EndDateRecord { [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; }
    
    /// <summary>
    /// FileName is a VARIANT rather than a string, so the call compiles with any object and the
    /// component does all type checking.
    /// </summary>
    [DispId(0x60030054), MethodImpl(MethodImplOptions.InternalCall)]
    void OpenFile([MarshalAs(UnmanagedType.Struct), In] object FileName);
    
    [DispId(0x60030059), MethodImpl(MethodImplOptions.InternalCall)]
    void LoadViewsDirectory();
    
    [DispId(0x6003005E), MethodImpl(MethodImplOptions.InternalCall)]
    void PutRecord([MarshalAs(UnmanagedType.Struct), In] object RecNo);
    
    [DispId(0x60030060), MethodImpl(MethodImplOptions.InternalCall)]
    void GetRecord([MarshalAs(UnmanagedType.Struct), In] object RecNo);
    
    [DispId(0x60030069), MethodImpl(MethodImplOptions.InternalCall)]
    void CloseFile();
    
    [DispId(0x60030071), MethodImpl(MethodImplOptions.InternalCall)]
    void SetupReCalc([In] int RecordNo);
    
    [DispId(0x60030072), MethodImpl(MethodImplOptions.InternalCall)]
    void ReCalcRecord([In] int RecordNo);
    
    [DispId(0x60030073), MethodImpl(MethodImplOptions.InternalCall)]
    void ReCalcRecordSlow([In] int RecordNo);
    
    /// <summary>
    /// strAction is the only argument a caller must supply. When QWorigValue is omitted, C# passes
    /// Type.Missing for the optional object parameter, and COM sees that as a missing argument.
    /// </summary>
    [DispId(0x600300CE), MethodImpl(MethodImplOptions.InternalCall)]
    void WriteTransactionFile([MarshalAs(UnmanagedType.BStr), In] string strAction, [MarshalAs(UnmanagedType.Struct), In, Optional] object QWorigValue, [MarshalAs(UnmanagedType.BStr), In, Optional] string UserName);
    
    [DispId(0x68030135)]
    bool LastReadOperationGood { [DispId(0x68030135), MethodImpl(MethodImplOptions.InternalCall)] get; }
  }
  
  /// <summary>
  /// DefaultMember marks item as the default member for late-bound callers.
  /// </summary>
  [DefaultMember("item"), TypeIdentifier, Guid("E2CB1315-76C6-4696-B66E-B123CBDD10A7")]
  [ComImport]
  public interface _PropertyCollection : IEnumerable
  {
    /// <summary>
    /// DispId -4 is the standard DISPID_NEWENUM. The custom marshaler wraps the component's
    /// IEnumVARIANT as an IEnumerator, so foreach works over the collection.
    /// </summary>
    [DispId(-4), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
    new IEnumerator GetEnumerator();
  }
  
  [Guid("17DDA250-3C78-4CD8-91C6-6DB70F44E33F"), TypeIdentifier]
  [ComImport]
  public interface _PropertyEntry
  {
    [DispId(0x68030001)]
    string Name { [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    
    /// <summary>
    /// This member is spelled value here and Value in QwRep60._PropertyEntry. The two interfaces
    /// have different GUIDs, so they are separate types despite the matching shape.
    /// </summary>
    [DispId(0x68030000)]
    string value { [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall)] set; }
  }
}
