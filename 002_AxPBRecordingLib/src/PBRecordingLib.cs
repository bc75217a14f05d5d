namespace PBRecordingLib
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The playback control's interface as AxPlayback calls it. The DispIds of the properties are
    /// the ones AxPlayback declares; the interface Guid and the methods' DispIds are not known from
    /// the files (these are new).
    /// </summary>
    [ComImport, Guid("617f9ed0-ec24-43cb-ba1b-a77ae1dd2576"), TypeLibType((short) 0x10c0)]
    public interface IPlayback
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        bool LoadFile([In, MarshalAs(UnmanagedType.BStr)] string bstrFile);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void Close();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        int GetTotalFrames();
        [DispId(3)]
        int Frame { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(5)]
        enumSTATUS Status { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(6)]
        int XResolution { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(7)]
        int YResolution { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(8)]
        bool Stretch { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(9)]
        bool Tracked { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
    }

    /// <summary>
    /// What the playback is doing; setting Status asks the control for that state.
    /// </summary>
    public enum enumSTATUS
    {
        STOPPED = 0,
        PLAYING = 1,
        PAUSED = 2
    }
}
