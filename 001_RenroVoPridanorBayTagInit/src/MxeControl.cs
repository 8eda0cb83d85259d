/*
 * Runs a Gen2 RFID reader over a serial port or FTDI USB link on one worker thread, and reads and
 * writes tag EPCs through it. Public Start/Stop methods and the timeout timer only enqueue
 * CtrlEvent objects; ThreadMain drains the queue into ProcessEvent, which changes state and sets
 * or resets the manual-reset events that make the loop poll. A read poll returns tags whose TID
 * passes a serialized-TID check; these go to RFIDTagsRead or, in Inventory state, through a
 * per-EPC repeat filter to InventoryTagRead. A write session keys a WriteTagRecord by each tag's
 * TID hex string, writes the target EPC selected by TID, and checks it on a later poll before
 * reporting Verified. If the link drops, ThreadMain reconnects by trying each baud rate in turn
 * and then reconfigures the reader.
 */
using System;
using System.Collections.Generic;

using NorthernApex.Threading;
using NorthernApex.RFID.ThingMagic;
using NorthernApex.RFID.ThingMagic.C1G2;
using NorthernApex.RFID.EPCglobal.TDS;
using NorthernApex.Utility;
using NorthernApex.Logger;
using NorthernApex.FTDI;
using System.Threading;
using RenroVo.Pridanor.TagStructure;

namespace RenroVo.Pridanor.BayTagInit
{
   /// <summary>
   /// State machine driven by a queue: callers on any thread only enqueue events or wait on the
   /// *Stopped handles, and every change of state, reader command and event callback shown here
   /// happens on the thread running ThreadMain.
   /// </summary>
   public class MxeControl : ThreadManager
   {
      /// <summary>
      /// mWakeupInterval is the WaitAny timeout in ThreadMain; if nothing is signalled for that
      /// long (60 * 1000 = 60000 ms by default) the reader temperature is queried as a liveness
      /// check.
      /// </summary>
      protected const int MIN_WAKEUP_INTERVAL_MS = 10 * 1000;
      protected const int MAX_WAKEUP_INTERVAL_MS = 60 * 1000;
      protected const int DEFAULT_WAKEUP_INTERVAL_MS = 60 * 1000;
      protected int mWakeupInterval = DEFAULT_WAKEUP_INTERVAL_MS;
      /// <summary>
      /// Reader-side timeout for a tag read, used by the background read poll, by ReadTag() with no
      /// argument and by each write poll.
      /// </summary>
      const int DEFAULT_TIMEOUT_MS = 500;

      /// <summary>
      /// One reader object is kept for the whole life of the controller; the connect routines
      /// disconnect and reuse it rather than replace it.
      /// </summary>
      protected MercuryComm _MercuryComm = null;
      /// <summary>
      /// _ComPort and _SerialNumber are mutually exclusive: each property setter clears the other,
      /// and InitializeReader tries the serial number first.
      /// </summary>
      protected string _ComPort = null;
      protected string _SerialNumber = null;
      /// <summary>
      /// Filled by GetCurrentTemperature during the idle liveness check.
      /// </summary>
      protected byte mTempDegreesC = 0;

      /// <summary>
      /// Held in dBm and sent to the reader in hundredths by HandleSetProfile, so 22.50 becomes
      /// 2250.
      /// </summary>
      protected double _TxPower_dBm = 22.50;

      // For all tag kill operations, constant password in place already
      protected const uint KILL_PASSWORD = 0xDEADC0DE;
      protected static readonly ushort[] KILL_PASSWORD_ARRAY = { 0xDEAD, 0xC0DE };

      /// <summary>
      /// Kept in 0..15 by the Gen2StartingQ setter.
      /// </summary>
      protected byte mGen2StartingQ = 0;

      /// <summary>
      /// TID hex string of the tag the current write session is working on. It is set after each
      /// single-tag poll and cleared to null whenever a session ends, so the next poll can take a
      /// different tag without that being treated as a swap.
      /// </summary>
      private string mPreviousTagTID = null;

      /// <summary>
      /// WriteTagRecord objects keyed by TID hex string. Records outlive a single write session, so
      /// a tag that reached Verified is reported as already processed if it is seen again;
      /// ClearWriteTagBuffer replaces the manager to forget them.
      /// </summary>
      protected WriteTagManager mWriteTagMgr;

      /// <summary>
      /// Target EPC taken from the WriteTagStart event; HandleTagWriteNewTag copies it into each
      /// new tag's record.
      /// </summary>
      protected EPCEncoding _TagDataToWrite = null;

      /// <summary>
      /// Set by InventoryStart and read by ProcessInventoryRead for the repeat filter and its
      /// timeout.
      /// </summary>
      private InventoryRequest Request = null;

      protected RFIDTag _TagToKill;
      /// <summary>
      /// Shared between caller threads and the worker; its WaitDequeue handle is one of the handles
      /// ThreadMain waits on.
      /// </summary>
      protected BlockingQueue<CtrlEvent> _EventQueue;
      protected CtrlState mCurrentState;
      /// <summary>
      /// Created disarmed. Start events arm it one-shot with _ProcessTimeOut_ms, and on expiry it
      /// only enqueues ProcessTimeout, so the state change still happens on the worker thread.
      /// </summary>
      protected System.Threading.Timer _ProcessTimeOutTimer;
      /// <summary>
      /// Stored by the Start* methods and read later when ProcessEvent handles the start event.
      /// StartInventory sets -1, which Timer.Change treats as infinite, so inventory has no process
      /// timeout.
      /// </summary>
      protected int _ProcessTimeOut_ms;
      protected ManualResetEvent _KillTagEvent;
      /// <summary>
      /// While set, WaitAny returns at once with this index, so the worker polls for writes once
      /// per loop until the event is reset.
      /// </summary>
      protected ManualResetEvent _WriteTagEvent;
      /// <summary>
      /// While set, the worker polls for tags once per loop; WaitAny returns the lowest signalled
      /// index, so if both are set the write poll wins.
      /// </summary>
      protected ManualResetEvent _PollReaderEvent;
      /// <summary>
      /// Auto-reset handles set by the stop handlers and consumed by the *WithWait methods; read
      /// and inventory both use _ReadTagStopped.
      /// </summary>
      protected AutoResetEvent _ReadTagStopped;
      protected AutoResetEvent _WriteTagStopped;
      protected AutoResetEvent _KillTagStopped;

      /// <summary>
      /// Order in which baud rates are tried when connecting; 115200 is tried first and is also the
      /// rate the reader is switched back to after connecting.
      /// </summary>
      protected List<int> BaudRateList;

