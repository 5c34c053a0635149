/*
 * Routes each control-library call to the 32-bit or 64-bit entry point in NativeMethods, chosen by
 * LlCore.CurrentProcessType. Any other process type throws PlatformNotSupportedException. The
 * wrappers hold no state and pass their arguments and return values through unchanged.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Security.Permissions;
using System.Security;
using System.Drawing.Imaging;

namespace evrilix.ListLabel23 {
	/// <summary>
	/// The suppression only applies to the code-analysis rule on visible P/Invoke members; it does
	/// not change runtime behavior.
	/// </summary>
	[SuppressMessage("Microsoft.Interoperability", "CA1401:PInvokesShouldNotBeVisible")]
	internal static class CtlHelper {

		/// <summary>
		/// The process type is checked on every call, so the same caller code works in either
		/// bitness.
		/// </summary>
		internal static void CtlJobOpen() {
			switch (LlCore.CurrentProcessType) {
				case LlCore.ProcessType.pt32Bit:
					NativeMethods.CtlJobOpen32();
					break;
				case LlCore.ProcessType.pt64Bit:
					NativeMethods.CtlJobOpen64();
					break;
				default:
					throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		internal static void CtlJobClose() {
			switch (LlCore.CurrentProcessType) {
				case LlCore.ProcessType.pt32Bit:
					NativeMethods.CtlJobClose32();
					break;
				case LlCore.ProcessType.pt64Bit:
					NativeMethods.CtlJobClose64();
					break;
				default:
					throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// The device context, bitmap number, state and rectangle pointer go to the native routine
		/// exactly as given.
		/// </summary>
		internal static void CtlPaintPushButtonBMP(IntPtr hDC, int nBitmap, int nState, IntPtr pRC, bool bCenter) {
			switch (LlCore.CurrentProcessType) {
				case LlCore.ProcessType.pt32Bit:
					NativeMethods.CtlPaintPushButtonBMP32(hDC, nBitmap, nState, pRC, bCenter);
					break;
				case LlCore.ProcessType.pt64Bit:
					NativeMethods.CtlPaintPushButtonBMP64(hDC, nBitmap, nState, pRC, bCenter);
					break;
				default:
					throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		internal static uint CtlGetInternalBitmapCount() {
			switch (LlCore.CurrentProcessType) {
				case LlCore.ProcessType.pt32Bit:
					return NativeMethods.CtlGetInternalBitmapCount32();
				case LlCore.ProcessType.pt64Bit:
					return NativeMethods.CtlGetInternalBitmapCount64();
				default:
					throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

		/// <summary>
		/// Returns the native result unchanged, so callers see the same value the 32-bit or 64-bit
		/// routine produced.
		/// </summary>
		internal static int CtlMessageBoxEx(IntPtr handle, string text, string title, int mode, int helpId) {
			switch (LlCore.CurrentProcessType) {
				case LlCore.ProcessType.pt32Bit:
					return NativeMethods.CtlMessageBoxEx32(handle, text, title, mode, helpId);
				case LlCore.ProcessType.pt64Bit:
					return NativeMethods.CtlMessageBoxEx64(handle, text, title, mode, helpId);
				default:
					throw new PlatformNotSupportedException("Platform not supported by List & Label");
			}
		}

	}

}
