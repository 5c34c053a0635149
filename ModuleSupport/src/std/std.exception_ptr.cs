/*
 * Opaque eight-byte value type for a native exception_ptr. Copy and destroy take no action on the
 * bytes here; they pass the raw pointers to Module1 helpers.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace std
{
    [StructLayout(LayoutKind.Sequential, Size = 8), NativeCppClass]
    internal struct exception_ptr
    {
        [SpecialName]
        public static unsafe void _m_copy(exception_ptr* A_0, exception_ptr* A_1) => Module1.__ExceptionPtrCopy((void*)A_0, (void*)A_1);

        [SpecialName]
        public static unsafe void _m_destroy(exception_ptr* A_0) => Module1.__ExceptionPtrDestroy((void*)A_0);
    }
}