      /// <summary>
      /// Creates the queue, wait handles, disarmed timer (Infinite due time and period), write
      /// record manager and reader object that the worker thread uses.
      /// </summary>
      public MxeControl()
      {
         _EventQueue = new BlockingQueue<CtrlEvent>();
         _WriteTagEvent = new ManualResetEvent(false);
         _PollReaderEvent = new ManualResetEvent(false);
         _ReadTagStopped = new AutoResetEvent(false);
         _WriteTagStopped = new AutoResetEvent(false);
         _ProcessTimeOutTimer = new System.Threading.Timer(HandleProcessTimeout, null, Timeout.Infinite, Timeout.Infinite);
         BaudRateList = new List<int> { 115200, 9600, 19200, 38400, 57600, 230400, 460800, 921600 };
         mWriteTagMgr = new WriteTagManager();
         _MercuryComm = new MercuryComm();
      }

      /// <summary>
      /// Queue message. Data depends on the id: a boxed UInt16 timeout for ReadTag, an
      /// InventoryRequest for InventoryStart and an EPCEncoding for WriteTagStart.
      /// </summary>
      public class CtrlEvent
      {
         public CtrlEventId EventId;
         public Object Data;

         public CtrlEvent(CtrlEventId EventId)
            : this(EventId, null)
         {

         }

         public CtrlEvent(CtrlEventId EventId, Object Data)
         {
            this.EventId = EventId;
            this.Data = Data;
         }

         public override string ToString()
         {
            string TEMP = EventId.ToString();
            if (Data != null)
            {
               TEMP += " [" + Data.ToString();
            }
            return (TEMP);
         }
      }

      public class WriteTagResult
      {
         public EPCEncoding OriginalTag;
         public EPCEncoding NewTag;

         public WriteTagResult()
         {
         }
         /// <summary>
         /// Passes both encodings through EPCEncodingFactory.Create instead of storing the caller's
         /// references directly.
         /// </summary>
         public WriteTagResult(EPCEncoding OriginalTag, EPCEncoding NewTag)
         {
            this.OriginalTag = EPCEncodingFactory.Create(OriginalTag);
            this.NewTag = EPCEncodingFactory.Create(NewTag);
         }
      }

      /// <summary>
      /// Data from a single tag read: EPC, antenna and RSSI, plus optional TID and Gen2 access
      /// fields.
      /// </summary>
      public class TagActivity
      {
         public EPCEncoding EPCTag;
         public int Antenna;
         public SByte RSSI;
         public List<ushort> SerializedTID = null;
         public int ReadCount;

         public UInt32 Frequency;
         public UInt32 TimeStamp;
         public UInt16 Phase;
         public byte ProtocolID;
         public UInt16 TagDataLength;
         public UInt16[] TagData;

         public byte GPIO;
         public NorthernApex.RFID.ThingMagic.C1G2.AccessStatus Gen2TagAccessStatus;
         public NorthernApex.RFID.ThingMagic.C1G2.ErrorCodes Gen2AccessDataError;
         public NorthernApex.RFID.ThingMagic.C1G2.WriteResult Gen2WriteResult;
         public ushort Gen2Handle;


         public TagActivity(EPCMemory Tag, int Ant, SByte RSSI) : this(Tag, Ant, RSSI, null)
         {

         }

         /// <summary>
         /// The EPC memory goes through EPCEncodingFactory.Create; the TID words are placed in a
         /// new list, so the caller may reuse its own list afterwards.
         /// </summary>
         public TagActivity(EPCMemory Tag, int Ant, SByte RSSI, List<UInt16> SerializedTID)
         {
            EPCTag = EPCEncodingFactory.Create(Tag);
            Antenna = Ant;
            this.RSSI = RSSI;
            if (SerializedTID != null)
            {
               this.SerializedTID = new List<ushort>();
               this.SerializedTID.AddRange(SerializedTID);
            }
         }

         public string SerializedTIDString
         {
            get
            {
               // Null or empty TID gives null rather than an empty string.
               if ((SerializedTID == null) || (SerializedTID.Count == 0))
               {
                   return (null);
               }
               return(ArrayEx.AsString(SerializedTID.ToArray(), "0x", ""));
            }
         }

         public override string ToString()
         {
            string TEMP;
            // Formatting errors are caught, and the text falls back to the same placeholder used
            // for a missing EPC.
            try
            {
               if (EPCTag != null)
               {
                  TEMP = String.Format("EPC={0}, Ant={1}, RSSI={2}", EPCTag.ToString(), Antenna, RSSI);
                  if (SerializedTID != null)
                  {
                     TEMP += ", TID=" + ArrayEx.AsString(SerializedTID.ToArray(), "0x", "") + "";
                  }
               }
               else
               {
                  TEMP = "No Data Available";
               }
            }
            catch (Exception)
            {
               TEMP = "No Data Available";
            }
            return (TEMP);
         }
      }

      /// <summary>
      /// Values published through StatusChange by SetState.
      /// </summary>
      public enum CtrlState
      {
         Idle,
         Initializing,
         ReadingTag,
         Inventory,
         WritingTag,
         Gen2AutoInventory,
         GetReaderStatus,
         Gen2WriteEPC,
         KillingTag,
         Stopped,
         Faulted
      }

      public enum CtrlEventId
      {
         ReadTagStart,
         ReadTagStop,
         ReadTag,
         TagRead,
         InventoryStart,
         InventoryStop,
         WriteTagStart,
         WriteTagStop,
         ReWriteTagStart,
         ReWriteTagStop,
         RecodeTagStart,
         RecodeTagStop,
         FinishRecodeStart,
         FinishRecodeStop,
         KillTagStart,
         KillTagStop,
         TagKilled,
         TagKillFailed,
         ProcessTimeout,
         GetReaderStatus,
      }

      /// <summary>
      /// TagTimeout_ms is how long a tag must go unseen before inventory reports it again.
      /// </summary>
      protected class InventoryRequest
      {
         public InventoryTagManager TagMgr = null;
         public int TagTimeout_ms;
         public InventoryRequest(int TagTimeout_ms)
         {
            TagMgr = new InventoryTagManager();
            this.TagTimeout_ms = TagTimeout_ms;
         }
      }

      #region AppEvents

      /// <summary>
      /// Every raiser of these events in this class runs on the worker thread, so a handler runs
      /// there and delays the next poll or queued command until it returns.
      /// </summary>
      public delegate void ConnectionStatusChangedDelegate(bool IsConnected);
      public event ConnectionStatusChangedDelegate ConnectionStatusChanged;

      public delegate void TagWriteResponseDelegate(object sender, WriteTagRecord TagRec);
      public event TagWriteResponseDelegate TagWriteResponse;

      public delegate void InventoryTagReadDelegate(MxeControl sender, RFIDTag Tag);
      public event InventoryTagReadDelegate InventoryTagRead;

      public delegate void RFIDTagsReadDelegate(MxeControl sender, List<RFIDTag> TagList);
      public event RFIDTagsReadDelegate RFIDTagsRead;

