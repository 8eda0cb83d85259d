/*
 * Drives MxeControl directly against the reader set up through Station.Field. Each test puts tags,
 * or none, in the field file, starts the control and waits on ManualResetEvents set from its
 * events. It then shuts the control down with ShutdownWithWait before the final asserts, so no
 * control is left running into the next test. Connected is the shared start-up: it blocks until
 * ConnectionStatusChanged reports a connection and returns the running control.
 */
using System.Collections.Generic;
using System.Threading;
using NorthernApex.RFID.ThingMagic.C1G2;
using RenroVo.Pridanor.TagStructure;
using Xunit;

namespace RenroVo.Pridanor.BayTagInit.Tests
{
    public class MxeControlTests
    {
        /// <summary>
        /// The handler is attached before Start so that a report raised while Start runs is still
        /// caught. The calling test fails if no connection is reported within five seconds.
        /// </summary>
        private static MxeControl Connected(params string[] Lines)
        {
            Station.Field(true, Lines);
            MxeControl mxe = new MxeControl { SerialNumber = Station.Serial };
            ManualResetEvent connected = new ManualResetEvent(false);
            mxe.ConnectionStatusChanged += isConnected => { if (isConnected) connected.Set(); };
            mxe.Start();
            Assert.True(connected.WaitOne(5000));
            return mxe;
        }

        [Fact]
        public void ConnectsToTheReaderAndStops()
        {
            Station.Field(true);
            MxeControl mxe = new MxeControl { SerialNumber = Station.Serial, TxPower = 35 };
            // The value 35 is expected to read back as 30 before Start is called, so the cap does
            // not wait for a connected reader.
            Assert.Equal(30, mxe.TxPower);
            ManualResetEvent idle = new ManualResetEvent(false);
            mxe.StatusChange += (sender, status) => { if (status == MxeControl.CtrlState.Idle) idle.Set(); };
            mxe.Start();
            Assert.True(idle.WaitOne(5000));
            Assert.True(mxe.IsConnected && mxe.IsIdle);
            Assert.True(mxe.ShutdownWithWait(3000));
            Assert.False(mxe.IsRunning);
            Assert.False(mxe.IsConnected);
        }

        [Fact]
        public void StaysUnconnectedWithoutAReader()
        {
            // RFID_STANDIN_SERIAL is removed here, so detection and connection are both expected
            // to fail. The 1.5 s sleep gives the control time to try and to report before the
            // check.
            Station.Field(false);
            Assert.False(MxeControl.DetectUSBReader(out string serialNumber));
            MxeControl mxe = new MxeControl { SerialNumber = Station.Serial };
            bool everConnected = false;
            mxe.ConnectionStatusChanged += isConnected => everConnected |= isConnected;
            mxe.Start();
            Thread.Sleep(1500);
            Assert.False(everConnected || mxe.IsConnected);
            Assert.True(mxe.ShutdownWithWait(3000));
        }

        [Fact]
        public void ReadsOnlyTagsWithASerializedTID()
        {
            // Two tags are in the field, and only one is expected back, so the control itself
            // drops the other before raising RFIDTagsRead.
            MxeControl mxe = Connected(Station.BayTagLine, "3000.3074.2571.7400.0000.0000.0002 E200.6811.0000.0000.0000.0001");
            List<RFIDTag> read = null;
            ManualResetEvent done = new ManualResetEvent(false);
            mxe.RFIDTagsRead += (sender, tags) => { read = tags; done.Set(); };
            mxe.StartReadTag(5000);
            Assert.True(done.WaitOne(5000));
            mxe.ShutdownWithWait(3000);

            RFIDTag tag = Assert.Single(read);
            Assert.Equal("W01A02B3", BayTag96.TryConvertTagHexToBayTag96(tag.FullEPCHexString).SectionId);
        }

        [Fact]
        public void AReadWithNoTagEndsInTheProcessTimeout()
        {
            MxeControl mxe = Connected();
            bool tagsRead = false;
            ManualResetEvent timedOut = new ManualResetEvent(false);
            mxe.RFIDTagsRead += (sender, tags) => tagsRead = true;
            mxe.RFIDProcessTimeout += sender => timedOut.Set();
            // A 300 ms read over an empty field. The five-second wait leaves room well beyond that
            // timeout, and RFIDTagsRead must not fire at all.
            mxe.StartReadTag(300);
            Assert.True(timedOut.WaitOne(5000));
            mxe.ShutdownWithWait(3000);
            Assert.False(tagsRead);
        }
    }
}
