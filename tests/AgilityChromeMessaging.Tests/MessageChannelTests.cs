using System;
using System.IO;
using System.Text;
using Xunit;

public class MessageChannelTests
{
    /// <summary>Hands out one byte per read, as a pipe may.</summary>
    private sealed class TrickleStream : MemoryStream
    {
        public TrickleStream(byte[] bytes) : base(bytes) { }

        public override int Read(byte[] buffer, int offset, int count) => base.Read(buffer, offset, Math.Min(count, 1));
    }

    [Fact]
    public void MessageWrittenToTheBrowserIsLengthPrefixedAndReadsBackWhole()
    {
        var toBrowser = new MemoryStream();
        new MessageChannel(new MemoryStream(), toBrowser).WriteMessage("{\"payload\":\"é\"}");

        var bytes = toBrowser.ToArray();
        Assert.Equal(new byte[] { 16, 0, 0, 0 }, new ArraySegment<byte>(bytes, 0, 4));
        var fromBrowser = new MessageChannel(new TrickleStream(bytes), new MemoryStream());
        Assert.Equal("{\"payload\":\"é\"}", fromBrowser.ReadMessage());
    }

    [Theory]
    [InlineData(new byte[0], typeof(PipeEndOfStreamException))]
    [InlineData(new byte[] { 5, 0 }, typeof(PipeMalformedMessageException))]
    [InlineData(new byte[] { 0, 0, 0, 0 }, typeof(PipeMalformedMessageException))]
    [InlineData(new byte[] { 5, 0, 0, 0, 0x7B }, typeof(PipeMalformedMessageException))]
    public void ClosedOrBrokenInputIsReported(byte[] input, Type expected)
    {
        var channel = new MessageChannel(new TrickleStream(input), new MemoryStream());
        Assert.Throws(expected, () => channel.ReadMessage());
    }
}