      public delegate void StatusChangeDelegate(MxeControl sender, CtrlState Status);
      public event StatusChangeDelegate StatusChange;

      public delegate void RFIDProcessTimeoutDelegate(MxeControl sender);
      public event RFIDProcessTimeoutDelegate RFIDProcessTimeout;

      public delegate void ReaderInformationChangeDelegate(MxeControl sender, ReaderInformation ReaderInfo);
      public event ReaderInformationChangeDelegate ReaderInformationChange;
      #endregion

      public string ComPort
      {
         get
         {
            return (_ComPort);
         }
         set
         {
            _ComPort = value;
            _SerialNumber = null;
         }
      }

      public string SerialNumber
      {
         get
         {
            return (_SerialNumber);
         }
         set
         {
            _SerialNumber = value;
            _ComPort = null;
         }
      }

      /// <summary>
      /// Reader serial number and Id joined by a dash, e.g. "S" and "R" give "S-R". Id is set only
      /// after the reader has been configured, so before that the key ends in a bare dash.
      /// </summary>
      public string ActivationKey
      {
         get
         {
            return (SerialNumber + "-" + Id);
         }
      }

      private string _Id = null;
      /// <summary>
      /// Set by InitializeReader from the serial number the reader reports.
      /// </summary>
      public string Id
      {
         get
         {
            return (_Id);
         }
         private set
         {
            _Id = value;
         }
      }

      public bool IsConnected
      {
         get
         {
            // ThreadMain checks this on each pass and reconnects when it is false.
            return ((_MercuryComm != null) && _MercuryComm.IsConnected);
         }
      }

      private bool _IsIdle = false;
      /// <summary>
      /// Set true after initialization, stop, timeout and a finished write session; set false by
      /// the three start events.
      /// </summary>
      public bool IsIdle
      {
         get
         {
            return(_IsIdle);
         }
         private set
         {
            _IsIdle = value;
         }
      }

      public double TxPower
      {
         get
         {
            return (_TxPower_dBm);
         }
         // Clamped into the reader's range first. The new power reaches the reader only at the
         // next HandleSetProfile, which runs during configuration and on each start event.
         set
         {
            UpperBoundTxPower(ref value);
            _TxPower_dBm = value;
         }
      }

      private Antennas _Antenna = Antennas.Port1;
      public Antennas Antenna
      {
         get
         {
            return (_Antenna);
         }
         set
         {
            _Antenna = value;
         }
      }

      public double MinTxPower_dBm
      {
         get
         {
            return (_MercuryComm.MinTxPower_dBm);
         }
      }

      public double MaxTxPower_dBm
      {
         get
         {
            return (_MercuryComm.MaxTxPower_dBm);
         }
      }

      private Session _Gen2Session = Session.S1;
      public Session Gen2Session
      {
         get
         {
            return (_Gen2Session);
         }
         // Like Gen2Target, this is sent to the reader only by HandleSetProfile.
         set
         {
            _Gen2Session = value;
         }
      }

      private Target _Gen2Target = Target.A;
      public Target Gen2Target
      {
         get
         {
            return (_Gen2Target);
         }
         set
         {
            _Gen2Target = value;
         }
      }

      public byte Gen2StartingQ
      {
         get
         {
            return (mGen2StartingQ);
         }
         // Values above 15 are ignored and the previous value is kept, e.g. setting 20 leaves the
         // old Q.
         set
         {
            if ((value >= 0) && (value <= 15))
            {
               mGen2StartingQ = value;
            }
         }
      }

      public override string Name
      {
         get
         {
            return ("MxE Control");
         }
      }

      /// <summary>
      /// Single poll using the 500 ms default timeout.
      /// </summary>
      public void ReadTag()
      {
         ReadTag(DEFAULT_TIMEOUT_MS);
      }

