// Stand-in for the vendors' setup programs the installer downloads and runs (VC++ libraries,
// .NET Framework, Splashtop). seed_s3.py compiles it with mcs and stores it under each setup's name;
// Mono runs it in place of the real setup. It appends "<setup file name> <args>" to $STUBS_RUN/setup.log.
using System;
using System.IO;

static class SetupStub
{
    static int Main(string[] args)
    {
        string run = Environment.GetEnvironmentVariable("STUBS_RUN") ?? Path.GetTempPath();
        string name = Path.GetFileName(typeof(SetupStub).Assembly.Location);
        File.AppendAllText(Path.Combine(run, "setup.log"), name + " " + string.Join(" ", args) + Environment.NewLine);
        return 0;
    }
}
