/*
 * Exposes a COM fingerprint control to .NET: GrFingerXCtrlClass forwards each call through COM to
 * the control, GRConstants names the numeric codes and limits used with it, and the event provider
 * connects .NET handlers to the control's outgoing events. Adding a handler finds the control's
 * connection point on first use, wraps the handler in a new sink helper, advises the connection
 * point with that sink and records the returned cookie. When the control raises an event, the sink
 * method invokes the delegate stored in that helper. Removing a handler unadvises its cookie, and
 * when the last helper goes the connection point is released, so the next add starts over.
 */
namespace GrFingerXLib {
    using System.Runtime.InteropServices;
    using System;
    using System.Collections;

    /// <summary>
    /// With no class interface generated, COM reaches this sink only through the
    /// _IGrFingerXCtrlEvents interface it implements.
    /// </summary>
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public sealed class _IGrFingerXCtrlEvents_SinkHelper : _IGrFingerXCtrlEvents
    {
        /// <summary>
        /// The provider sets just one of these five delegates per helper and leaves the rest null,
        /// so a helper ignores the four events it was not created for.
        /// </summary>
        public _IGrFingerXCtrlEvents_ImageAcquiredEventHandler m_ImageAcquiredDelegate = null;

        public _IGrFingerXCtrlEvents_FingerDownEventHandler m_FingerDownDelegate = null;

        public _IGrFingerXCtrlEvents_FingerUpEventHandler m_FingerUpDelegate = null;

        public _IGrFingerXCtrlEvents_SensorUnplugEventHandler m_SensorUnplugDelegate = null;

        public _IGrFingerXCtrlEvents_SensorPlugEventHandler m_SensorPlugDelegate = null;

        /// <summary>
        /// Cookie handed back by Advise for this helper; the provider passes it to Unadvise when
        /// the handler is removed.
        /// </summary>
        public int m_dwCookie = 0;

        /// <summary>
        /// Internal, so only code in this assembly creates helpers, which in the shown code is the
        /// event provider's add methods.
        /// </summary>
        internal _IGrFingerXCtrlEvents_SinkHelper()
        {
        }

        /// <summary>
        /// rawImage is passed on by ref, so a value a handler assigns to it flows back out of this
        /// method.
        /// </summary>
        public void ImageAcquired(String idSensor, Int32 width, Int32 height, ref Object rawImage, Int32 xRes)
        {
            // The null check makes this a no-op on helpers created for other events.
            if (m_ImageAcquiredDelegate != null)
                m_ImageAcquiredDelegate(idSensor, width, height, ref rawImage, xRes);
        }

        public void FingerDown(String idSensor)
        {
            if (m_FingerDownDelegate != null)
                m_FingerDownDelegate(idSensor);
        }

        public void FingerUp(String idSensor)
        {
            if (m_FingerUpDelegate != null)
                m_FingerUpDelegate(idSensor);
        }

        public void SensorUnplug(String idSensor)
        {
            if (m_SensorUnplugDelegate != null)
                m_SensorUnplugDelegate(idSensor);
        }

        public void SensorPlug(String idSensor)
        {
            if (m_SensorPlugDelegate != null)
                m_SensorPlugDelegate(idSensor);
        }
    }