      /// <summary>
      /// Handled by the worker, which unboxes Data as UInt16; this matches because the argument is
      /// boxed as UInt16 here.
      /// </summary>
      public void ReadTag(UInt16 Timeout_ms)
      {
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.ReadTag, Timeout_ms));
      }

      /// <summary>
      /// The timeout is stored in a shared field and read only when the worker handles the event,
      /// so a later Start* call made before then replaces it.
      /// </summary>
      public void StartReadTag(int TimeOut_ms)
      {

         _ProcessTimeOut_ms = TimeOut_ms;
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.ReadTagStart));
      }

      /// <summary>
      /// Returns false if the worker has not handled the stop within Timeout_ms; the stop event
      /// stays queued and runs later anyway.
      /// </summary>
      public bool StopReadTagWithWait(int Timeout_ms)
      {
         bool BRetVal = false;
         StopReadTag();
         if (_ReadTagStopped.WaitOne(Timeout_ms, false))
         {
            BRetVal = true;
         }
         else
         {
            AppLogger.LogMsgUncond(LogLevel.Warning, "StopReadTagWithWait(): Timeout before Read Tag Operation Stopped");
         }
         return (BRetVal);
      }

      public void StopReadTag()
      {
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.ReadTagStop));
      }

      /// <summary>
      /// Builds the per-run repeat filter, and uses -1 so the process timer stays disarmed for
      /// inventory.
      /// </summary>
      public void StartInventory(int TagTimeout_ms)
      {
         _ProcessTimeOut_ms = -1;
         InventoryRequest Req = new InventoryRequest(TagTimeout_ms);
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.InventoryStart, Req));
      }

      /// <summary>
      /// Waits on the same handle as StopReadTagWithWait, because InventoryStop sets
      /// _ReadTagStopped.
      /// </summary>
      public bool StopInventoryWithWait(int Timeout_ms)
      {
         bool BRetVal = false;
         StopInventory();
         if (_ReadTagStopped.WaitOne(Timeout_ms, false))
         {
            BRetVal = true;
         }
         else
         {
            AppLogger.LogMsg(LogLevel.Warning, "StopInventoryWithWait(): Timeout before Inventory Operation Stopped");
         }
         return (BRetVal);
      }

      public void StopInventory()
      {
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.InventoryStop));
      }

      /// <summary>
      /// Forgets every TID record and the current session tag, so tags verified earlier are handled
      /// as new on their next write.
      /// </summary>
      public void ClearWriteTagBuffer()
      {
         mPreviousTagTID = null;
         mWriteTagMgr = new WriteTagManager();
      }

      /// <summary>
      /// newTag is the EPC to be written to each tag that has no record yet.
      /// </summary>
      public void StartWriteTag(int TimeOut_ms, EPCEncoding newTag)
      {
         _ProcessTimeOut_ms = TimeOut_ms;
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.WriteTagStart, newTag));
      }

      public bool StopWriteTagWithWait(int Timeout_ms)
      {
         bool BRetVal = false;
         StopWriteTag();
         if (_WriteTagStopped.WaitOne(Timeout_ms, false))
         {
            BRetVal = true;
         }
         else
         {
            AppLogger.LogMsgUncond(LogLevel.Warning, "StopWriteTagWithWait(): Timeout before Write Tag Operation Stopped");
         }
         return (BRetVal);
      }

      public void StopWriteTag()
      {
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.WriteTagStop));
      }

      protected const int ThreadSleep = 250;
      /// <summary>
      /// Each pass waits up to 100 ms for shutdown, reconnects if needed, drains the queue, then
      /// blocks in WaitAny. A set polling event therefore gives one poll per pass, at least 100 ms
      /// apart, and an exception marks Faulted but does not stop the loop.
      /// </summary>
      protected override void ThreadMain()
      {
         // Order matters: WaitAny reports the lowest signalled index, so shutdown takes precedence
         // over queued events, which take precedence over write polling, which takes precedence
         // over read polling.
         WaitHandle[] WaitObjs = { ShutdownEvent, _EventQueue.WaitDequeue, _WriteTagEvent, _PollReaderEvent};

         bool ExitThread = false;
         int WaitIdx = -1;
         do
         {
            try
            {
               if (ShutdownEvent.WaitOne(100, false))
               {
                  ExitThread = true;
                  // Resetting both events keeps the final WaitAny from starting a poll as the
                  // thread leaves.
                  _WriteTagEvent.Reset();
                  _PollReaderEvent.Reset();
                  continue;
               }

               if (!IsConnected)
               {
                  // A failed attempt sleeps 1 s inside InitializeReader; continue returns to the
                  // shutdown check, so retries go on until connected or shut down while queued
                  // commands wait.
                  InitializeReader();
                  continue;
               }

               while (!_EventQueue.IsEmpty)
               {
                  CtrlEvent Event = _EventQueue.Dequeue();
                  ProcessEvent(Event);
               }

               // We've processed all commands, wait for something else to do
               WaitIdx = WaitHandle.WaitAny(WaitObjs, mWakeupInterval, false);
               switch (WaitIdx)
               {
                  case 0:     // Shutdown
                      break;   

                  case 1:     // Another Event Dequeued
                      break;

                  case 2:     // Write Tag
                      WatchForWriteTagResponses();
                      break;

                  case 3:     // Poll Reader
                      // Six retries and the 500 ms default; results go to RFIDTagsRead or the
                      // inventory filter depending on state.
                      HandlePollReader(6, DEFAULT_TIMEOUT_MS);
                      break;

                  case WaitHandle.WaitTimeout:
                      // Ping the unit with no content tag layer operations, to check temperature
                      if(!_MercuryComm.GetCurrentTemperature(ref mTempDegreesC))
                      {
                         // A reader that does not answer the temperature query is closed, so the
                         // next pass reconnects.
                         SetState(CtrlState.Faulted);
                         CloseReader();
                      }
                      break;

               }
            }
            catch (Exception e)
            {
               SetState(CtrlState.Faulted);
               AppLogger.LogMsg(LogLevel.Error, "Exception: {0}", e.Message);
            }

         } while (!ExitThread);
      
         // Runs only after shutdown; CloseReader also raises ConnectionStatusChanged(false).
         CloseReader();
         SetState(CtrlState.Stopped);
      }

      /// <summary>
      /// Ids other than the ones in this switch are dequeued and dropped without effect.
      /// </summary>
      private void ProcessEvent(CtrlEvent e)
      {
         switch (e.EventId)
         {
            case CtrlEventId.ReadTagStart:
               // Pushes the current power, antenna and Gen2 settings so property changes made
               // since the last start apply to this run.
               HandleSetProfile();
               _PollReaderEvent.Set();
               _IsIdle = false;
               SetState(CtrlState.ReadingTag);

               // Startup the timeout timer (if not already running).   This will make a no response to tag read
               // command not lock the State Machine
               _ProcessTimeOutTimer.Change(_ProcessTimeOut_ms, System.Threading.Timeout.Infinite);
               break;


            case CtrlEventId.ReadTag:
               // One poll right away, whatever the current state; the boxed UInt16 from
               // ReadTag(UInt16) is unboxed here.
               HandlePollReader(6, (UInt16)e.Data);
               break;

            case CtrlEventId.ReadTagStop:
               // Stop the timeout timer.
               _ProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite);

               _PollReaderEvent.Reset();
               SetState(CtrlState.Idle);
               _IsIdle = true;
               // Releases a caller blocked in StopReadTagWithWait.
               _ReadTagStopped.Set();
               break;

            case CtrlEventId.InventoryStart:
               HandleSetProfile();
               // A payload of another type gives null through the as-cast.
               Request = e.Data as InventoryRequest;
               _PollReaderEvent.Set();
               _IsIdle = false;

               SetState(CtrlState.Inventory);

               // Startup the timeout timer (if not already running).   This will make a no response to tag read
               // command not lock the State Machine
               _ProcessTimeOutTimer.Change(_ProcessTimeOut_ms, System.Threading.Timeout.Infinite);
               break;

            case CtrlEventId.InventoryStop:
               // Stop the timeout timer.
               _ProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite);

               _PollReaderEvent.Reset();
               SetState(CtrlState.Idle);
               _IsIdle = true;
               _ReadTagStopped.Set();
               break;

            case CtrlEventId.WriteTagStart:
               // Stored before polling starts because HandleTagWriteNewTag reads it when the first
               // tag appears.
               _TagDataToWrite = (EPCEncoding)e.Data;
               _IsIdle = false;
               SetState(CtrlState.WritingTag);
               HandleSetProfile();
               _WriteTagEvent.Set();
               _ProcessTimeOutTimer.Change(_ProcessTimeOut_ms, System.Threading.Timeout.Infinite);
               break;


            case CtrlEventId.WriteTagStop:
               // Stop the timeout timer.
               _ProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite);

               _WriteTagEvent.Reset();

               // WaitOne(0) only tests the event: if read polling is still active, the state
               // returns to ReadingTag instead of Idle.
               if (!_PollReaderEvent.WaitOne(0, false))
               {
                  _IsIdle = true;
                  SetState(CtrlState.Idle);                     
               }
               else
               {
                  SetState(CtrlState.ReadingTag);
               }

               _WriteTagStopped.Set();

               break;

            case CtrlEventId.ProcessTimeout:
               // Stops both read and write polling, then notifies listeners after the state is
               // already Idle.
               _IsIdle = true;
               _PollReaderEvent.Reset();
               _WriteTagEvent.Reset();
               SetState(CtrlState.Idle);
               if (RFIDProcessTimeout != null)
               {
                  RFIDProcessTimeout(this);
               }
               break;
         }
      }

      protected void SetState(CtrlState NewState)
      {
         // Listeners hear about changes only, e.g. two Faulted calls in a row raise StatusChange
         // once; the field is still assigned every time.
         if (mCurrentState != NewState)
         {
            if (StatusChange != null)
            {
               StatusChange(this, NewState);
            }
         }
         mCurrentState = NewState;
      }

      /// <summary>
      /// Connects by serial number or COM port, resets the reader's baud rate, configures it, and
      /// then announces the connection. On connect failure it marks Faulted and sleeps 1 s so
      /// ThreadMain does not retry in a tight loop; a configuration failure closes the reader
      /// instead.
      /// </summary>
      private void InitializeReader()
      {
         string ErrMsg = null;
         // Changed only when a connect routine succeeds; the early return on failure means the
         // value is never read then.
         int BaudRate = 9600;

         SetState(CtrlState.Initializing);
         if (!String.IsNullOrEmpty(_SerialNumber))
         {
            ErrMsg = ConnectToDeviceBySerialNumber(_SerialNumber, ref BaudRate);
         }
         else if (!String.IsNullOrEmpty(_ComPort))
         {
            ErrMsg = ConnectToDeviceByCOMPort(_ComPort, ref BaudRate);
         }
         else
         {
            ErrMsg = "Neither COM Port no Serial Number was specified";
         }

         if (!String.IsNullOrEmpty(ErrMsg))
         {
            SetState(CtrlState.Faulted);

            // Don't instantly retry connection, wait a fixed period
            Thread.Sleep(1000);
            return;
         }

         if (BaudRate != 115200)
         {
            // Revert the reader to the default baudrate to ensure we don't change
            // it then disconnect
            _MercuryComm.SetBaudRate(115200);
         }

         if (ConfigureReader())
         {
            // Id, and with it ActivationKey, becomes valid only after configuration succeeds.
            Id = _MercuryComm.ReaderSerialNumber;
            if (ConnectionStatusChanged != null)
            {
               ConnectionStatusChanged(true);
            }
            if (ReaderInformationChange != null)
            {
               ReaderInformationChange(this, _MercuryComm.ReaderInfo);
            }
            _IsIdle = true;
            SetState(CtrlState.Idle);
         }
         else
         {
            CloseReader();
         }
      }

      /// <summary>
      /// Returns null on success or an error message. Each rate is tried in BaudRateList order
      /// until one connects: a reader at 57600 fails at 115200, 9600, 19200 and 38400, then
      /// matches, and MatchedBaudRate becomes 57600. An empty port name skips every attempt and
      /// gives the error.
      /// </summary>
      private string ConnectToDeviceByCOMPort(string PortName, ref int MatchedBaudRate)
      {
         if (_MercuryComm == null)
         {
            _MercuryComm = new MercuryComm();
         }
         else
         {
            _MercuryComm.Disconnect();
         }

         if (!String.IsNullOrEmpty(PortName))
         {
            foreach (int BaudRate in BaudRateList)
            {
               _MercuryComm.Connect(PortName, BaudRate);
               if (_MercuryComm.IsConnected)
               {
                  MatchedBaudRate = BaudRate;
                  break;
               }
            }
         }

         if (!_MercuryComm.IsConnected)
         {
            return ("Unable to find RFID Reader");
         }
         return (null);
      }

      /// <summary>
      /// Same search as the COM port version, over an FTDI USB link opened by device serial number,
      /// with a new 8N1 connection object for each baud rate.
      /// </summary>
      private string ConnectToDeviceBySerialNumber(string SerialNum, ref int MatchedBaudRate)
      {
         if (_MercuryComm == null)
         {
            _MercuryComm = new MercuryComm();
         }
         else
         {
            _MercuryComm.Disconnect();
         }

         if (!String.IsNullOrEmpty(SerialNum))
         {
            FTDIUSBConnection UsbConn;
            foreach (int BaudRate in BaudRateList)
            {
               UsbConn = new FTDIUSBConnection(SerialNum, BaudRate, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1);
               _MercuryComm.Connect(UsbConn);
               if (_MercuryComm.IsConnected)
               {
                  MatchedBaudRate = BaudRate;
                  break;
               }
            }
         }

         if (!_MercuryComm.IsConnected)
         {
            return ("Unable to find RFID Reader");
         }
         return (null);
      }

      /// <summary>
      /// Raises ConnectionStatusChanged(false) even if the reader was not connected; the return
      /// value is a constant 0.
      /// </summary>
      private int CloseReader()
      {
         if ((_MercuryComm != null) && (_MercuryComm.IsConnected))
         {
            _MercuryComm.Disconnect();
         }
         if (ConnectionStatusChanged != null)
         {
            ConnectionStatusChanged(false);
         }
         return (0);
      }


      /// <summary>
      /// Each step runs only if every step before it succeeded, and the first failure returns
      /// false. Region starts as NA and is whatever GetValidRegion leaves in it, since that call's
      /// result is not checked.
      /// </summary>
      private bool ConfigureReader()
      {
         bool BRetVal = false;
         RegionCodes Region = RegionCodes.NA;

         _MercuryComm.GetValidRegion(out Region);
         BRetVal = _MercuryComm.SetCurrentTagProtocol(ISO180006BAnd6CProtocol.GEN2);
         if (BRetVal)
         {
            BRetVal = _MercuryComm.SetCurrentRegion(Region);
         }


         if (BRetVal)
         {
            // Enable Extended EPC
            BRetVal = _MercuryComm.SetReaderConfiguration(ReaderConfigCode.ExtendedEPC, 0x01);
         }
         if (BRetVal)
         {
            // Report RSSI in dBm
            BRetVal = _MercuryComm.SetReaderConfiguration(ReaderConfigCode.RSSIIndBm, 0x01);
         }
         if (BRetVal)
         {
            BRetVal = HandleSetProfile();
         }
         return (BRetVal);
      }

      /// <summary>
      /// Sends the read and write power (dBm times 100, e.g. 22.5 → 2250), the same port for
      /// transmit and receive, and four Gen2 protocol settings. The chain stops at the first
      /// command that fails and returns false.
      /// </summary>
      private bool HandleSetProfile()
      {
         bool BRetVal = false;

         BRetVal = _MercuryComm.SetWriteTxPower((ushort)(_TxPower_dBm * 100));
         if (BRetVal)
         {
            BRetVal = _MercuryComm.SetReadTxPower((ushort)(_TxPower_dBm * 100));
         }
         if (BRetVal)
         {
            BRetVal = _MercuryComm.SetSingleTagAntennaPort(Antenna, Antenna);
         }
         if (BRetVal)
         {
            // Config gen 2 parameters (Session, Q, Target, Tag Encoding)
            BRetVal = _MercuryComm.SetProtocolConfiguration(ProtocolValue.GEN2, 0x00, null, (byte)Gen2Session);
         }
         if (BRetVal)
         {
            BRetVal = _MercuryComm.SetProtocolConfiguration(ProtocolValue.GEN2, 0x12, 0x00, null);
         }
         if (BRetVal)
         {
            BRetVal = _MercuryComm.SetProtocolConfiguration(ProtocolValue.GEN2, 0x01, 0x01, (byte)Gen2Target);
         }
         if (BRetVal)
         {
            BRetVal = _MercuryComm.SetProtocolConfiguration(ProtocolValue.GEN2, 0x02, null, 0x01);
         }

         return (BRetVal);
      }

      /// <summary>
      /// Clamps into the reader's range, e.g. 35.0 dBm becomes MaxTxPower_dBm.
      /// </summary>
      private void UpperBoundTxPower(ref double Power)
      {
         // The early return skips the upper check once the value has been raised to the minimum.
         if (Power < MinTxPower_dBm)
         {
            Power = MinTxPower_dBm;
            return;
         }

         if (Power > MaxTxPower_dBm)
         {
            Power = MaxTxPower_dBm;
            return;
         }
      }

      /// <summary>
      /// Filters repeats by full EPC hex string. A new EPC gets a record and is reported at once. A
      /// known EPC is reported again only if it was last seen more than TagTimeout_ms ago: with
      /// 2000 ms, a gap of 2500 ms reports it and a gap of 1500 ms does not. Update is called
      /// either way.
      /// </summary>
      private void ProcessInventoryRead(List<RFIDTag> Tags)
      {
         if ((Tags == null) || (Tags.Count < 1))
         {
            return;
         }

         try
         {
            foreach (RFIDTag Tag in Tags)
            {
               string EPCString = ((EPCMemory)Tag.EPCData).GetHexStringFull();

               // With no tag manager every read is reported, with no repeat filter.
               if (Request.TagMgr != null)
               {
                  TagRecord TR;
                  Request.TagMgr.TryGetValue(EPCString, out TR);
                  if (TR != null)
                  {
                     if (DateTime.Now.Subtract(TR.LastSeen).TotalMilliseconds > Request.TagTimeout_ms)
                     {
                        if (InventoryTagRead != null)
                        {
                           InventoryTagRead(this, Tag);
                        }
                     }
                     TR.Update(TagRecord.TagStatus.Read);
                  }
                  else
                  {
                     TR = new TagRecord(Tag.EPCData);
                     Request.TagMgr.UpsertTagRecord(TR);
                     if (InventoryTagRead != null)
                     {
                           InventoryTagRead(this, Tag);
                     }
                  }
               }
               else
               {
                  if (InventoryTagRead != null)
                  {
                     InventoryTagRead(this, Tag);
                  }
               }
            }
         }
         catch (Exception e)
         {
            // Errors are logged and the rest of the list is skipped.
            AppLogger.LogMsg(LogLevel.Error, "IqMxeMgr.Read_Callback():  {0}", e);
         }
      }

      /// <summary>
      /// Nothing is reported when GetAllTags returns false; that value is the status of the last
      /// reader call it made.
      /// </summary>
      private void HandlePollReader(byte RetryCount, ushort Timeout)
      {
         List<RFIDTag> TagList;
         if (!GetAllTags(RetryCount, Timeout, out TagList))
         {
            return;
         }

         if (mCurrentState == CtrlState.Inventory)
         {
            ProcessInventoryRead(TagList);
            return;
         }

         if (RFIDTagsRead != null)
         {
             RFIDTagsRead(this, TagList);
         }
      }

      /// <summary>
      /// Like GetAllTags but reads EPCs only, with no metadata and no TID check, and returns the
      /// tags through the same state-dependent reporting as HandlePollReader.
      /// </summary>
      private void HandleReadTagResponse(ushort Timeout)
      {
         List<RFIDTag> TList = new List<RFIDTag>();
         List<RFIDTag> TagList = new List<RFIDTag>();

         byte TagCount = 0;
         bool BRetVal = false;
         int TagsInBuffer = 0;

         try
         {
            BRetVal = _MercuryComm.ClearTagBuffer();
            BRetVal = _MercuryComm.ReadTagMultiple(Timeout, out TagCount);
            if (BRetVal && (TagCount > 0))
            {
               do
               {
                  // Pulls any available tags from hardware buffer
                  BRetVal = _MercuryComm.GetTagsInBuffer(MetaDataFlags.NONE, out TList);

                  // The drain loop repeats until the reader reports an empty buffer.
                  BRetVal = _MercuryComm.GetNumberTagsInBuffer(out TagsInBuffer);

                  TagList.AddRange(TList);
               } while (TagsInBuffer > 0);
            }

            // A failure whose last status is success or the no-tag-found error is not a fault, so
            // an empty field does not mark Faulted.
            if (!BRetVal && (_MercuryComm.LastStatusCode != RfidStatusCode.COMMAND_SUCCESSFUL) && (_MercuryComm.LastStatusCode != (RfidStatusCode.ERROR_FLAG | RfidStatusCode.NO_TAG_FOUND)))
            {
               SetState(CtrlState.Faulted);
            }
         }
         catch (Exception e)
         {
            AppLogger.LogMsg(LogLevel.Error, "QuickChipReadRunner.Run():  Reader exception: {0}", e.Message);
            SetState(CtrlState.Faulted);
         }

         if (mCurrentState == CtrlState.Inventory)
         {
            ProcessInventoryRead(TagList);
            return;
         }

         if (RFIDTagsRead != null)
         {
            RFIDTagsRead(this, TagList);
         }
      }

      /// <summary>
      /// Ends a write session: reports the record, stops write polling, disarms the process timer
      /// and returns to Idle.
      /// </summary>
      private void HandleWriteEPCResponse(WriteTagRecord TagRec)
      {
         if (TagWriteResponse != null)
         {
            TagWriteResponse(this, TagRec);
         }
         _WriteTagEvent.Reset();
         _ProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite);
         _IsIdle = true;
         SetState(CtrlState.Idle);
      }

      /// <summary>
      /// Handles one write poll. The target tag is keyed by its TID hex string; mPreviousTagTID
      /// holds the TID of the tag being written so a swap between polls is caught. The sequence per
      /// tag is write, then a later read to verify. BRetVal is never set true, so the result is
      /// always false.
      /// </summary>
      private bool WatchForWriteTagResponses()
      {
         bool BRetVal = false;
         bool IsNewTag = false;
         List<RFIDTag> TagList;

         try
         {
            // The tags' data here is their TID bank, so TagDataHexString is the TID used as the
            // record key.
            if (GetAllTags(6, DEFAULT_TIMEOUT_MS, out TagList))
            {
               // If no tags found, return to caller
               if ((TagList == null) || (TagList.Count == 0))
               {
                  return (false);
               }

               // If multiple tags were found (in field at same time), write failure
               if (TagList.Count > 1)
               {
                  WriteTagRecord Resp = null;
                  if (!String.IsNullOrEmpty(mPreviousTagTID) && mWriteTagMgr.ContainsKey(mPreviousTagTID))
                  {
                     Resp = mWriteTagMgr[mPreviousTagTID];
                     Resp.LastError = String.Format("More than one tag was found ({0} tags found).   Remove all but one tag from Read Zone", TagList.Count);
                     Resp.ErrorCode = WriteTagRecord.TagError.NewTagError;
                  }
                  else
                  {
                     Resp = new WriteTagRecord(String.Format("More than one tag was found ({0} tags found).   Remove all but one tag from Read Zone", TagList.Count), WriteTagRecord.TagError.NewTagError);
                  }
                  mPreviousTagTID = null;
                  HandleWriteEPCResponse(Resp);
                  return (false);
               }

               RFIDTag foundTag = TagList[0];
               WriteTagRecord TRespRec = null;

               // Previous Tag Detected?
               if (!String.IsNullOrWhiteSpace(mPreviousTagTID) && (mPreviousTagTID != foundTag.TagDataHexString))
               {
                  // A tag was previously processed, but the currently seen tag does not match the previous
                  // tag.
                  AppLogger.LogMsg(LogLevel.Warning, "WatchForWriteTagResponses():  New tag {0} found when waiting for read of new tag {1}", mPreviousTagTID, foundTag.TagDataHexString);
                  if (mWriteTagMgr.ContainsKey(mPreviousTagTID))
                  {
                     TRespRec = mWriteTagMgr[mPreviousTagTID];
                     TRespRec.ErrorCode = WriteTagRecord.TagError.NewTagError;
                     TRespRec.LastError = "Tag with No EPC, TID=" + TRespRec.TIDAsString + " was previously scanned but Tag removed or Disconnected before verification complete.   Found TID=" + foundTag.TagDataHexString;
                  }
                  else
                  {
                     TRespRec = new WriteTagRecord("Tag with No EPC, TID=" + mPreviousTagTID + " was previously scanned but Tag removed or Disconnected before verification complete.   Found TID=" + foundTag.TagDataHexString, WriteTagRecord.TagError.NewTagError);
                  }
                  mPreviousTagTID = null;
                  HandleWriteEPCResponse(TRespRec);
                  return (false);
               }

               // New Tag?   If so, add a Write Tag Record
               if (!mWriteTagMgr.ContainsKey(foundTag.TagDataHexString))
               {
                  HandleTagWriteNewTag(foundTag);
                  IsNewTag = true;
               }

               // If still talking with the same tag, continue
               TRespRec = mWriteTagMgr[foundTag.TagDataHexString];
               mPreviousTagTID = foundTag.TagDataHexString;
               // For a known tag the switch moves the record one step per poll: Read or WriteError
               // leads to a write, and WriteSuccess leads to a read-back comparison.
               if (!IsNewTag)
               {
                  // Same Tag
                  switch (TRespRec.Status)
                  {
                     case WriteTagRecord.TagStatus.Verified:
                        TRespRec.LastError = "Tag has already been processed";
                        TRespRec.ErrorCode = WriteTagRecord.TagError.AlreadyVerified;
                        mPreviousTagTID = null;
                        HandleWriteEPCResponse(TRespRec);
                        break;

                     case WriteTagRecord.TagStatus.AlreadyEncodedTag:
                        mPreviousTagTID = null;
                        HandleWriteEPCResponse(TRespRec);
                        break;

                     // The write is retried and the session keeps polling; the next poll compares
                     // the EPC if the status became WriteSuccess.
                     case WriteTagRecord.TagStatus.Read:
                     case WriteTagRecord.TagStatus.WriteError:
                        // Write Error could mean not added to failed tag list, but also could mean a previous write failure to this tag
                        // due to other RFID errors.
                        if (WriteTagEPC(TRespRec.TIDAsBytes, TRespRec.NewTag.GetFullData()))
                        {
                           TRespRec.Status = WriteTagRecord.TagStatus.WriteSuccess;
                        }
                        else
                        {
                           TRespRec.Status = WriteTagRecord.TagStatus.WriteError;
                        }
                        break;

                     case WriteTagRecord.TagStatus.WriteSuccess:
                        // The EPC just read is compared with the target. On a mismatch the tag is
                        // rewritten and stays in WriteSuccess for another check; on a match the
                        // session ends as Verified.
                        if (!foundTag.EPCData.Equals(TRespRec.NewTag))
                        {
                           // Failed Write Operation and Post Verify with bad EPC Data
                           // Write it again
                           TRespRec.Status = WriteTagRecord.TagStatus.WriteError;
                           if (WriteTagEPC(TRespRec.TIDAsBytes, TRespRec.NewTag.GetFullData()))
                           {
                              TRespRec.Status = WriteTagRecord.TagStatus.WriteSuccess;
                              HandleTagWriteSuccessfulWrite(TRespRec);
                           }
                           else
                           {
                              TRespRec.Status = WriteTagRecord.TagStatus.WriteError;
                           }
                        }
                        else
                        {
                           _WriteTagEvent.Reset();
                           TRespRec.Status = WriteTagRecord.TagStatus.Verified;
                           TRespRec.ErrorCode = WriteTagRecord.TagError.Success;
                           mPreviousTagTID = null;
                           HandleWriteEPCResponse(TRespRec);
                        }
                        break;
                  }
               }

               // We have a tag, add it to the internal processing dictionary
               mWriteTagMgr.UpsertTagRecord(TRespRec);
            }
         }
         catch (Exception e)
         {
            AppLogger.LogMsg(LogLevel.Warning, "WatchForWriteTagResponses():  Exception: {0}", e);
            BRetVal = false;
         }
         return (BRetVal);
      }

      /// <summary>
      /// Reads the TID bank from word 0 on multiple antennas with the given retries and timeout,
      /// then drains the reader buffer until it reports zero. Only tags whose TID passes
      /// VerifySerializedTID are kept. TagList is always non-null, and the return value is the
      /// status of the last reader call.
      /// </summary>
      private bool GetAllTags(byte RetryCount, ushort Timeout, out List<RFIDTag> TagList)
      {
         TagList = new List<RFIDTag>();
         List<RFIDTag> TList = new List<RFIDTag>();

         byte TagCount = 0;
         bool BRetVal = false;
         int TagsInBuffer = 0;

         try
         {
            BRetVal = _MercuryComm.ClearTagBuffer();
            BRetVal = _MercuryComm.ReadTagMultipleWithData(AntennaSelection.Multiple, MemoryBank.TID, 0, RetryCount, Timeout, out TagCount);

            if(BRetVal && (TagCount > 0))
            {
               do
               {
                  // Pulls any available tags from hardware buffer
                  BRetVal = _MercuryComm.GetTagsInBuffer(MetaDataFlags.RSSI | MetaDataFlags.DATA, out TList);

                  foreach(RFIDTag T in TList)
                  {
                     if(NorthernApex.RFID.EPCglobal.TDS.Functions.VerifySerializedTID(T.TagData))
                     {
                        TagList.Add(T);
                     }
                  }             
   
                  BRetVal = _MercuryComm.GetNumberTagsInBuffer(out TagsInBuffer);
               
               } while (TagsInBuffer > 0);
            }

            // Same fault rule as HandleReadTagResponse: success or no-tag-found leaves the state
            // alone.
            if (!BRetVal && (_MercuryComm.LastStatusCode != RfidStatusCode.COMMAND_SUCCESSFUL) && (_MercuryComm.LastStatusCode != (RfidStatusCode.ERROR_FLAG | RfidStatusCode.NO_TAG_FOUND)))
            {
                SetState(CtrlState.Faulted);
            }
         }
         catch (Exception e)
         {
            AppLogger.LogMsg(LogLevel.Error, "QuickChipReadRunner.Run():  Reader exception: {0}", e.Message);
            SetState(CtrlState.Faulted);
         }

         return (BRetVal);
      }

      /// <summary>
      /// Builds the record from the tag's EPC, its TID and the session target. Only a current EPC
      /// that is a BayTag96 equal to the target skips the write and ends the session as Verified;
      /// any other tag is written at once. The record is added under its TID key, which the caller
      /// has checked is absent.
      /// </summary>
      protected bool HandleTagWriteNewTag(RFIDTag TA)
      {
         int Result = 0;
         WriteTagRecord WTRecord = new WriteTagRecord(TA.EPCData, TA.TagData, _TagDataToWrite);

         BayTag96 bt = TA.EPCData as BayTag96;

         if (Result == 0)
         {  
            if (((bt == null) || !bt.Equals(WTRecord.NewTag)))
            {
               if (WriteTagEPC(WTRecord.TIDAsBytes, WTRecord.NewTag.GetFullData()))
               {
                  WTRecord.Status = WriteTagRecord.TagStatus.WriteSuccess;
                  // Reports the write but leaves the session running; verification happens on the
                  // next poll.
                  HandleTagWriteSuccessfulWrite(WTRecord);
               }
               else
               {
                  WTRecord.Status = WriteTagRecord.TagStatus.WriteError;
                  HandleTagWriteTagError(WTRecord);
               }
            }
            else
            {
               WTRecord.Status = WriteTagRecord.TagStatus.Verified;
               HandleTagWriteAlreadyEncodedTag(WTRecord);
            }
         }

         mWriteTagMgr.Add(WTRecord.TIDAsString, WTRecord);
         return (Result != 0);
      }


      /// <summary>
      /// Writes the full EPC data to the tag with this TID, passing access password value 1.
      /// </summary>
      private bool WriteTagEPC(byte[] TID, ushort[] TagData)
      {
         return (CustomizeTagData(TID, 1, TagData));
      }

      private bool CustomizeTagData(byte[] TID, uint AccessPassword, ushort[] TagData)
      {
         bool BRetVal = false;

         try
         {
            _MercuryComm.ClearTagBuffer();
            // The select filter matches on TID contents, so the write goes to the tag with this
            // TID and not to any other tag in the field.
            SelectFilter TagToSelect = new SelectFilter(SelectContents.TID, false, false, 0, 96, TID);
            // Writes to the EPC bank from word 0 with a 1000 ms timeout; any exception becomes
            // false.
            BRetVal = _MercuryComm.C1G2WriteMemoryBank(AccessPassword, MemoryBank.EPC, 0, TagToSelect, TagData, 1000);
         }
         catch
         {
            BRetVal = false;
         }

         return (BRetVal);
      }

      private void HandleTagWriteSuccessfulWrite(WriteTagRecord WTRec)
      {
         if (TagWriteResponse != null)
         {
            TagWriteResponse(this, WTRec);
         }

         AppLogger.LogMsg(LogLevel.Trace, "HandleTagWriteSuccessfulWrite( {0} )", WTRec.ToString());
      }

      /// <summary>
      /// Reports the failure; write polling stays on, so the next poll retries the write.
      /// </summary>
      private void HandleTagWriteTagError(WriteTagRecord WTRec)
      {
         if (TagWriteResponse != null)
         {
            TagWriteResponse(this, WTRec);
         }
         AppLogger.LogMsg(LogLevel.Trace, "HandleTagWriteTagError( {0} )", WTRec.ToString());
      }

      /// <summary>
      /// Reports the record and ends the session the way HandleWriteEPCResponse does: write polling
      /// reset, timer disarmed, state Idle.
      /// </summary>
      private void HandleTagWriteAlreadyEncodedTag(WriteTagRecord WTRec)
      {
         if (TagWriteResponse != null)
         {
            TagWriteResponse(this, WTRec);
         }
         _WriteTagEvent.Reset();
         _ProcessTimeOutTimer.Change(Timeout.Infinite, Timeout.Infinite);
         SetState(CtrlState.Idle);
         AppLogger.LogMsg(LogLevel.Trace, "HandleTagWriteAlreadyEncodedTag( {0} )", WTRec.ToString());
      }

      private void HandleGetReaderInformation()
      {
         // A failed bootloader version query marks Faulted and skips the notification.
         if (!_MercuryComm.GetBootLoaderVersion())
         {
            SetState(CtrlState.Faulted);
            return;
         }

         if (ReaderInformationChange != null)
         {
            ReaderInformationChange(this, _MercuryComm.ReaderInfo);
         }
      }

      /// <summary>
      /// Runs on a timer thread; it only enqueues, so ProcessEvent handles the timeout on the
      /// worker thread.
      /// </summary>
      private void HandleProcessTimeout(object State)
      {
         _EventQueue.Enqueue(new CtrlEvent(CtrlEventId.ProcessTimeout));
      }

      /// <summary>
      /// Searches FTDI devices for the M6E_MICRO product; SerialNumber stays an empty string when
      /// none is found.
      /// </summary>
      public static bool DetectUSBReader(out string SerialNumber)
      {
         SerialNumber = String.Empty;
         FTDI.DeviceInfo Device = null;
         FTDIUSBPort.FindByID(RfidProduct.M6E_MICRO, out Device);
         if (Device != null)
         {
            SerialNumber = Device.SerialNumber;
         }
         return (Device != null);
      }

      /// <summary>
      /// Opens, checks and closes a temporary connection on ComPort without touching this
      /// instance's reader; any exception means not detected.
      /// </summary>
      public static bool DetectReader(string ComPort)
      {
         MercuryComm TestReader = new MercuryComm();
         bool BRetVal;
         try
         {
            TestReader.Connect(ComPort);
            BRetVal = TestReader.IsConnected;
            TestReader.Disconnect();
            TestReader = null;
         }
         catch (Exception)
         {
            BRetVal = false;
         }

         return (BRetVal);
      }
   }
}
