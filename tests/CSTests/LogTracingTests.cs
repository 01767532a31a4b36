/*
 * Checks LogTracing against temporary folders: a dated log file that starts with a section header,
 * and an undated single file whose lines carry a custom separator. The second test also expects a
 * write failure to give 1 and fill lastError.
 */
using System;
using System.IO;
using Xunit;

public class LogTracingTests
{
    [Fact]
    public void TraceWritesTheDatedFileWithItsSection()
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var log = new LogTracing(dir, "app");
        Assert.Equal(0, log.Trace("hello", "START"));
        // The expected name is the prefix, an underscore and the current UTC date as yyyyMMdd,
        // with the default extension log.
        string file = Path.Combine(dir, "app_" + DateTime.UtcNow.ToString("yyyyMMdd") + ".log");
        string[] lines = File.ReadAllLines(file);
        Assert.Equal("********** START **********", lines[0]);
        Assert.EndsWith("hello", lines[1]);
    }

    [Fact]
    public void TraceAppendsToTheSingleFileAndReportsAWriteError()
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var log = new LogTracing(dir, "", false);
        log.separator = "|";
        log.extensionFile = "txt";
        // Both calls have an empty section, so no header line is expected and the file should hold
        // exactly the two traced lines.
        log.Trace("one");
        Assert.Equal(0, log.Trace("two", ""));
        string[] lines = File.ReadAllLines(Path.Combine(dir, "log.txt"));
        Assert.Equal(2, lines.Length);
        Assert.EndsWith("|two", lines[1]);
        // A folder named app.log takes the place of the log file, so writing to it fails; Trace is
        // then expected to return 1 and set lastError.
        Directory.CreateDirectory(Path.Combine(dir, "app.log"));
        var bad = new LogTracing(dir, "app", false);
        Assert.Equal(1, bad.Trace("x", "S"));
        Assert.NotEqual("", bad.lastError);
    }
}