    internal sealed partial class _IGrFingerXCtrlEvents_EventProvider : _IGrFingerXCtrlEvents_Event, IDisposable
    {
        /// <summary>
        /// Every call advises a separate sink, so adding the same handler twice makes it run twice
        /// per event, and it must be removed twice.
        /// </summary>
        public void add_ImageAcquired(_IGrFingerXCtrlEvents_ImageAcquiredEventHandler handler)
        {
            // Locking the provider serializes add, remove and Init, which all read and replace the
            // shared list and connection point.
            lock (this)
            {
                // The connection point is null on first use and again after the last handler was
                // removed, so either case runs Init first.
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                // Create a sink helper for the new event handler and advise the connection point.
                _IGrFingerXCtrlEvents_SinkHelper sinkHelper = new _IGrFingerXCtrlEvents_SinkHelper();
                // Advise runs before the helper is listed, so if it throws, the list is left
                // unchanged.
                int cookie = 0; m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie; sinkHelper.m_ImageAcquiredDelegate = handler;

                // Add the new sink helper to the sink helper list.
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Removes the first helper whose ImageAcquired delegate equals handler; a null handler, or
        /// one never added, changes nothing.
        /// </summary>
        public void remove_ImageAcquired(_IGrFingerXCtrlEvents_ImageAcquiredEventHandler handler)
        {
            lock (this)
            {
                // A null list means no handler was added yet, or the last one was already removed
                // and the connection point released.
                if (m_aEventSinkHelpers == null) return;
                // aCount is read before RemoveAt, so aCount == 1 below means the list has just
                // become empty.
                int aCount = m_aEventSinkHelpers.Count;
                for (int j = 0; j < aCount; j++)
                {
                    _IGrFingerXCtrlEvents_SinkHelper aSink = (_IGrFingerXCtrlEvents_SinkHelper)m_aEventSinkHelpers[j];
                    // Delegate == compares target and method, so a new delegate built from the
                    // same method on the same object also matches.
                    if ((aSink.m_ImageAcquiredDelegate != null) && (aSink.m_ImageAcquiredDelegate == handler))
                    {
                        // Remove the helper from the list and unadvise the connection point.
                        m_aEventSinkHelpers.RemoveAt(j);
                        m_ConnectionPoint.Unadvise(aSink.m_dwCookie);

                        // If this is the last event provider remaining, release the connection point.
                        if (aCount == 1)
                        {
                            // Example: with helpers [A, B], removing A gives aCount 2 and keeps
                            // the connection point; removing B next gives aCount 1, so the point
                            // is released and both fields reset, and the next add calls Init
                            // again.
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        // After RemoveAt the later indices shift and aCount is stale, so stopping
                        // here keeps the loop in bounds and removes only one registration.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_ImageAcquired, storing the handler in the FingerDown slot of its own
        /// helper.
        /// </summary>
        public void add_FingerDown(_IGrFingerXCtrlEvents_FingerDownEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                // Create a sink helper for the new event handler and advise the connection point.
                _IGrFingerXCtrlEvents_SinkHelper sinkHelper = new _IGrFingerXCtrlEvents_SinkHelper();
                int cookie = 0; m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie; sinkHelper.m_FingerDownDelegate = handler;

                // Add the new sink helper to the sink helper list.
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Same search as remove_ImageAcquired, but it matches only helpers whose FingerDown
        /// delegate equals handler, so helpers for other events never match.
        /// </summary>
        public void remove_FingerDown(_IGrFingerXCtrlEvents_FingerDownEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;
                int aCount = m_aEventSinkHelpers.Count;
                for (int j = 0; j < aCount; j++)
                {
                    _IGrFingerXCtrlEvents_SinkHelper aSink = (_IGrFingerXCtrlEvents_SinkHelper)m_aEventSinkHelpers[j];
                    if ((aSink.m_FingerDownDelegate != null) && (aSink.m_FingerDownDelegate == handler))
                    {
                        // Remove the helper from the list and unadvise the connection point.
                        m_aEventSinkHelpers.RemoveAt(j);
                        m_ConnectionPoint.Unadvise(aSink.m_dwCookie);

                        // If this is the last event provider remaining, release the connection point.
                        if (aCount == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_ImageAcquired, storing the handler in the FingerUp slot.
        /// </summary>
        public void add_FingerUp(_IGrFingerXCtrlEvents_FingerUpEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                // Create a sink helper for the new event handler and advise the connection point.
                _IGrFingerXCtrlEvents_SinkHelper sinkHelper = new _IGrFingerXCtrlEvents_SinkHelper();
                int cookie = 0; m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie; sinkHelper.m_FingerUpDelegate = handler;

                // Add the new sink helper to the sink helper list.
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Matches only on the FingerUp delegate; the shared list and connection point are released
        /// under the same last-helper rule.
        /// </summary>
        public void remove_FingerUp(_IGrFingerXCtrlEvents_FingerUpEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;
                int aCount = m_aEventSinkHelpers.Count;
                for (int j = 0; j < aCount; j++)
                {
                    _IGrFingerXCtrlEvents_SinkHelper aSink = (_IGrFingerXCtrlEvents_SinkHelper)m_aEventSinkHelpers[j];
                    if ((aSink.m_FingerUpDelegate != null) && (aSink.m_FingerUpDelegate == handler))
                    {
                        // Remove the helper from the list and unadvise the connection point.
                        m_aEventSinkHelpers.RemoveAt(j);
                        m_ConnectionPoint.Unadvise(aSink.m_dwCookie);

                        // If this is the last event provider remaining, release the connection point.
                        if (aCount == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_ImageAcquired, storing the handler in the SensorUnplug slot.
        /// </summary>
        public void add_SensorUnplug(_IGrFingerXCtrlEvents_SensorUnplugEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                // Create a sink helper for the new event handler and advise the connection point.
                _IGrFingerXCtrlEvents_SinkHelper sinkHelper = new _IGrFingerXCtrlEvents_SinkHelper();
                int cookie = 0; m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie; sinkHelper.m_SensorUnplugDelegate = handler;

                // Add the new sink helper to the sink helper list.
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Matches only on the SensorUnplug delegate; releases everything when it removes the last
        /// helper of any event kind.
        /// </summary>
        public void remove_SensorUnplug(_IGrFingerXCtrlEvents_SensorUnplugEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;
                int aCount = m_aEventSinkHelpers.Count;
                for (int j = 0; j < aCount; j++)
                {
                    _IGrFingerXCtrlEvents_SinkHelper aSink = (_IGrFingerXCtrlEvents_SinkHelper)m_aEventSinkHelpers[j];
                    if ((aSink.m_SensorUnplugDelegate != null) && (aSink.m_SensorUnplugDelegate == handler))
                    {
                        // Remove the helper from the list and unadvise the connection point.
                        m_aEventSinkHelpers.RemoveAt(j);
                        m_ConnectionPoint.Unadvise(aSink.m_dwCookie);

                        // If this is the last event provider remaining, release the connection point.
                        if (aCount == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as add_ImageAcquired, storing the handler in the SensorPlug slot.
        /// </summary>
        public void add_SensorPlug(_IGrFingerXCtrlEvents_SensorPlugEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                // Create a sink helper for the new event handler and advise the connection point.
                _IGrFingerXCtrlEvents_SinkHelper sinkHelper = new _IGrFingerXCtrlEvents_SinkHelper();
                int cookie = 0; m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie; sinkHelper.m_SensorPlugDelegate = handler;

                // Add the new sink helper to the sink helper list.
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Matches only on the SensorPlug delegate, with the same one-removal-per-call and
        /// last-helper release rules.
        /// </summary>
        public void remove_SensorPlug(_IGrFingerXCtrlEvents_SensorPlugEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;
                int aCount = m_aEventSinkHelpers.Count;
                for (int j = 0; j < aCount; j++)
                {
                    _IGrFingerXCtrlEvents_SinkHelper aSink = (_IGrFingerXCtrlEvents_SinkHelper)m_aEventSinkHelpers[j];
                    if ((aSink.m_SensorPlugDelegate != null) && (aSink.m_SensorPlugDelegate == handler))
                    {
                        // Remove the helper from the list and unadvise the connection point.
                        m_aEventSinkHelpers.RemoveAt(j);
                        m_ConnectionPoint.Unadvise(aSink.m_dwCookie);

                        // If this is the last event provider remaining, release the connection point.
                        if (aCount == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Asks the container for the connection point of the event interface whose ID is built
        /// from the byte array, then starts an empty helper list; both fields are set together so
        /// the calling add method can use them at once.
        /// </summary>
        private void Init()
        {
            UCOMIConnectionPoint aConnectionPoint = null;
            Guid aGUID = new Guid(new byte[] { 129, 225, 126, 141, 192, 116, 140, 73, 135, 21, 219, 205, 117, 188, 224, 26 });
            m_ConnectionPointContainer.FindConnectionPoint(ref aGUID, out aConnectionPoint);
            m_ConnectionPoint = (UCOMIConnectionPoint)aConnectionPoint;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// objIn must implement UCOMIConnectionPointContainer or the cast throws; nothing is
        /// connected until the first handler is added.
        /// </summary>
        public _IGrFingerXCtrlEvents_EventProvider(Object objIn)
        {
            m_ConnectionPointContainer = (UCOMIConnectionPointContainer)objIn;
        }

        /// <summary>
        /// Runs the cleanup in Finalize directly, then tells the garbage collector not to run this
        /// object's finalizer afterwards.
        /// </summary>
        public void Dispose()
        {
            Finalize();
            System.GC.SuppressFinalize(this);
        }

        private UCOMIConnectionPointContainer m_ConnectionPointContainer = null;

        /// <summary>
        /// Holds one sink helper per advised handler across all five events; it is null exactly
        /// when m_ConnectionPoint is null.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers = null;

        private UCOMIConnectionPoint m_ConnectionPoint = null;
    }

    /// <summary>
    /// Several names share a value, so converting a value back to its name cannot tell them apart;
    /// read a value by the call that produced it.
    /// </summary>
    public enum GRConstants
    {
        /// <summary>
        /// GR_OK, GR_BAD_QUALITY and GR_NOT_MATCH are all 0, and GR_MEDIUM_QUALITY and GR_MATCH are
        /// both 1.
        /// </summary>
        GR_OK = 0,
        GR_BAD_QUALITY = 0,
        GR_MEDIUM_QUALITY = 1,
        GR_HIGH_QUALITY = 2,
        GR_NOT_MATCH = 0,
        GR_MATCH = 1,
        GR_DEFAULT_USED = 3,
        /// <summary>
        /// Error codes are negative and grouped: -1 to -8, -107 to -114, and -201 to -209.
        /// </summary>
        GR_ERROR_INITIALIZE_FAIL = -1,
        GR_ERROR_NOT_INITIALIZED = -2,
        GR_ERROR_FAIL_LICENSE_READ = -3,
        GR_ERROR_NO_VALID_LICENSE = -4,
        GR_ERROR_NULL_ARGUMENT = -5,
        GR_ERROR_FAIL = -6,
        GR_ERROR_ALLOC = -7,
        GR_ERROR_PARAMETERS = -8,
        GR_ERROR_WRONG_USE = -107,
        GR_ERROR_EXTRACT = -108,
        GR_ERROR_SIZE_OFF_RANGE = -109,
        GR_ERROR_RES_OFF_RANGE = -110,
        GR_ERROR_CONTEXT_NOT_CREATED = -111,
        GR_ERROR_INVALID_CONTEXT = -112,
        GR_ERROR_ERROR = -113,
        GR_ERROR_NOT_ENOUGH_SPACE = -114,
        GR_ERROR_CONNECT_SENSOR = -201,
        GR_ERROR_CAPTURING = -202,
        GR_ERROR_CANCEL_CAPTURING = -203,
        GR_ERROR_INVALID_ID_SENSOR = -204,
        GR_ERROR_SENSOR_NOT_CAPTURING = -205,
        GR_ERROR_INVALID_EXT = -206,
        GR_ERROR_INVALID_FILENAME = -207,
        GR_ERROR_INVALID_FILETYPE = -208,
        GR_ERROR_SENSOR = -209,
        /// <summary>
        /// Both defaults lie inside the ranges below: 500 between 125 and 1000 for resolution, and
        /// 640 between 50 and 1280 for dimensions.
        /// </summary>
        GR_DEFAULT_RES = 500,
        GR_DEFAULT_DIM = 640,
        GR_MAX_SIZE_TEMPLATE = 10000,
        GR_MAX_IMAGE_WIDTH = 1280,
        GR_MAX_IMAGE_HEIGHT = 1280,
        GR_MAX_RESOLUTION = 1000,
        GR_MIN_IMAGE_WIDTH = 50,
        GR_MIN_IMAGE_HEIGHT = 50,
        GR_MIN_RESOLUTION = 125,
        GR_IMAGE_NO_COLOR = 536870911,
        /// <summary>
        /// The four presets below, 25, 45, 60 and 80, all fall within this 10 to 200 threshold
        /// range.
        /// </summary>
        GR_MAX_THRESHOLD = 200,
        GR_MIN_THRESHOLD = 10,
        GR_VERYLOW_FRR = 25,
        GR_LOW_FRR = 45,
        GR_LOW_FAR = 60,
        GR_VERYLOW_FAR = 80,
        /// <summary>
        /// Bounds for the rotation tolerance arguments of SetVerifyParameters and
        /// SetIdentifyParameters.
        /// </summary>
        GR_ROT_MIN = 0,
        GR_ROT_MAX = 180,
        /// <summary>
        /// Values for the imageFormat argument of CapSaveRawImageToFile.
        /// </summary>
        GRCAP_IMAGE_FORMAT_BMP = 501,
        GRCAP_IMAGE_FORMAT_TIFF = 502,
        GRCAP_IMAGE_FORMAT_RAW = 503,
        /// <summary>
        /// Context IDs: 0 is the default context, while -1 is a separate value for no context.
        /// </summary>
        GR_DEFAULT_CONTEXT = 0,
        GR_NO_CONTEXT = -1,
        GRFINGER_FULL = 1,
        GRFINGER_LIGHT = 2,
        GRFINGER_FREE = 3,
    }

    /// <summary>
    /// ComImport makes the runtime create the COM class with this GUID; the extern methods have no
    /// managed body and are dispatched to the control.
    /// </summary>
    [ComImport()]
    [TypeLibTypeAttribute(((System.Int16)(2)))]
    [GuidAttribute("71944DD6-B5D2-4558-AD02-0435CB2B39DF")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [ComSourceInterfacesAttribute("GrFingerXLib._IGrFingerXCtrlEvents\0\0")]
    public class GrFingerXCtrlClass : IGrFingerXCtrl, GrFingerXCtrl, _IGrFingerXCtrlEvents_Event {
        /// <summary>
        /// Each DispId names the member to the control's dispatch interface and must match it; the
        /// number, not the method name, selects the call.
        /// </summary>
        [DispId(1)]
        public virtual extern int Initialize();
        [DispId(2)]
        public virtual extern int Finalize();
        /// <summary>
        /// contextId is in/out, so the new context's ID is written back into the caller's variable.
        /// </summary>
        [DispId(3)]
        public virtual extern int CreateContext(
            [In, Out]  ref int contextId);

        [DispId(4)]
        public virtual extern int DestroyContext(
            [In]  int contextId);

        /// <summary>
        /// Both templates are passed as SAFEARRAY references; the score is written into
        /// verifyScore, and context selects the settings from SetVerifyParameters.
        /// </summary>
        [DispId(5)]
        public virtual extern int Verify(
            [In]  ref Array queryTemplate, 
            [In]  ref Array referenceTemplate, 
            [In, Out]  ref int verifyScore, 
            [In]  int context);

        /// <summary>
        /// Takes only the query template; Identify below takes only a reference template and a
        /// context.
        /// </summary>
        [DispId(6)]
        public virtual extern int IdentifyPrepare(
            [In]  ref Array templateQuery, 
            [In]  int context);

        /// <summary>
        /// The score is written into identifyScore for the given context.
        /// </summary>
        [DispId(7)]
        public virtual extern int Identify(
            [In]  ref Array templateReference, 
            [In, Out]  ref int identifyScore, 
            [In]  int context);

        /// <summary>
        /// The threshold and rotation arguments have their bounds in GR_MIN_THRESHOLD to
        /// GR_MAX_THRESHOLD and GR_ROT_MIN to GR_ROT_MAX.
        /// </summary>
        [DispId(8)]
        public virtual extern int SetIdentifyParameters(
            [In]  int identifyThreshold, 
            [In]  int identifyRotationTolerance, 
            [In]  int context);

        [DispId(9)]
        public virtual extern int SetVerifyParameters(
            [In]  int verifyThreshold, 
            [In]  int verifyRotationTolerance, 
            [In]  int context);

        /// <summary>
        /// Reads back into the two by-ref variables the values SetIdentifyParameters stores for the
        /// given context.
        /// </summary>
        [DispId(11)]
        public virtual extern int GetIdentifyParameters(
            [In, Out]  ref int identifyThreshold, 
            [In, Out]  ref int identifyRotationTolerance, 
            [In]  int context);

        [DispId(12)]
        public virtual extern int GetVerifyParameters(
            [In, Out]  ref int verifyThreshold, 
            [In, Out]  ref int verifyRotationTolerance, 
            [In]  int context);

        [DispId(13)]
        public virtual extern int CapInitialize();
        [DispId(14)]
        public virtual extern int CapFinalize();
        /// <summary>
        /// idSensor travels as a BSTR, the same kind of string the events carry.
        /// </summary>
        [DispId(15)]
        public virtual extern int CapStartCapture(
            [In, MarshalAs(UnmanagedType.BStr)]  string idSensor);

        [DispId(16)]
        public virtual extern int CapStopCapture(
            [In, MarshalAs(UnmanagedType.BStr)]  string idSensor);

        /// <summary>
        /// UnmanagedType.Struct marshals the Object as a VARIANT, which is how the image from
        /// ImageAcquired is passed back in.
        /// </summary>
        [DispId(18)]
        public virtual extern int CapSaveRawImageToFile(
            [In, MarshalAs(UnmanagedType.Struct)]  ref Object rawImage, 
            [In]  int width, 
            [In]  int height,
            [In, MarshalAs(UnmanagedType.BStr)]  string fileName,
            [In]  int imageFormat);

        [DispId(19)]
        public virtual extern int CapLoadImageFromFile(
            [In, MarshalAs(UnmanagedType.BStr)]  string fileName,
            [In]  int res);

        /// <summary>
        /// The device context travels as a 32-bit int, and the resulting picture is written into
        /// the by-ref IPictureDisp.
        /// </summary>
        [DispId(20)]
        public virtual extern int CapRawImageToHandle(
            [In, MarshalAs(UnmanagedType.Struct)]  ref Object rawImage, 
            [In]  int width, 
            [In]  int height, 
            [In]  int hdc, 
            [In, Out, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IPictureDisp")]  ref stdole.IPictureDisp handler);

        /// <summary>
        /// tpt and tptSize are both in/out: the caller passes the buffer and its size, and the
        /// control writes the template and its size back.
        /// </summary>
        [DispId(21)]
        public virtual extern int Extract(
            [In, MarshalAs(UnmanagedType.Struct)]  ref Object rawImage, 
            [In]  int width, 
            [In]  int height, 
            [In]  int res, 
            [In, Out]  ref Array tpt, 
            [In, Out]  ref int tptSize, 
            [In]  int context);

        /// <summary>
        /// Draws the image with the query template's features through the given device context,
        /// returning the picture in handler.
        /// </summary>
        [DispId(22)]
        public virtual extern int BiometricDisplay(
            [In]  ref Array tptQuery, 
            [In, MarshalAs(UnmanagedType.Struct)]  ref Object rawImage, 
            [In]  int width, 
            [In]  int height, 
            [In]  int res, 
            [In]  int hdc, 
            [In, Out, MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IPictureDisp")]  ref stdole.IPictureDisp handler, 
            [In]  int matchContext);

        /// <summary>
        /// Six colors in plain and matched pairs for minutiae, segments and inclinations.
        /// </summary>
        [DispId(23)]
        public virtual extern int SetBiometricDisplayColors(
            [In]  int minutiaeColor, 
            [In]  int minutiaeMatchedColor, 
            [In]  int segmentColor, 
            [In]  int segmentMatchedColor, 
            [In]  int inclinationColor, 
            [In]  int inclinationMatchedColor);

        /// <summary>
        /// Writes the major and minor release numbers into the two by-ref bytes.
        /// </summary>
        [DispId(24)]
        public virtual extern int GetGrFingerVersion(
            [In, Out]  ref Byte majorRelease, 
            [In, Out]  ref Byte minorRelease);
    }
}
