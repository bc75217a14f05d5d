// Stand-in for the native recording playback control (COM class 87a1c019-..., interface
// PBRecordingLib.IPlayback), created by AxPlayback through the stand-in AxHost. It reads the
// recording file that the stand-in viewer (RViewer.cs) writes: its resolution and its frames.
namespace ActiveXStandIn
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;
    using PBRecordingLib;

    [Guid("87a1c019-cf88-4193-87bd-5e4ce4b0915f"), ClassInterface(ClassInterfaceType.None)]
    public class Playback : IPlayback
    {
        private int totalFrames;

        public bool LoadFile(string bstrFile)
        {
            Close();
            try
            {
                using (var reader = new BinaryReader(File.OpenRead(bstrFile)))
                {
                    if (reader.ReadString() != RViewer.RecordingMagic) return false;
                    int width = reader.ReadInt32(), height = reader.ReadInt32(), frames = 0;
                    while (reader.BaseStream.Position < reader.BaseStream.Length)
                    {
                        reader.ReadInt32();
                        reader.ReadString();
                        frames++;
                    }
                    XResolution = width;
                    YResolution = height;
                    totalFrames = frames;
                    return true;
                }
            }
            catch (IOException) { return false; }
            catch (UnauthorizedAccessException) { return false; }
        }

        public void Close()
        {
            totalFrames = 0;
            Frame = 0;
            XResolution = 0;
            YResolution = 0;
            Status = enumSTATUS.STOPPED;
        }

        public int GetTotalFrames() { return totalFrames; }
        public int Frame { get; set; }
        public enumSTATUS Status { get; set; }
        public int XResolution { get; private set; }
        public int YResolution { get; private set; }
        public bool Stretch { get; set; }
        public bool Tracked { get; set; }
    }
}
