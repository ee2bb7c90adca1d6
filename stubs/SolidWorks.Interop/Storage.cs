// Stand-in for the COM stream SolidWorks hands out for a document's third-party storage: the bytes
// of one named storage in memory.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;

namespace SolidWorks.Interop.sldworks
{
    internal sealed class StorageStream : IStream
    {
        private readonly MemoryStream bytes = new MemoryStream();

        public StorageStream(byte[] content)
        {
            bytes.Write(content, 0, content.Length);
            bytes.Position = 0;
        }

        public bool Written { get; private set; }

        public byte[] ToArray() { return bytes.ToArray(); }

        public void Read(byte[] pv, int cb, IntPtr pcbRead)
        {
            int read = bytes.Read(pv, 0, cb);
            if (pcbRead != IntPtr.Zero)
                Marshal.WriteInt32(pcbRead, read);
        }

        public void Write(byte[] pv, int cb, IntPtr pcbWritten)
        {
            bytes.Write(pv, 0, cb);
            Written = true;
            if (pcbWritten != IntPtr.Zero)
                Marshal.WriteInt32(pcbWritten, cb);
        }

        public void Seek(long dlibMove, int dwOrigin, IntPtr plibNewPosition)
        {
            long position = bytes.Seek(dlibMove, (SeekOrigin)dwOrigin);
            if (plibNewPosition != IntPtr.Zero)
                Marshal.WriteInt64(plibNewPosition, position);
        }

        public void SetSize(long libNewSize)
        {
            bytes.SetLength(libNewSize);
            Written = true;
        }

        public void Stat(out STATSTG pstatstg, int grfStatFlag)
        {
            pstatstg = new STATSTG { cbSize = bytes.Length, type = 2 };
        }

        public void Commit(int grfCommitFlags) { }
        /// <summary>
        /// CopyTo, Revert, LockRegion, UnlockRegion and Clone all throw here. A compound-file
        /// stream in SolidWorks storage supports at least CopyTo and Clone.
        /// </summary>
        public void CopyTo(IStream pstm, long cb, IntPtr pcbRead, IntPtr pcbWritten) { throw new NotSupportedException(); }
        public void Revert() { throw new NotSupportedException(); }
        public void LockRegion(long libOffset, long cb, int dwLockType) { throw new NotSupportedException(); }
        public void UnlockRegion(long libOffset, long cb, int dwLockType) { throw new NotSupportedException(); }
        public void Clone(out IStream ppstm) { throw new NotSupportedException(); }
    }
}
