/*
 * Declares an enum and two COM interfaces, tied by Guid and TypeIdentifier to their COM
 * definitions. _PropertyCollection enumerates its entries through the component. Each
 * _PropertyEntry exposes a read-only Name and a read-write Value, both marshalled as BSTRs.
 */
namespace QwRep60
{
  using System;
  using System.Collections;
  using System.Reflection;
  using System.Runtime.CompilerServices;
  using System.Runtime.InteropServices;
  
  [Guid("0975C7AA-7B60-43C7-A4A0-1F40F709C98A"), TypeIdentifier("6932f226-6794-4c67-93c8-ea471f041a41", "QwRep60.QwLimitType")]
  public enum QwLimitType
  {
    /// <summary>
    /// The implicit values 0, 1 and 2 follow declaration order and must match the COM enum.
    /// </summary>
    QWLT_BLANK,
    QWLT_CALCULATED,
    QWLT_FIXED,
  }
  
  /// <summary>
  /// DefaultMember is Item here but item in QWaccess60._PropertyCollection. Since the two have
  /// different GUIDs, they are unrelated types.
  /// </summary>
  [DefaultMember("Item"), Guid("62792883-5DA6-4CAF-B047-78C0120A7E9D"), TypeIdentifier]
  [ComImport]
  public interface _PropertyCollection : IEnumerable
  {
    [DispId(-4), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
    new IEnumerator GetEnumerator();
  }
  
  [Guid("00013B1C-C97E-459B-A4E3-A458D70DBDFD"), TypeIdentifier]
  [ComImport]
  public interface _PropertyEntry
  {
    [DispId(0x68030001)]
    string Name { [DispId(0x68030001), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    
    [DispId(0x68030000)]
    string Value { [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [DispId(0x68030000), MethodImpl(MethodImplOptions.InternalCall)] set; }
  }
}
