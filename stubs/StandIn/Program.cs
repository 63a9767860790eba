// Stand-in for the installer PutniUpdateN4W.exe and for the main program "Putni nalog NET4WEB.exe":
// copied under those names, it records in stand-ins.log, in its own folder, its file name and the
// arguments it was started with, and exits.
using System;
using System.IO;
using System.Reflection;

static class Program
{
    static void Main(string[] args)
    {
        string exe = Assembly.GetEntryAssembly().Location;
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(exe), "stand-ins.log"),
            Path.GetFileName(exe) + " " + string.Join(" ", args) + Environment.NewLine);
    }
}
