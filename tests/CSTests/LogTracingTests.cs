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
        string file = Path.Combine(dir, "app_" + DateTime.UtcNow.ToString("yyyyMMdd") + ".log");
        string[] lines = File.ReadAllLines(file);
        Assert.Equal("********** START **********", lines[0]);
        Assert.EndsWith("hello", lines[1]);
    }
}
