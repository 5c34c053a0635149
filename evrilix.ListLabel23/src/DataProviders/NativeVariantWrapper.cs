using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel23.DataProviders
{
  /// <summary>
  /// Reads a native VARIANT into a managed object and writes the possibly changed object back on
  /// SaveValue or Dispose.
  /// </summary>
  internal class NativeVariantWrapper : IDisposable
  {
    Variant varStruct;
    object _object;
    IntPtr _variant;
    bool disposed;

    /// <summary>
    /// Only vt, the leading type tag, is filled from the native VARIANT; the other fields are never used.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    private struct Variant
    {         
      public ushort vt;
      public ushort wReserved1;
      public ushort wReserved2;
      public ushort wReserved3;

      public bool Bool;
      public int Long;
      public float Float;
      public double Double;
      public long PtrAddr;
      public decimal Decimal;

      Decimal abc; 
    }

    public unsafe NativeVariantWrapper(IntPtr variant)
    {
      _variant = variant;
      if (variant == IntPtr.Zero)
      {
        return;
      }
      void* ptr = variant.ToPointer();

      varStruct.vt = *(ushort*)ptr;

      // Empty variants are mapped to an empty string - otherwise simply use the object we get via the native variant

      VarEnum enumType = (VarEnum)varStruct.vt;
      // VT_EMPTY becomes an empty string, not null.
      if (enumType == VarEnum.VT_EMPTY)
      {
        _object = string.Empty;
        return;
      }
      _object = Marshal.GetObjectForNativeVariant(variant);
    }

    public object Object
    {
      get { return _object; }
      set { _object = value; }
    }

    /// <summary>
    /// Writes back to the VARIANT given to the constructor. Does nothing if that pointer was zero
    /// or SaveValue(IntPtr) has already run.
    /// </summary>
    public void SaveValue()
    {
      if (_variant == IntPtr.Zero)
      {
        return;
      }
      Marshal.GetNativeVariantForObject(_object, _variant);
    }


    public void SaveValue(IntPtr destination)
    {
      if (destination != IntPtr.Zero)
      {
        Marshal.GetNativeVariantForObject(_object, destination);
      }
      // Detaching the original pointer makes the write-back in Dispose a no-op.
      _variant = IntPtr.Zero; // prevent further operations from SaveValue()
    }


    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }

    ~NativeVariantWrapper()
    {
      Dispose(false);
    }

    /// <summary>
    /// Write-back happens only on an explicit Dispose; the finalizer path leaves native memory
    /// alone.
    /// </summary>
    protected virtual void Dispose(bool disposing)
    {
      if (!disposed)
      {
        if (disposing)
        {
          SaveValue();
        }
        disposed = true;
      }
    }

  }
}
