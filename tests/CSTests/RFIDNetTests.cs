/*
 * Drives the RFIDNet wrappers against one in-memory tag: RFIDCommon's open, select, block read and
 * write and power calls, RFIDTagIt's inventory and block calls, and the resume callback of
 * RFIDMessage.
 */
using System;
using System.Text;
using Microsoft.WindowsCE.Forms;
using RFIDNet;
using Xunit;

// Runs on the reader stand-in libRFID.so (stubs/RFID): one tag in memory.
public class RFIDNetTests
{
    [Fact]
    public void CommonSelectsTheTagAndReadsBackWhatItWrote()
    {
        var rfid = new RFIDCommon();
        Assert.Equal(RFID_TYPE.RFID_HF, rfid.Open());
        var uid = new StringBuilder(64);
        Assert.True(rfid.SelectTag(uid));
        Assert.Equal("E007000012345678", uid.ToString());
        var outData = new StringBuilder(64);
        Assert.True(rfid.WriteBlock("05", "0a0b0c0d", outData));
        // A data string that is not hex is expected to be refused, and block 6 is left as it was.
        Assert.False(rfid.WriteBlock("06", "xyz", new StringBuilder(64)));
        // Block 5 reads back in upper-case hex. Reading two blocks from 5 appends block 6, which
        // is still all zeros because the write before failed.
        Assert.True(rfid.ReadBlock("05", outData.Clear()));
        Assert.Equal("0A0B0C0D", outData.ToString());
        rfid.ReadMultiBlock("05", "2", outData.Clear());
        Assert.Equal("0A0B0C0D00000000", outData.ToString());
        // With the power off, selecting the tag is expected to fail. After Close, the radio type
        // is expected to fall back to RFID_NOTHING.
        Assert.True(rfid.PowerSupply(false));
        Assert.False(rfid.SelectTag(uid.Clear()));
        Assert.True(rfid.Close());
        Assert.Equal(RFID_TYPE.RFID_NOTHING, rfid.GetRadioType());
    }

    [Fact]
    public void TagItInventoriesAndKeepsItsBlocks()
    {
        // The reader is opened through a separate RFIDCommon, and RFIDTagIt is then used without
        // an Open of its own, so it relies on that open reader.
        new RFIDCommon().Open();
        var tag = new RFIDTagIt();
        var uid = new StringBuilder(64);
        Assert.True(tag.Inventory(uid));
        Assert.Equal("E007000012345678", uid.ToString());
        var result = new StringBuilder(64);
        Assert.True(tag.WriteBlock(3, "11223344", result));
        Assert.True(tag.ReadBlock(3, result.Clear()));
        Assert.Equal("11223344", result.ToString());
        // Block 64 is expected to lie beyond the tag's blocks, so the read fails.
        Assert.False(tag.ReadBlock(64, result));
    }

    [Fact]
    public void MessageRaisesResumeOnlyOnPowerResume()
    {
        var msg = new RFIDMessage();
        int resumes = 0;
        msg.ResumeFunc += () => resumes++;
        // Both messages go to HWND_BROADCAST, so every live MessageWindow gets them. Of the two,
        // exactly one is expected to raise ResumeFunc.
        Message other = Message.Create(new IntPtr(0xFFFF), 0x0903, IntPtr.Zero, IntPtr.Zero);
        MessageWindow.SendMessage(ref other);
        Message resume = Message.Create(new IntPtr(0xFFFF), 0x0904, IntPtr.Zero, IntPtr.Zero);
        MessageWindow.SendMessage(ref resume);
        Assert.Equal(1, resumes);
    }
}
