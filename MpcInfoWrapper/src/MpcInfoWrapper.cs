/*
 * Reads the current file and playback position from the native mpcinfo.dll and turns them into
 * strings and second counts. The File and Full getters each call one export with zero handles,
 * false flags and two 255-character buffers, and return the first buffer's text only when the call
 * returns 3. Title derives from File, while Pos, elapsed, Total and remain all parse Full's
 * "elapsed/total" text. Nothing is cached, so every getter queries the library again.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.IO;

public class MpcInfoWrapper
{
    // Import the necessary functions from mpcinfo.dll
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 file(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 size(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 pos(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 info(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 stopped(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 paused(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);
    [DllImport("mpcinfo.dll", CharSet = CharSet.Ansi)]
    static extern Int32 running(IntPtr h1, IntPtr h2, System.Text.StringBuilder sTmp, System.Text.StringBuilder sTmp2, bool b1, bool b2);

    public static string File
    {
        get
        {

            uint sTmpSize = 255;
            System.Text.StringBuilder sTmp = new System.Text.StringBuilder((int)sTmpSize);
            System.Text.StringBuilder sTmp2 = new System.Text.StringBuilder((int)sTmpSize);
            IntPtr h1 = System.IntPtr.Zero;
            IntPtr h2 = System.IntPtr.Zero;
            bool b1 = false;
            bool b2 = false;

            // Only a return value of 3 counts as success; any other result gives an empty string
            // instead of whatever the buffer holds.
            if (3 == file(h1, h2, sTmp, sTmp2, b1, b2))
            {
                return sTmp.ToString();

            }
            else
            {
                return "";
            }
        }
    }

    public static string Title
    {
        get
        {
            string currentFile = File;
            if (currentFile.Length > 0)
            {
                // For a File of "C:\media\clip.mkv" this returns "clip".
                return Path.GetFileNameWithoutExtension(currentFile);
            }
            else
                return "";
        }
    }
    public static string Full
    {
        get
        {

            uint sTmpSize = 255;
            System.Text.StringBuilder sTmp = new System.Text.StringBuilder((int)sTmpSize);
            System.Text.StringBuilder sTmp2 = new System.Text.StringBuilder((int)sTmpSize);
            IntPtr h1 = System.IntPtr.Zero;
            IntPtr h2 = System.IntPtr.Zero;
            bool b1 = false;
            bool b2 = false;

            // Same call pattern as File but against the pos export; the text is expected as
            // "elapsed/total", which the getters below split on '/'.
            if (3 == pos(h1, h2, sTmp, sTmp2, b1, b2))
            {
                return sTmp.ToString();

            }
            else
            {
                return "";
            }
        }
    }

    public static string Pos
    {
        get
        {
            // When Full is empty, Split yields one empty element, so Pos returns "" rather than
            // throwing.
            string[] s = Full.Split('/');
            return s[0];
        }
    }

    public static long elapsed
    {
        get
        {
            string[] s = Full.Split('/');
            // Anything other than exactly one '/' is treated as having no position and gives 0.
            if (s.Length == 2)
            {
                string[] time = s[0].Split(':');
                // The part must hold hours, minutes and seconds; "01:02:03" gives 3600 + 120 + 3 =
                // 3723. Fewer than three fields throws IndexOutOfRangeException and non-numeric
                // fields throw FormatException.
                return (Convert.ToInt16(time[0]) * 3600) + (Convert.ToInt16(time[1]) * 60) + Convert.ToInt16(time[2]);
            }
            else
                return 0;
        }
    }

    public static long Total
    {
        get
        {
            string[] s = Full.Split('/');
            if (s.Length == 2)
            {
                string[] time = s[1].Split(':');
                // Same parse on the part after '/'; "01:30:00" gives 5400.
                return (Convert.ToInt16(time[0]) * 3600) + (Convert.ToInt16(time[1]) * 60) + Convert.ToInt16(time[2]);
            }
            else
                return 0;
        }
    }

    public static long remain
    {
        get
        {
            // Total and elapsed each query the library separately; with 5400 and 3723 the result
            // is 1677.
            return (Total - elapsed);
        }
    }


}
