// Part of the stand-in for the maker's DBF engine (pantb32.dll / PantbLib): the record buffer that
// GetM16ReadBuf hands out as an int address. Callers read it through that int with unsafe
// pointers, so in a 64-bit process it must lie below 2 GB: it is mapped from libc with MAP_32BIT.
using System;
using System.Runtime.InteropServices;

namespace PantbLib
{
    static class LowMemory
    {
        [DllImport("libc", SetLastError = true)]
        static extern IntPtr mmap(IntPtr addr, UIntPtr length, int prot, int flags, int fd, IntPtr offset);

        [DllImport("libc")]
        static extern int munmap(IntPtr addr, UIntPtr length);

        const int PROT_READ_WRITE = 0x3, MAP_PRIVATE = 0x02, MAP_ANONYMOUS = 0x20, MAP_32BIT = 0x40;

        public static IntPtr Alloc(int size)
        {
            if (IntPtr.Size == 4) return Marshal.AllocHGlobal(size);
            IntPtr p = mmap(IntPtr.Zero, (UIntPtr)(uint)size, PROT_READ_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, IntPtr.Zero);
            if (p == new IntPtr(-1) || p.ToInt64() > int.MaxValue - size)
                throw new OutOfMemoryException("no record buffer below 2 GB (mmap errno " + Marshal.GetLastWin32Error() + ")");
            return p;
        }

        public static void Free(IntPtr p, int size)
        {
            if (IntPtr.Size == 4) Marshal.FreeHGlobal(p);
            else munmap(p, (UIntPtr)(uint)size);
        }
    }
}
