/*
 * Wraps a preview storage file behind a handle. The constructor opens it read-only, ConvertTo
 * exports it in a format chosen by the target's extension, Print passes the page range 1 to
 * int.MaxValue to the print call, and Close releases the handle. Each storage operation has a
 * 32-bit and a 64-bit binding, and the one used is chosen through CurrentProcessType, which is
 * worked out once from the pointer size and then cached. Dispose and the finalizer both route to
 * Close, which zeroes the handle so that a repeated close does nothing. The file also declares an
 * observable collection of ints and a display/extension pair type.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using ReportEngine;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Observable list of ints that adds nothing to ObservableCollection&lt;int&gt; beyond a
    /// parameterless constructor.
    /// </summary>
    internal class ThumbnailList : System.Collections.ObjectModel.ObservableCollection<int>
    {
        public ThumbnailList()
            :base()
        {
        }
    }

    /// <summary>
    /// Read-only pair of a display text and a file extension, set only through the constructor.
    /// </summary>
    internal class FilterEntry
    {
        string display;

        public string Display
        {
            get { return display; }
        }

        string extention;

        public string Extention
        {
            get { return extention; }
        }

        /// <summary>
        /// initializes a new instance of the <see cref="FilterEntry"/> class.
        /// </summary>
        /// <param name="display">The display.</param>
        /// <param name="extension">The extension.</param>
        public FilterEntry(string display, string extension)
        {
            this.display = display;
            this.extention = extension;
        }
    }

    public partial class PreviewFile : IDisposable
    {
        /// <summary>
        /// Set once cleanup has run, so a further Dispose call or the finalizer skips Close.
        /// </summary>
        bool disposed = false;

        public void Dispose()
        {
            Dispose(true);
            // Cleanup is already done, so the finalizer need not run for this instance.
            GC.SuppressFinalize(this);
        }

        ~PreviewFile()
        {
            // Reached only if Dispose was not called. It passes false, but Dispose(bool) closes
            // the handle regardless of that flag.
            Dispose(false);
        }

        /// <summary>
        /// The disposing flag is not consulted, so both the Dispose path and the finalizer path
        /// close the storage handle.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                Close();

                this.disposed = true;
            }
        }

        internal enum ProcessType
        {
            unknown,
            pt32Bit,
            pt64Bit
        }
        /// <summary>
        /// Cached result of CurrentProcessType. It starts as unknown and is set on the first read.
        /// </summary>
        private static ProcessType currentProcessType = ProcessType.unknown;

        internal static ProcessType CurrentProcessType
        {
            get
            {
                // IntPtr.Size is 4 in a 32-bit process and 8 in a 64-bit one. Any other size
                // throws, and because the cache then stays unknown, every later read throws again.
                if (currentProcessType == ProcessType.unknown)
                {
                    switch (IntPtr.Size)
                    {
                        case 4:
                            currentProcessType = ProcessType.pt32Bit;
                            break;
                        case 8:
                            currentProcessType = ProcessType.pt64Bit;
                            break;
                        default:
                            throw new PlatformNotSupportedException("This platform is not supported by List & Label.");
                    }
                }
                return currentProcessType;
            }
        }

        #region DllImport Stuff

        /// <summary>
        /// Each storage call has a 32-bit and a 64-bit binding, picked by CurrentProcessType; both go
        /// to the stand-in report engine's preview storage (stubs/ReportEngine).
        /// </summary>
        static class NativeMethods
        {
            public static IntPtr LlStgsysStorageOpen32(string lpszFilename, string pszTempPath, bool bReadOnly, bool bOneJobTranslation) => PreviewStorage.Open(lpszFilename);
            public static void LlStgsysStorageClose32(IntPtr hStg) => PreviewStorage.Close(hStg);
            public static int LlStgsysConvert32(IntPtr hStg, string pszDestFilename, string pszFormat) => PreviewStorage.Convert(hStg, pszDestFilename, pszFormat);
            public static int LlStgsysPrint32(IntPtr hStg, string pszPrinterName1, string pszPrinterName2,
                int nStartPageIndex, int nEndPageIndex, int nCopies, int nFlags, string pszMessage, IntPtr hWndParent) => PreviewStorage.Print(hStg, pszPrinterName1, nStartPageIndex, nEndPageIndex, nCopies);

            [DllImport("cmls23.dll", CharSet = CharSet.Unicode, EntryPoint = "LsSetDebug", ExactSpelling = true)]
            public static extern int LsSetDebug32(int nEnable);

            public static IntPtr LlStgsysStorageOpen64(string lpszFilename, string pszTempPath, bool bReadOnly, bool bOneJobTranslation) => PreviewStorage.Open(lpszFilename);
            public static void LlStgsysStorageClose64(IntPtr hStg) => PreviewStorage.Close(hStg);
            public static int LlStgsysConvert64(IntPtr hStg, string pszDestFilename, string pszFormat) => PreviewStorage.Convert(hStg, pszDestFilename, pszFormat);
            public static int LlStgsysPrint64(IntPtr hStg, string pszPrinterName1, string pszPrinterName2,
                int nStartPageIndex, int nEndPageIndex, int nCopies, int nFlags, string pszMessage, IntPtr hWndParent) => PreviewStorage.Print(hStg, pszPrinterName1, nStartPageIndex, nEndPageIndex, nCopies);

            [DllImport("cxls23.dll", CharSet = CharSet.Unicode, EntryPoint = "LsSetDebug", ExactSpelling = true)]
            public static extern int LsSetDebug64(int nEnable);
        }
        #endregion

        /// <summary>
        /// Storage handle from the open call. IntPtr.Zero means the file is not open or is already
        /// closed. ConvertTo and Print pass the handle on without checking it.
        /// </summary>
        protected internal IntPtr fileHandle = IntPtr.Zero;

        /// <summary>
        /// initializes a new instance of the <see cref="PreviewFile"/> class.
        /// </summary>
        PreviewFile()
        {
        }

        /// <summary>
        /// initializes a new instance of the <see cref="PreviewFile"/> class.
        /// </summary>
        /// <param name="filename">The filename.</param>
        public PreviewFile(string filename)
        {
            // Opens with no temp path, read-only, and with the last flag true. A zero handle means
            // the open failed, and it is turned into an IOException naming the file.
            if (CurrentProcessType == ProcessType.pt32Bit)
                fileHandle = NativeMethods.LlStgsysStorageOpen32(filename, null, true, true);
            else
                fileHandle = NativeMethods.LlStgsysStorageOpen64(filename, null, true, true);

            if (fileHandle == IntPtr.Zero)
            {
                throw new System.IO.IOException(string.Format(
                    "Could not open file {0}", filename
                    ));
            }
        }

        /// <summary>
        /// Converts the specified storage file to the export filter specifed by its filename extension.
        /// </summary>
        /// <param name="targetName">Name of the target file</param>
        /// <param name="page"> page to export.</param>
        public void ConvertTo(string targetName, int page)
        {
            // The format is the target's extension without its dot, matched case-sensitively.
            // "page.png" gives "png", while "page.PNG" falls to the default case and is passed on
            // unchanged.
            string format = System.IO.Path.GetExtension(targetName).TrimStart('.');
            bool exportPageRange;
            switch (format)
            {
                // An emf target is exported with the EMF picture format, as a metafile.
                case "emf":
                    format = "PICTURE_EMF";
                    // Single-image formats get a page range limited to the requested page.
                    exportPageRange = true;
                    break;
                case "jpg":
                    format = "PICTURE_JPEG";
                    exportPageRange = true;
                    break;
                case "png":
                    format = "PICTURE_PNG";
                    exportPageRange = true;
                    break;
                case "tif":
                    format = "PICTURE_MULTITIFF";
                    // The multi-page TIFF format gets no page range, so the page argument is
                    // ignored.
                    exportPageRange = false;
                    break;
                default:
                    // Any other extension is passed on as the format name itself, also without a
                    // page range.
                    exportPageRange = false;
                    break;
            }
            if (exportPageRange)
                format += string.Format(";Export.PageIndexRange={0}-{0}", page);

            if (CurrentProcessType == ProcessType.pt32Bit)
                NativeMethods.LlStgsysConvert32(fileHandle, targetName, format);
            else
                NativeMethods.LlStgsysConvert64(fileHandle, targetName, format);
        }

        /// <summary>
        /// Prints the specified storage file to the default printer.
        /// </summary>
        public void Print()
        {
            // Passes no printer names, pages 1 to int.MaxValue, one copy, and flag value 0x08,
            // with no message and no parent window. The returned int is not examined.
            if (CurrentProcessType == ProcessType.pt32Bit)
                NativeMethods.LlStgsysPrint32(fileHandle, null, null, 1, int.MaxValue, 1, 0x08, null, IntPtr.Zero);
            else
                NativeMethods.LlStgsysPrint64(fileHandle, null, null, 1, int.MaxValue, 1, 0x08, null, IntPtr.Zero);
        }

        /// <summary>
        /// Closes the specified storage file
        /// </summary>
        public void Close()
        {
            if (fileHandle != IntPtr.Zero)
            {
                if (CurrentProcessType == ProcessType.pt32Bit)
                    NativeMethods.LlStgsysStorageClose32(fileHandle);
                else
                    NativeMethods.LlStgsysStorageClose64(fileHandle);
                // Zeroing the handle makes Close repeatable, so Dispose or the finalizer can call
                // it after an explicit Close.
                fileHandle = IntPtr.Zero;
            }
        }
    }
}
