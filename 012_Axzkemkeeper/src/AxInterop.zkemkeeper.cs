/*
 * Wraps a COM object in a Windows Forms AxHost control so that callers get typed properties,
 * methods and events. The constructor creates the object directly and stores it in ocx, and
 * AttachInterfaces may later replace it with the hosted control's object. Every public property
 * accessor and method first checks ocx for null and, if it is null, throws
 * InvalidActiveXStateException naming the member and the kind of access. Otherwise it forwards its
 * arguments unchanged and returns the control's result as is. Events run the other way: CreateSink
 * connects an AxCZKEMEventMulticaster to the object's _IZKEMEvents connection point, and the
 * internal RaiseOnOn methods invoke the delegate chains that the event accessors build.
 */
namespace Axzkemkeeper {
    
    
    /// <summary>
    /// This class provides a managed wrapper around the ActiveX control.
    /// </summary>
    [System.ComponentModel.DefaultEvent("OnAttTransaction")]
    [System.Windows.Forms.AxHost.ClsidAttribute("{00853a19-bd51-419b-9269-2dabe57eb61f}")]
    [System.ComponentModel.DesignTimeVisible(true)]
    public class AxCZKEM : System.Windows.Forms.AxHost {
        
        /// <summary>
        /// The IZKEM interface that every public property and method forwards to. The constructor
        /// fills it with a directly created CZKEM, and AttachInterfaces may overwrite it. While it
        /// is null, each public property and method throws InvalidActiveXStateException instead of
        /// calling through.
        /// </summary>
        private zkemkeeper.IZKEM ocx;
        
        /// <summary>
        /// Sink object that CreateSink builds with this control as its constructor argument and
        /// hands to the connection point. Because it is held in a field, it stays reachable as long
        /// as this control is.
        /// </summary>
        private AxCZKEMEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Handle to the connection made in CreateSink, released by DetachSink. It stays null when
        /// CreateSink's try block fails before the assignment. In that case DetachSink's call on it
        /// throws a NullReferenceException, which DetachSink's own catch absorbs.
        /// </summary>
        private System.Windows.Forms.AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// Delegate chain behind the OnAttTransaction event. It is null while nobody is subscribed,
        /// and RaiseOnOnAttTransaction tests exactly that before invoking it.
        /// </summary>
        private _IZKEMEvents_OnAttTransactionEventHandler _IZKEMEvents_OnAttTransactionEvent;

        /// <summary>
        /// Chain behind OnKeyPress. Only the event's add and remove accessors write it, and only
        /// RaiseOnOnKeyPress reads it.
        /// </summary>
        private _IZKEMEvents_OnKeyPressEventHandler _IZKEMEvents_OnKeyPressEvent;

        /// <summary>
        /// Chain behind OnEnrollFinger. It is a separate field from the chain behind
        /// OnEnrollFingerEx, so a handler subscribed to one event is not called for the other.
        /// </summary>
        private _IZKEMEvents_OnEnrollFingerEventHandler _IZKEMEvents_OnEnrollFingerEvent;

        /// <summary>
        /// Chain behind OnNewUser. It is null until the first handler is added and returns to null
        /// when the last one is removed.
        /// </summary>
        private _IZKEMEvents_OnNewUserEventHandler _IZKEMEvents_OnNewUserEvent;

        /// <summary>
        /// Chain behind OnEMData, invoked through RaiseOnOnEMData with an
        /// _IZKEMEvents_OnEMDataEvent argument object.
        /// </summary>
        private _IZKEMEvents_OnEMDataEventHandler _IZKEMEvents_OnEMDataEvent;

        /// <summary>
        /// Chain behind OnConnected. It uses plain System.EventHandler, so its raise method passes
        /// a System.EventArgs rather than an event-specific argument class.
        /// </summary>
        private System.EventHandler _IZKEMEvents_OnConnectedEvent;

        /// <summary>
        /// Chain behind OnDisConnected. It has the same System.EventHandler type as OnConnected but
        /// is a separate field, so handlers attach to each event independently.
        /// </summary>
        private System.EventHandler _IZKEMEvents_OnDisConnectedEvent;

        /// <summary>
        /// Chain behind OnFinger, the third chain of plain System.EventHandler type. It carries no
        /// event-specific argument object.
        /// </summary>
        private System.EventHandler _IZKEMEvents_OnFingerEvent;

        /// <summary>
        /// Chain behind OnVerify, read by RaiseOnOnVerify.
        /// </summary>
        private _IZKEMEvents_OnVerifyEventHandler _IZKEMEvents_OnVerifyEvent;

        /// <summary>
        /// Chain behind OnFingerFeature, read by RaiseOnOnFingerFeature.
        /// </summary>
        private _IZKEMEvents_OnFingerFeatureEventHandler _IZKEMEvents_OnFingerFeatureEvent;

        /// <summary>
        /// Chain behind OnHIDNum, read by RaiseOnOnHIDNum.
        /// </summary>
        private _IZKEMEvents_OnHIDNumEventHandler _IZKEMEvents_OnHIDNumEvent;

        /// <summary>
        /// Chain behind OnDoor, read by RaiseOnOnDoor.
        /// </summary>
        private _IZKEMEvents_OnDoorEventHandler _IZKEMEvents_OnDoorEvent;

        /// <summary>
        /// Chain behind OnAlarm, read by RaiseOnOnAlarm.
        /// </summary>
        private _IZKEMEvents_OnAlarmEventHandler _IZKEMEvents_OnAlarmEvent;

        /// <summary>
        /// Chain behind OnWriteCard, read by RaiseOnOnWriteCard.
        /// </summary>
        private _IZKEMEvents_OnWriteCardEventHandler _IZKEMEvents_OnWriteCardEvent;

        /// <summary>
        /// Chain behind OnEmptyCard, read by RaiseOnOnEmptyCard.
        /// </summary>
        private _IZKEMEvents_OnEmptyCardEventHandler _IZKEMEvents_OnEmptyCardEvent;

        /// <summary>
        /// Chain behind OnDeleteTemplate, read by RaiseOnOnDeleteTemplate.
        /// </summary>
        private _IZKEMEvents_OnDeleteTemplateEventHandler _IZKEMEvents_OnDeleteTemplateEvent;

        /// <summary>
        /// Chain behind OnAttTransactionEx. It is distinct from the OnAttTransaction chain, so
        /// subscribers choose one event or both explicitly.
        /// </summary>
        private _IZKEMEvents_OnAttTransactionExEventHandler _IZKEMEvents_OnAttTransactionExEvent;

        /// <summary>
        /// Chain behind OnEnrollFingerEx, the last of the eighteen event fields. Each event has
        /// exactly one such field, and each field has exactly one raise method.
        /// </summary>
        private _IZKEMEvents_OnEnrollFingerExEventHandler _IZKEMEvents_OnEnrollFingerExEvent;
        
        /// <summary>
        /// Hands the class id to AxHost, which keeps it for creating the hosted control. The same
        /// id also appears in ClsidAttribute on the class. Because the body assigns ocx at once,
        /// the null test in every member passes from construction onward, unless AttachInterfaces
        /// later stores null.
        /// </summary>
        public AxCZKEM() : 
                base("00853a19-bd51-419b-9269-2dabe57eb61f") {
            // Mono hosts no ActiveX control, so AttachInterfaces never runs: the interface comes from the class directly.
            this.ocx = new zkemkeeper.CZKEM();
        }

        /// <summary>
        ///A property ReadMark.
        ///This is a designer Wrapper.
        ///</summary>
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispId(1)]
        public virtual bool ReadMark {
            // The getter and setter each run their own null test, so either can fail on its own if
            // AttachInterfaces has left ocx null.
            get {
                if ((this.ocx == null)) {
                    // The exception carries the property name and PropertyGet, while the setter
                    // below uses PropertySet, so a caller can tell which half of the property
                    // failed. The name is a string literal and does not follow a rename of the
                    // property.
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadMark", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // No value is cached on this side, so every read is a fresh call into the control.
                return this.ocx.ReadMark;
            }
            // No validation or conversion happens here. Whatever bool the caller assigns is passed
            // straight through.
            set {
                if ((this.ocx == null)) {
                    // The PropertySet kind marks this as a failed write, as opposed to the failed
                    // read reported by the getter.
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadMark", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                // This is a COM property put. No catch surrounds it, so an exception raised by the
                // control propagates to the caller unchanged.
                this.ocx.ReadMark = value;
            }
        }
        
        /// <summary>
        ///A property CommPort.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int CommPort {
            // Follows the same pattern as ReadMark: each accessor tests ocx, then reads or writes
            // the COM property directly. The DispId attribute above records 2 as this property's
            // dispatch id.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CommPort", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The int is returned exactly as the control reports it. This wrapper enforces no
                // range.
                return this.ocx.CommPort;
            }
            // The setter accepts any int, including zero and negative values, and leaves any range
            // checking to the control.
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CommPort", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                // A failed write surfaces only as an exception from the control, because a
                // property setter has no return value to report failure.
                this.ocx.CommPort = value;
            }
        }
        
        /// <summary>
        ///A property ConvertBIG5.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(64)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int ConvertBIG5 {
            // DispId 64 records the control's dispatch id for this int property. The dispatch ids
            // are not consecutive across the properties, so each one must stay paired with its own
            // member.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ConvertBIG5", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // This is a plain passthrough read with no caching.
                return this.ocx.ConvertBIG5;
            }
            // The setter forwards the assigned int without any check.
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ConvertBIG5", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ConvertBIG5 = value;
            }
        }
        
        /// <summary>
        ///A property BASE64.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(76)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int BASE64 {
            // Like every property here, this one is hidden from designer serialization. The
            // designer therefore writes no value for it into form initialisation code, and the
            // control's own value stands until code assigns one.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BASE64", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The int comes back unchanged from the control.
                return this.ocx.BASE64;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BASE64", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The value is passed through unchanged. There is no change notification on this
                // side, so nothing here reacts to the new value.
                this.ocx.BASE64 = value;
            }
        }
        
        /// <summary>
        ///A property PIN2.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(78)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual uint PIN2 {
            // This property is typed uint rather than int. A negative int therefore needs an
            // explicit cast before it can be assigned, and values above int.MaxValue can be
            // represented.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PIN2", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The uint is returned exactly as the COM property yields it.
                return this.ocx.PIN2;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PIN2", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The assigned uint is forwarded without any range test.
                this.ocx.PIN2 = value;
            }
        }
        
        /// <summary>
        ///A property AccGroup.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(79)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int AccGroup {
            // Another int passthrough property, with a null test in each accessor.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AccGroup", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The value is read fresh from the control on every access.
                return this.ocx.AccGroup;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AccGroup", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The caller's int reaches the control unchanged.
                this.ocx.AccGroup = value;
            }
        }
        
        /// <summary>
        ///A property PINWidth.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(102)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int PINWidth {
            // PINWidth has only a getter, so any assignment to it fails at compile time. Its value
            // comes only from the control.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PINWidth", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // This is a read-only passthrough.
                return this.ocx.PINWidth;
            }
        }
        
        /// <summary>
        ///A property MachineNumber.
        ///This is a designer Wrapper.
        ///</summary>
        [System.Runtime.InteropServices.DispId(123)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual int MachineNumber {
            // Setting this property only stores a number on the control. Every method below still
            // takes its own dwMachineNumber or machineNumber argument on each call, and the
            // wrapper never fills that argument from this property.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("MachineNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The number is read back from the control and not from any copy kept here.
                return this.ocx.MachineNumber;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("MachineNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                // The assignment goes straight to the COM property. The wrapper keeps no copy, so
                // the getter always asks the control again.
                this.ocx.MachineNumber = value;
            }
        }
        
        /// <summary>
        ///A property SSRPin.
        ///This is a designer Wrapper.
        ///</summary>
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispId(191)]
        public virtual int SSRPin {
            // SSRPin is read-only like PINWidth, because no setter is declared.
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSRPin", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // The int is returned as the control reports it.
                return this.ocx.SSRPin;
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnAttTransaction ( [in]LONG EnrollNumber,  [in]LONG IsInValid,  [in]LONG AttState,  [in]LONG VerifyMethod,  [in]LONG Year,  [in]LONG Month,  [in]LONG Day,  [in]LONG Hour,  [in]LONG Minute,  [in]LONG Second,  [in]LONG WorkCode ).
        ///</summary>
        public event _IZKEMEvents_OnAttTransactionEventHandler OnAttTransaction {
            // Synchronized on an instance accessor locks this control object. As a result, add and
            // remove on every event of this class run one at a time against each other, and
            // against any other code that locks the same instance.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // Delegate.Combine with a null field returns the new handler alone, so the first
                // subscription creates the chain. For example, adding A then B yields A,B, invoked
                // in that order. Adding A again gives A,B,A, and A then runs twice per event.
                this._IZKEMEvents_OnAttTransactionEvent = ((_IZKEMEvents_OnAttTransactionEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnAttTransactionEvent, value)));
            }
            // The remove accessor takes the same lock as add, so a concurrent add and remove
            // cannot overwrite each other's result.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Delegate.Remove takes out the last occurrence of the handler, so removing A from
                // A,B,A leaves A,B. Removing a handler that is not present returns the chain
                // unchanged. Removing the only handler yields null, which makes the raise method
                // skip invocation.
                this._IZKEMEvents_OnAttTransactionEvent = ((_IZKEMEvents_OnAttTransactionEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnAttTransactionEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnKeyPress ( [in]LONG nChar).
        ///</summary>
        public event _IZKEMEvents_OnKeyPressEventHandler OnKeyPress {
            // Uses the same locking as OnAttTransaction's accessors. The lock object is this
            // control itself, not a separate object per event.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // A null handler passed to add leaves the chain unchanged, because
                // Delegate.Combine returns the other operand when one is null.
                this._IZKEMEvents_OnKeyPressEvent = ((_IZKEMEvents_OnKeyPressEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnKeyPressEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Removing null likewise leaves the chain unchanged, because Delegate.Remove
                // returns the source when the value to remove is null.
                this._IZKEMEvents_OnKeyPressEvent = ((_IZKEMEvents_OnKeyPressEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnKeyPressEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnEnrollFinger ( [in]LONG EnrollNumber,  [in]LONG FingerIndex,  [in]LONG ActionResult,  [in]LONG TemplateLength).
        ///</summary>
        public event _IZKEMEvents_OnEnrollFingerEventHandler OnEnrollFinger {
            // The lock covers only the read, combine and write of this field. The matching raise
            // method reads the field without taking the lock.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The cast back to the handler type is needed because Delegate.Combine returns the
                // base Delegate type. Both operands have the same delegate type, so the cast
                // succeeds.
                this._IZKEMEvents_OnEnrollFingerEvent = ((_IZKEMEvents_OnEnrollFingerEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnEnrollFingerEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Delegate.Remove also returns Delegate, hence the same cast. A null result casts
                // to a null field without error.
                this._IZKEMEvents_OnEnrollFingerEvent = ((_IZKEMEvents_OnEnrollFingerEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnEnrollFingerEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnNewUser ( [in]LONG EnrollNumber).
        ///</summary>
        public event _IZKEMEvents_OnNewUserEventHandler OnNewUser {
            // Handlers added here are invoked only through RaiseOnOnNewUser. Subscribing touches
            // only the field and does not contact the control.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The COM connection made in CreateSink does not depend on whether any handler is
                // attached.
                this._IZKEMEvents_OnNewUserEvent = ((_IZKEMEvents_OnNewUserEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnNewUserEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Unsubscribing all handlers returns the field to null, and the raise method then
                // does nothing.
                this._IZKEMEvents_OnNewUserEvent = ((_IZKEMEvents_OnNewUserEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnNewUserEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnEMData ( [in]LONG Type,  [in]LONG Action,  [in]LONG TemplateNo,  [in]LONG UserID,  [in]LONG RowIndex).
        ///</summary>
        public event _IZKEMEvents_OnEMDataEventHandler OnEMData {
            // The event accessors, unlike the properties, do not test ocx. Handlers can therefore
            // be attached before the control exists or after ocx has become null.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // This accessor neither returns a value nor throws anything of its own.
                this._IZKEMEvents_OnEMDataEvent = ((_IZKEMEvents_OnEMDataEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnEMDataEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Removing a handler from an empty chain is harmless: Delegate.Remove on null
                // returns null.
                this._IZKEMEvents_OnEMDataEvent = ((_IZKEMEvents_OnEMDataEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnEMDataEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnConnected ().
        ///</summary>
        public event System.EventHandler OnConnected {
            // OnConnected uses plain System.EventHandler, so any method taking (object, EventArgs)
            // can subscribe, including handlers shared with ordinary Windows Forms events.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The combine happens under the instance lock, so a handler added from another
                // thread is not lost.
                this._IZKEMEvents_OnConnectedEvent = ((System.EventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnConnectedEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Removal uses the same delegate equality as Combine, so a handler must be removed
                // using the same target and method it was added with.
                this._IZKEMEvents_OnConnectedEvent = ((System.EventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnConnectedEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnDisConnected ().
        ///</summary>
        public event System.EventHandler OnDisConnected {
            // The accessors for OnDisConnected mirror those of OnConnected but update a separate
            // field.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // A handler subscribed here is kept apart from the OnConnected chain even when it
                // is the same method.
                this._IZKEMEvents_OnDisConnectedEvent = ((System.EventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnDisConnectedEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnDisConnectedEvent = ((System.EventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnDisConnectedEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnFinger ().
        ///</summary>
        public event System.EventHandler OnFinger {
            // OnFinger also uses System.EventHandler. Its raise method passes along whatever
            // EventArgs instance it receives.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The first subscription turns the null field into a single-handler chain.
                this._IZKEMEvents_OnFingerEvent = ((System.EventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnFingerEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnFingerEvent = ((System.EventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnFingerEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnVerify ( [in]LONG UserID).
        ///</summary>
        public event _IZKEMEvents_OnVerifyEventHandler OnVerify {
            // OnVerify has its own handler type, so only methods matching
            // _IZKEMEvents_OnVerifyEventHandler can subscribe.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The combined chain is invoked in subscription order whenever RaiseOnOnVerify
                // runs.
                this._IZKEMEvents_OnVerifyEvent = ((_IZKEMEvents_OnVerifyEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnVerifyEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnVerifyEvent = ((_IZKEMEvents_OnVerifyEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnVerifyEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnFingerFeature ( [in]LONG Score).
        ///</summary>
        public event _IZKEMEvents_OnFingerFeatureEventHandler OnFingerFeature {
            // Same accessor pattern as the events above, applied to the OnFingerFeature field.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // Duplicate subscriptions are kept, so the same handler added twice runs twice.
                this._IZKEMEvents_OnFingerFeatureEvent = ((_IZKEMEvents_OnFingerFeatureEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnFingerFeatureEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnFingerFeatureEvent = ((_IZKEMEvents_OnFingerFeatureEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnFingerFeatureEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnHIDNum ( [in]LONG CardNumber).
        ///</summary>
        public event _IZKEMEvents_OnHIDNumEventHandler OnHIDNum {
            // The accessors for OnHIDNum follow the shared combine-under-lock pattern.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The field stays null until this accessor first runs with a non-null handler.
                this._IZKEMEvents_OnHIDNumEvent = ((_IZKEMEvents_OnHIDNumEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnHIDNumEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnHIDNumEvent = ((_IZKEMEvents_OnHIDNumEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnHIDNumEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnDoor ( [in]LONG DoorStatus).
        ///</summary>
        public event _IZKEMEvents_OnDoorEventHandler OnDoor {
            // OnDoor's accessors lock the same instance as every other event's accessors.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // A handler added here runs for each RaiseOnOnDoor call until it is removed.
                this._IZKEMEvents_OnDoorEvent = ((_IZKEMEvents_OnDoorEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnDoorEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnDoorEvent = ((_IZKEMEvents_OnDoorEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnDoorEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnAlarm ( [in]LONG AlarmType,  [in]LONG EnrollNumber,  [in]LONG Verified).
        ///</summary>
        public event _IZKEMEvents_OnAlarmEventHandler OnAlarm {
            // OnAlarm has its own delegate type and field, and the usual synchronized accessors.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // Handlers accumulate in the order they are added, and the chain is invoked in
                // that order.
                this._IZKEMEvents_OnAlarmEvent = ((_IZKEMEvents_OnAlarmEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnAlarmEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnAlarmEvent = ((_IZKEMEvents_OnAlarmEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnAlarmEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnWriteCard ( [in]LONG EnrollNumber,  [in]LONG ActionResult,  [in]LONG TemplateLength).
        ///</summary>
        public event _IZKEMEvents_OnWriteCardEventHandler OnWriteCard {
            // The accessors for OnWriteCard follow the same pattern.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The combine result replaces the field wholesale; the existing delegate is never
                // modified in place.
                this._IZKEMEvents_OnWriteCardEvent = ((_IZKEMEvents_OnWriteCardEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnWriteCardEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnWriteCardEvent = ((_IZKEMEvents_OnWriteCardEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnWriteCardEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnEmptyCard ( [in]LONG ActionResult).
        ///</summary>
        public event _IZKEMEvents_OnEmptyCardEventHandler OnEmptyCard {
            // OnEmptyCard's add and remove work like those of every other event here.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The new chain is written back to the field under the instance lock.
                this._IZKEMEvents_OnEmptyCardEvent = ((_IZKEMEvents_OnEmptyCardEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnEmptyCardEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnEmptyCardEvent = ((_IZKEMEvents_OnEmptyCardEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnEmptyCardEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnDeleteTemplate ( [in]LONG EnrollNumber,  [in]LONG ActionResult).
        ///</summary>
        public event _IZKEMEvents_OnDeleteTemplateEventHandler OnDeleteTemplate {
            // OnDeleteTemplate's accessors follow the shared pattern.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // Adding a handler here has no effect on any other event's chain.
                this._IZKEMEvents_OnDeleteTemplateEvent = ((_IZKEMEvents_OnDeleteTemplateEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnDeleteTemplateEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnDeleteTemplateEvent = ((_IZKEMEvents_OnDeleteTemplateEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnDeleteTemplateEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnAttTransactionEx ( [in]LONG EnrollNumber,  [in]LONG IsInValid,  [in]LONG AttState,  [in]LONG VerifyMethod,  [in]LONG Year,  [in]LONG Month,  [in]LONG Day,  [in]LONG Hour,  [in]LONG Minute,  [in]LONG Second,  [in]LONG WorkCode).
        ///</summary>
        public event _IZKEMEvents_OnAttTransactionExEventHandler OnAttTransactionEx {
            // OnAttTransactionEx has the same documented parameter list as OnAttTransaction, but
            // its own handler type and field, so subscribers pick one event or both explicitly.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // A handler of the OnAttTransaction type cannot be added here, because the
                // delegate types differ.
                this._IZKEMEvents_OnAttTransactionExEvent = ((_IZKEMEvents_OnAttTransactionExEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnAttTransactionExEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this._IZKEMEvents_OnAttTransactionExEvent = ((_IZKEMEvents_OnAttTransactionExEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnAttTransactionExEvent, value)));
            }
        }
        
        /// <summary>
        ///An event pass to all listeners OnEnrollFingerEx ( [in]LONG EnrollNumber,  [in]LONG FingerIndex,  [in]LONG ActionResult,  [in]LONG TemplateLength).
        ///</summary>
        public event _IZKEMEvents_OnEnrollFingerExEventHandler OnEnrollFingerEx {
            // OnEnrollFingerEx likewise has the same documented parameters as OnEnrollFinger, with
            // a separate chain.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                // The handler joins only this chain and is not called for OnEnrollFinger.
                this._IZKEMEvents_OnEnrollFingerExEvent = ((_IZKEMEvents_OnEnrollFingerExEventHandler)(System.Delegate.Combine(this._IZKEMEvents_OnEnrollFingerExEvent, value)));
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // This is the last event accessor. The same lock and the same Remove semantics
                // apply as for all the others.
                this._IZKEMEvents_OnEnrollFingerExEvent = ((_IZKEMEvents_OnEnrollFingerExEventHandler)(System.Delegate.Remove(this._IZKEMEvents_OnEnrollFingerExEvent, value)));
            }
        }

        /// <summary>
        ///Method GetTicketing_Spa ( [in]LONG dwMachineNumber, [in]DWORD userNo, [in,out]DWORD* mode, [in,out]DWORD* times, [in,out]CSTRING* startDate, [in,out]CSTRING* finishDate, [in,out]LONG* minutes).
        ///</summary>
        public virtual bool GetTicketing_Spa(int dwMachineNumber, uint userNo, ref uint mode, ref uint times, ref string startDate, ref string finishDate, ref int minutes) {
            // Every method below starts with this test. When ocx is null, it throws
            // InvalidActiveXStateException carrying the method name and MethodInvoke before any
            // argument is looked at.
            if ((this.ocx == null)) {
                // The method name in the exception is a literal, so renaming the method without
                // updating it leaves the old name in error reports.
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetTicketing_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // mode, times, startDate, finishDate and minutes are ref, so the caller must
            // initialise them and gets back whatever the control writes into them. userNo is a
            // uint passed by value.
            bool retVal = this.ocx.GetTicketing_Spa(dwMachineNumber, userNo, ref mode, ref times, ref startDate, ref finishDate, ref minutes);
            // The bool comes straight from the control. The wrapper adds no error translation:
            // false is returned as is, and exceptions from the control propagate uncaught.
            return retVal;
        }
        
        /// <summary>
        ///Method DelTicketing_Spa ( [in]LONG dwMachineNumber, [in]DWORD userNo).
        ///</summary>
        public virtual bool DelTicketing_Spa(int dwMachineNumber, uint userNo) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DelTicketing_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Both arguments go in by value, and only the bool comes back.
            bool retVal = this.ocx.DelTicketing_Spa(dwMachineNumber, userNo);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadAllEticket_Spa ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadAllEticket_Spa(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAllEticket_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Only the machine number goes in, and nothing comes back but the bool.
            bool retVal = this.ocx.ReadAllEticket_Spa(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadOneEticket_Spa ( [in]LONG dwMachineNumber, [in,out]DWORD* userNo, [in,out]DWORD* mode, [in,out]DWORD* times, [in,out]CSTRING* startDate, [in,out]CSTRING* finishDate, [in,out]LONG* minutes).
        ///</summary>
        public virtual bool ReadOneEticket_Spa(int dwMachineNumber, ref uint userNo, ref uint mode, ref uint times, ref string startDate, ref string finishDate, ref int minutes) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadOneEticket_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Unlike in GetTicketing_Spa, userNo is ref here as well, so the control can write a
            // value back into it. Every ref argument must be definitely assigned before the call.
            bool retVal = this.ocx.ReadOneEticket_Spa(dwMachineNumber, ref userNo, ref mode, ref times, ref startDate, ref finishDate, ref minutes);
            return retVal;
        }
        
        /// <summary>
        ///Method GetNightFlag_Spa ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]LONG* nightFlag).
        ///</summary>
        public virtual bool GetNightFlag_Spa(int dwMachineNumber, int dwEnrollNumber, ref int nightFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetNightFlag_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // nightFlag is ref: the caller's value goes in, and the control's value comes back in
            // the same variable.
            bool retVal = this.ocx.GetNightFlag_Spa(dwMachineNumber, dwEnrollNumber, ref nightFlag);
            return retVal;
        }
        
        /// <summary>
        ///Method SetNightFlag_Spa ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG nightFlag).
        ///</summary>
        public virtual bool SetNightFlag_Spa(int dwMachineNumber, int dwEnrollNumber, int nightFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetNightFlag_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The setter counterpart takes nightFlag by value, so nothing is written back to the
            // caller.
            bool retVal = this.ocx.SetNightFlag_Spa(dwMachineNumber, dwEnrollNumber, nightFlag);
            return retVal;
        }
        
        /// <summary>
        ///Method DeletePublicHoliday_Spa ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool DeletePublicHoliday_Spa(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeletePublicHoliday_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a single-argument passthrough.
            bool retVal = this.ocx.DeletePublicHoliday_Spa(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_ReadPhoto_Spa ( [in]LONG dwMachineNumber, [in]CSTRING savePath, [in]CSTRING photoName).
        ///</summary>
        public virtual bool SSR_ReadPhoto_Spa(int dwMachineNumber, string savePath, string photoName) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_ReadPhoto_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Both strings are passed as given. This wrapper checks no path or name, so whatever
            // the caller supplies reaches the control.
            bool retVal = this.ocx.SSR_ReadPhoto_Spa(dwMachineNumber, savePath, photoName);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SendPhoto_Spa ( [in]LONG dwMachineNumber, [in]CSTRING photoName).
        ///</summary>
        public virtual bool SSR_SendPhoto_Spa(int dwMachineNumber, string photoName) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SendPhoto_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // photoName is forwarded without checks. Any failure shows only in the returned bool
            // or as an exception.
            bool retVal = this.ocx.SSR_SendPhoto_Spa(dwMachineNumber, photoName);
            return retVal;
        }
        
        /// <summary>
        ///Method UpdateLngItem_Spa ( [in]LONG dwMachineNumber, [in]CSTRING itemNumber, [in]CSTRING itemValue, [in]CSTRING lngAscii).
        ///</summary>
        public virtual bool UpdateLngItem_Spa(int dwMachineNumber, string itemNumber, string itemValue, string lngAscii) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UpdateLngItem_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The three strings go through untouched. This wrapper does no encoding conversion of
            // its own and leaves string marshalling to COM interop.
            bool retVal = this.ocx.UpdateLngItem_Spa(dwMachineNumber, itemNumber, itemValue, lngAscii);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetShortkey_Spa ( [in]LONG shortKeyID, [in]LONG shortKeyFun, [in]LONG stateCode, [in]CSTRING stateName).
        ///</summary>
        public virtual bool SSR_SetShortkey_Spa(int shortKeyID, int shortKeyFun, int stateCode, string stateName) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetShortkey_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Unlike most methods here, this one takes no machine number. All four arguments go in
            // by value.
            bool retVal = this.ocx.SSR_SetShortkey_Spa(shortKeyID, shortKeyFun, stateCode, stateName);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_EnableUser ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]bool bFlag).
        ///</summary>
        public virtual bool SSR_EnableUser(int dwMachineNumber, string dwEnrollNumber, bool bFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_EnableUser", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwEnrollNumber is a string here, while EnableUser further down takes it as an int,
            // so the two methods cannot be swapped without changing the argument.
            bool retVal = this.ocx.SSR_EnableUser(dwMachineNumber, dwEnrollNumber, bFlag);
            return retVal;
        }
        
        /// <summary>
        ///Method SendCMDMsg ( [in]LONG dwMachineNumber, [in]LONG param1, [in]LONG param2).
        ///</summary>
        public virtual bool SendCMDMsg(int dwMachineNumber, int param1, int param2) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SendCMDMsg", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // param1 and param2 are plain ints forwarded in order. The wrapper attaches no meaning
            // to them.
            bool retVal = this.ocx.SendCMDMsg(dwMachineNumber, param1, param2);
            return retVal;
        }
        
        /// <summary>
        ///Method SendFile ( [in]LONG dwMachineNumber, [in]CSTRING fileName).
        ///</summary>
        public virtual bool SendFile(int dwMachineNumber, string fileName) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SendFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // fileName is forwarded unchecked. Nothing on this side tests whether the file exists.
            bool retVal = this.ocx.SendFile(dwMachineNumber, fileName);
            return retVal;
        }
        
        /// <summary>
        ///Method SetLanguageByID ( [in]LONG dwMachineNumber, [in]LONG languageID, [in]CSTRING language).
        ///</summary>
        public virtual bool SetLanguageByID(int dwMachineNumber, int languageID, string language) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetLanguageByID", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // languageID goes in by value, next to the language string.
            bool retVal = this.ocx.SetLanguageByID(dwMachineNumber, languageID, language);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadFile ( [in]LONG dwMachineNumber, [in]CSTRING fileName, [in]CSTRING filePath).
        ///</summary>
        public virtual bool ReadFile(int dwMachineNumber, string fileName, string filePath) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // fileName and filePath are both strings, so swapping them still compiles. Keep the
            // order.
            bool retVal = this.ocx.ReadFile(dwMachineNumber, fileName, filePath);
            return retVal;
        }
        
        /// <summary>
        ///Method SetLastCount ( [in]LONG count).
        ///</summary>
        public virtual bool SetLastCount(int count) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetLastCount", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no machine number, and count goes in by value.
            bool retVal = this.ocx.SetLastCount(count);
            return retVal;
        }
        
        /// <summary>
        ///Method SetCustomizeAttState ( [in]LONG dwMachineNumber, [in]LONG stateID, [in]LONG newState).
        ///</summary>
        public virtual bool SetCustomizeAttState(int dwMachineNumber, int stateID, int newState) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetCustomizeAttState", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // stateID and newState are both ints, so the compiler cannot catch them passed in the
            // wrong order.
            bool retVal = this.ocx.SetCustomizeAttState(dwMachineNumber, stateID, newState);
            return retVal;
        }
        
        /// <summary>
        ///Method DelCustomizeAttState ( [in]LONG dwMachineNumber, [in]LONG stateID).
        ///</summary>
        public virtual bool DelCustomizeAttState(int dwMachineNumber, int stateID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DelCustomizeAttState", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Two value arguments are forwarded, and only the bool returns.
            bool retVal = this.ocx.DelCustomizeAttState(dwMachineNumber, stateID);
            return retVal;
        }
        
        /// <summary>
        ///Method EnableCustomizeAttState ( [in]LONG dwMachineNumber, [in]LONG stateID, [in]LONG enable).
        ///</summary>
        public virtual bool EnableCustomizeAttState(int dwMachineNumber, int stateID, int enable) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableCustomizeAttState", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // enable is an int rather than a bool, so any int value is passed through unchanged.
            bool retVal = this.ocx.EnableCustomizeAttState(dwMachineNumber, stateID, enable);
            return retVal;
        }
        
        /// <summary>
        ///Method SetCustomizeVoice ( [in]LONG dwMachineNumber, [in]LONG voiceID, [in]CSTRING fileName).
        ///</summary>
        public virtual bool SetCustomizeVoice(int dwMachineNumber, int voiceID, string fileName) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetCustomizeVoice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // voiceID goes in by value and fileName as given.
            bool retVal = this.ocx.SetCustomizeVoice(dwMachineNumber, voiceID, fileName);
            return retVal;
        }
        
        /// <summary>
        ///Method DelCustomizeVoice ( [in]LONG dwMachineNumber, [in]LONG voiceID).
        ///</summary>
        public virtual bool DelCustomizeVoice(int dwMachineNumber, int voiceID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DelCustomizeVoice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a plain passthrough of two ints.
            bool retVal = this.ocx.DelCustomizeVoice(dwMachineNumber, voiceID);
            return retVal;
        }
        
        /// <summary>
        ///Method EnableCustomizeVoice ( [in]LONG dwMachineNumber, [in]LONG voiceID, [in]LONG enable).
        ///</summary>
        public virtual bool EnableCustomizeVoice(int dwMachineNumber, int voiceID, int enable) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableCustomizeVoice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // As with EnableCustomizeAttState, enable is an int and is not limited to particular
            // values here.
            bool retVal = this.ocx.EnableCustomizeVoice(dwMachineNumber, voiceID, enable);
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserHoliday_Spa ( [in]LONG dwMachineNumber, [in]LONG userNo, [in]CSTRING startDate, [in]CSTRING finishDate).
        ///</summary>
        public virtual bool SetUserHoliday_Spa(int dwMachineNumber, int userNo, string startDate, string finishDate) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserHoliday_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The date strings are passed without any parsing or format check on this side.
            bool retVal = this.ocx.SetUserHoliday_Spa(dwMachineNumber, userNo, startDate, finishDate);
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserHoliday_Spa ( [in]LONG dwMachineNumber, [in]LONG userNo, [in,out]CSTRING* startDate, [in,out]CSTRING* finishDate).
        ///</summary>
        public virtual bool GetUserHoliday_Spa(int dwMachineNumber, int userNo, ref string startDate, ref string finishDate) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserHoliday_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // startDate and finishDate are ref strings, so the caller must definitely assign them
            // before the call and reads the results from the same variables afterwards.
            bool retVal = this.ocx.GetUserHoliday_Spa(dwMachineNumber, userNo, ref startDate, ref finishDate);
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteUserHoliday_Spa ( [in]LONG dwMachineNumber, [in]LONG userNo).
        ///</summary>
        public virtual bool DeleteUserHoliday_Spa(int dwMachineNumber, int userNo) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteUserHoliday_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Two ints go in, and only the bool comes back.
            bool retVal = this.ocx.DeleteUserHoliday_Spa(dwMachineNumber, userNo);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetWorkCode_Spa ( [in]LONG aWorkCode, [in,out]CSTRING* Name).
        ///</summary>
        public virtual bool SSR_GetWorkCode_Spa(int aWorkCode, out string name) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetWorkCode_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // name is out, so callers need not initialise it. It is assigned by the time the call
            // returns normally.
            bool retVal = this.ocx.SSR_GetWorkCode_Spa(aWorkCode, out name);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetWorkCode_Spa ( [in]LONG aWorkCode, [in]CSTRING Name).
        ///</summary>
        public virtual bool SSR_SetWorkCode_Spa(int aWorkCode, string name) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetWorkCode_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The work code and name both go in by value.
            bool retVal = this.ocx.SSR_SetWorkCode_Spa(aWorkCode, name);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_DeleteWorkCode_Spa ( [in]LONG aWorkCode).
        ///</summary>
        public virtual bool SSR_DeleteWorkCode_Spa(int aWorkCode) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_DeleteWorkCode_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a single-int passthrough.
            bool retVal = this.ocx.SSR_DeleteWorkCode_Spa(aWorkCode);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_ClearWorkCode_Spa ().
        ///</summary>
        public virtual bool SSR_ClearWorkCode_Spa() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_ClearWorkCode_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments at all, not even a machine number.
            bool retVal = this.ocx.SSR_ClearWorkCode_Spa();
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserHolidayEx_Spa ( [in]LONG dwMachineNumber, [in]LONG userNo, [in]CSTRING startDate, [in]CSTRING finishDate, [in]LONG holidayIndex).
        ///</summary>
        public virtual bool SetUserHolidayEx_Spa(int dwMachineNumber, int userNo, string startDate, string finishDate, int holidayIndex) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserHolidayEx_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // holidayIndex comes last, after the two date strings. All the int arguments are
            // positional and unchecked.
            bool retVal = this.ocx.SetUserHolidayEx_Spa(dwMachineNumber, userNo, startDate, finishDate, holidayIndex);
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteUserHolidayEx_Spa ( [in]LONG dwMachineNumber, [in]LONG userNo, [in]LONG holidayIndex).
        ///</summary>
        public virtual bool DeleteUserHolidayEx_Spa(int dwMachineNumber, int userNo, int holidayIndex) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteUserHolidayEx_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // userNo and holidayIndex are adjacent ints, so their order matters and is not
            // checked.
            bool retVal = this.ocx.DeleteUserHolidayEx_Spa(dwMachineNumber, userNo, holidayIndex);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadUserHoliday_Spa ( [in]LONG dwMachineNumber, [in]LONG userNo).
        ///</summary>
        public virtual bool ReadUserHoliday_Spa(int dwMachineNumber, int userNo) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadUserHoliday_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Nothing beyond the bool is returned to the caller.
            bool retVal = this.ocx.ReadUserHoliday_Spa(dwMachineNumber, userNo);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearUserHoliday_Spa ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearUserHoliday_Spa(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearUserHoliday_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ClearUserHoliday_Spa(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SetWorkCodeEx_Spa ( [in]LONG workCodeID, [in]LONG aWorkCode, [in]LONG flagValue, [in]CSTRING workDetail).
        ///</summary>
        public virtual bool SetWorkCodeEx_Spa(int workCodeID, int aWorkCode, int flagValue, string workDetail) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetWorkCodeEx_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // workCodeID and aWorkCode are adjacent ints, so their order matters and is not
            // checked.
            bool retVal = this.ocx.SetWorkCodeEx_Spa(workCodeID, aWorkCode, flagValue, workDetail);
            return retVal;
        }
        
        /// <summary>
        ///Method GetWorkCodeEx_Spa ( [in]LONG workCodeID, [in,out]LONG* aWorkCode, [in,out]LONG* flagValue, [in,out]CSTRING* workDetail).
        ///</summary>
        public virtual bool GetWorkCodeEx_Spa(int workCodeID, ref int aWorkCode, ref int flagValue, out string workDetail) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetWorkCodeEx_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The passing modes are mixed: aWorkCode and flagValue are ref and must be
            // initialised, while workDetail is out and need not be.
            bool retVal = this.ocx.GetWorkCodeEx_Spa(workCodeID, ref aWorkCode, ref flagValue, out workDetail);
            return retVal;
        }
        
        /// <summary>
        ///Method GetRelayPrivilege_Spa ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]LONG* enableRelay1, [in,out]LONG* enableRelay2).
        ///</summary>
        public virtual bool GetRelayPrivilege_Spa(int dwMachineNumber, int dwEnrollNumber, ref int enableRelay1, ref int enableRelay2) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetRelayPrivilege_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // enableRelay1 and enableRelay2 are read back through ref and must be assigned before
            // the call.
            bool retVal = this.ocx.GetRelayPrivilege_Spa(dwMachineNumber, dwEnrollNumber, ref enableRelay1, ref enableRelay2);
            return retVal;
        }
        
        /// <summary>
        ///Method SetRelayPrivilege_Spa ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG enableRelay1, [in]LONG enableRelay2).
        ///</summary>
        public virtual bool SetRelayPrivilege_Spa(int dwMachineNumber, int dwEnrollNumber, int enableRelay1, int enableRelay2) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetRelayPrivilege_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The same four values go in by value here, so nothing is written back.
            bool retVal = this.ocx.SetRelayPrivilege_Spa(dwMachineNumber, dwEnrollNumber, enableRelay1, enableRelay2);
            return retVal;
        }
        
        /// <summary>
        ///Method DelRelayPrivilege_Spa ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber).
        ///</summary>
        public virtual bool DelRelayPrivilege_Spa(int dwMachineNumber, int dwEnrollNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DelRelayPrivilege_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a two-int passthrough.
            bool retVal = this.ocx.DelRelayPrivilege_Spa(dwMachineNumber, dwEnrollNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_StartEnrollEx_Spa ( [in]CSTRING userID, [in]LONG fingerID).
        ///</summary>
        public virtual bool SSR_StartEnrollEx_Spa(string userID, int fingerID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_StartEnrollEx_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // userID is a string here, whereas StartEnroll further down takes an int userID.
            bool retVal = this.ocx.SSR_StartEnrollEx_Spa(userID, fingerID);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearAccessConfig_Spa ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearAccessConfig_Spa(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearAccessConfig_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ClearAccessConfig_Spa(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SetTicketing_Spa ( [in]LONG dwMachineNumber, [in]DWORD userNo, [in]DWORD mode, [in]DWORD times, [in]CSTRING startDate, [in]CSTRING finishDate, [in]LONG minutes).
        ///</summary>
        public virtual bool SetTicketing_Spa(int dwMachineNumber, uint userNo, uint mode, uint times, string startDate, string finishDate, int minutes) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetTicketing_Spa", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This mirrors GetTicketing_Spa, except that every value goes in and nothing is
            // written back.
            bool retVal = this.ocx.SetTicketing_Spa(dwMachineNumber, userNo, mode, times, startDate, finishDate, minutes);
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteWorkCode ( [in]LONG workCodeID).
        ///</summary>
        public virtual bool DeleteWorkCode(int workCodeID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteWorkCode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes one int and no machine number.
            bool retVal = this.ocx.DeleteWorkCode(workCodeID);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearWorkCode ().
        ///</summary>
        public virtual bool ClearWorkCode() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearWorkCode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments.
            bool retVal = this.ocx.ClearWorkCode();
            return retVal;
        }
        
        /// <summary>
        ///Method ReadAttRule ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadAttRule(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAttRule", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a single machine-number call that returns only the bool.
            bool retVal = this.ocx.ReadAttRule(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadDPTInfo ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadDPTInfo(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadDPTInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This follows the same shape as ReadAttRule.
            bool retVal = this.ocx.ReadDPTInfo(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SaveTheDataToFile ( [in]LONG dwMachineNumber, [in]CSTRING theFilePath, [in]LONG fileFlag).
        ///</summary>
        public virtual bool SaveTheDataToFile(int dwMachineNumber, string theFilePath, int fileFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SaveTheDataToFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // fileFlag goes in by value, and its meaning is left to the control.
            bool retVal = this.ocx.SaveTheDataToFile(dwMachineNumber, theFilePath, fileFlag);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadTurnInfo ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadTurnInfo(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadTurnInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a machine-number-only passthrough.
            bool retVal = this.ocx.ReadTurnInfo(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_OutPutHTMLRep ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]CSTRING attFile, [in]CSTRING userFile, [in]CSTRING deptFile, [in]CSTRING timeClassFile, [in]CSTRING attruleFile, [in]LONG bYear, [in]LONG bMonth, [in]LONG bDay, [in]LONG bHour, [in]LONG bMinute, [in]LONG bSecond, [in]LONG eYear, [in]LONG eMonth, [in]LONG eDay, [in]LONG eHour, [in]LONG eMinute, [in]LONG eSecond, [in]CSTRING tempPath, [in]CSTRING outFileName, [in]LONG hTMLFlag, [in]LONG resv1, [in]CSTRING resv2).
        ///</summary>
        public virtual bool SSR_OutPutHTMLRep(int dwMachineNumber, string dwEnrollNumber, string attFile, string userFile, string deptFile, string timeClassFile, string attruleFile, int bYear, int bMonth, int bDay, int bHour, int bMinute, int bSecond, int eYear, int eMonth, int eDay, int eHour, int eMinute, int eSecond, string tempPath, string outFileName, int hTMLFlag, int resv1, string resv2) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_OutPutHTMLRep", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This call takes twenty-four positional arguments. The begin parts bYear to bSecond
            // come before the end parts eYear to eSecond, and all twelve are ints, so a swapped
            // pair compiles silently. The string arguments are likewise interchangeable as far as
            // the compiler is concerned.
            bool retVal = this.ocx.SSR_OutPutHTMLRep(dwMachineNumber, dwEnrollNumber, attFile, userFile, deptFile, timeClassFile, attruleFile, bYear, bMonth, bDay, bHour, bMinute, bSecond, eYear, eMonth, eDay, eHour, eMinute, eSecond, tempPath, outFileName, hTMLFlag, resv1, resv2);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadAOptions ( [in]CSTRING aOption, [in,out]CSTRING* aValue).
        ///</summary>
        public virtual bool ReadAOptions(string aOption, out string aValue) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAOptions", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // aValue is out, and the option name goes in by value.
            bool retVal = this.ocx.ReadAOptions(aOption, out aValue);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadRTLog ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadRTLog(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadRTLog", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Only the machine number is sent.
            bool retVal = this.ocx.ReadRTLog(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetRTLog ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool GetRTLog(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetRTLog", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This call returns just the control's bool.
            bool retVal = this.ocx.GetRTLog(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetHIDEventCardNumAsStr ( [in,out]CSTRING* strHIDEventCardNum).
        ///</summary>
        public virtual bool GetHIDEventCardNumAsStr(out string strHIDEventCardNum) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetHIDEventCardNumAsStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The only argument is out, so the call can be made with an unassigned variable.
            bool retVal = this.ocx.GetHIDEventCardNumAsStr(out strHIDEventCardNum);
            return retVal;
        }
        
        /// <summary>
        ///Method GetStrCardNumber ( [in,out]CSTRING* aCardNumber).
        ///</summary>
        public virtual bool GetStrCardNumber(out string aCardNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetStrCardNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // aCardNumber is out and needs no prior value.
            bool retVal = this.ocx.GetStrCardNumber(out aCardNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SetStrCardNumber ( [in]CSTRING aCardNumber).
        ///</summary>
        public virtual bool SetStrCardNumber(string aCardNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetStrCardNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The card number is passed as a string, unchanged.
            bool retVal = this.ocx.SetStrCardNumber(aCardNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method RegEvent ( [in]LONG dwMachineNumber, [in]LONG eventMask).
        ///</summary>
        public virtual bool RegEvent(int dwMachineNumber, int eventMask) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("RegEvent", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // eventMask is passed unchanged as an int. The wrapper builds no mask and checks no
            // bits.
            bool retVal = this.ocx.RegEvent(dwMachineNumber, eventMask);
            return retVal;
        }
        
        /// <summary>
        ///Method CancelBatchUpdate ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool CancelBatchUpdate(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CancelBatchUpdate", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a single machine-number passthrough. The wrapper keeps no batch state of its
            // own.
            bool retVal = this.ocx.CancelBatchUpdate(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SetSysOption ( [in]LONG dwMachineNumber, [in]CSTRING option, [in]CSTRING value).
        ///</summary>
        public virtual bool SetSysOption(int dwMachineNumber, string option, string value) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetSysOption", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // option and value are both strings and are passed in that order.
            bool retVal = this.ocx.SetSysOption(dwMachineNumber, option, value);
            return retVal;
        }
        
        /// <summary>
        ///Method Connect_Modem ( [in]LONG comPort, [in]LONG machineNumber, [in]LONG baudRate, [in]CSTRING telephone).
        ///</summary>
        public virtual bool Connect_Modem(int comPort, int machineNumber, int baudRate, string telephone) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Connect_Modem", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The four arguments are forwarded in order, with telephone as given.
            bool retVal = this.ocx.Connect_Modem(comPort, machineNumber, baudRate, telephone);
            return retVal;
        }
        
        /// <summary>
        ///Method UseGroupTimeZone ().
        ///</summary>
        public virtual bool UseGroupTimeZone() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UseGroupTimeZone", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments.
            bool retVal = this.ocx.UseGroupTimeZone();
            return retVal;
        }
        
        /// <summary>
        ///Method SetHoliday ( [in]LONG dwMachineNumber, [in]CSTRING holiday).
        ///</summary>
        public virtual bool SetHoliday(int dwMachineNumber, string holiday) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetHoliday", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // holiday is a string passed in by value.
            bool retVal = this.ocx.SetHoliday(dwMachineNumber, holiday);
            return retVal;
        }
        
        /// <summary>
        ///Method GetHoliday ( [in]LONG dwMachineNumber, [in,out]CSTRING* holiday).
        ///</summary>
        public virtual bool GetHoliday(int dwMachineNumber, ref string holiday) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetHoliday", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // holiday is ref here, whereas SetHoliday takes it by value.
            bool retVal = this.ocx.GetHoliday(dwMachineNumber, ref holiday);
            return retVal;
        }
        
        /// <summary>
        ///Method SetDaylight ( [in]LONG dwMachineNumber, [in]LONG support, [in]CSTRING beginTime, [in]CSTRING endTime).
        ///</summary>
        public virtual bool SetDaylight(int dwMachineNumber, int support, string beginTime, string endTime) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDaylight", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // support is an int, and beginTime and endTime are strings, all passed in by value.
            bool retVal = this.ocx.SetDaylight(dwMachineNumber, support, beginTime, endTime);
            return retVal;
        }
        
        /// <summary>
        ///Method GetDaylight ( [in]LONG dwMachineNumber, [in,out]LONG* support, [in,out]CSTRING* beginTime, [in,out]CSTRING* endTime).
        ///</summary>
        public virtual bool GetDaylight(int dwMachineNumber, ref int support, ref string beginTime, ref string endTime) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDaylight", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // support, beginTime and endTime are all ref and must be assigned before the call.
            bool retVal = this.ocx.GetDaylight(dwMachineNumber, ref support, ref beginTime, ref endTime);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetUnLockGroup ( [in]LONG dwMachineNumber, [in]LONG combNo, [in]LONG group1, [in]LONG group2, [in]LONG group3, [in]LONG group4, [in]LONG group5).
        ///</summary>
        public virtual bool SSR_SetUnLockGroup(int dwMachineNumber, int combNo, int group1, int group2, int group3, int group4, int group5) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetUnLockGroup", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The five group numbers follow combNo in fixed positions.
            bool retVal = this.ocx.SSR_SetUnLockGroup(dwMachineNumber, combNo, group1, group2, group3, group4, group5);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetUnLockGroup ( [in]LONG dwMachineNumber, [in]LONG combNo, [in,out]LONG* group1, [in,out]LONG* group2, [in,out]LONG* group3, [in,out]LONG* group4, [in,out]LONG* group5).
        ///</summary>
        public virtual bool SSR_GetUnLockGroup(int dwMachineNumber, int combNo, ref int group1, ref int group2, ref int group3, ref int group4, ref int group5) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetUnLockGroup", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The five group variables are ref, so each must be initialised and each may come back
            // changed.
            bool retVal = this.ocx.SSR_GetUnLockGroup(dwMachineNumber, combNo, ref group1, ref group2, ref group3, ref group4, ref group5);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetGroupTZ ( [in]LONG dwMachineNumber, [in]LONG groupNo, [in]LONG tz1, [in]LONG tz2, [in]LONG tz3, [in]LONG vaildHoliday, [in]LONG verifyStyle).
        ///</summary>
        public virtual bool SSR_SetGroupTZ(int dwMachineNumber, int groupNo, int tz1, int tz2, int tz3, int vaildHoliday, int verifyStyle) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetGroupTZ", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The seven ints are forwarded positionally, with the three time-zone values directly
            // after groupNo.
            bool retVal = this.ocx.SSR_SetGroupTZ(dwMachineNumber, groupNo, tz1, tz2, tz3, vaildHoliday, verifyStyle);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetGroupTZ ( [in]LONG dwMachineNumber, [in]LONG groupNo, [in,out]LONG* tz1, [in,out]LONG* tz2, [in,out]LONG* tz3, [in,out]LONG* vaildHoliday, [in,out]LONG* verifyStyle).
        ///</summary>
        public virtual bool SSR_GetGroupTZ(int dwMachineNumber, int groupNo, ref int tz1, ref int tz2, ref int tz3, ref int vaildHoliday, ref int verifyStyle) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetGroupTZ", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The five values after groupNo are ref outputs and must be initialised.
            bool retVal = this.ocx.SSR_GetGroupTZ(dwMachineNumber, groupNo, ref tz1, ref tz2, ref tz3, ref vaildHoliday, ref verifyStyle);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetHoliday ( [in]LONG dwMachineNumber, [in]LONG holidayID, [in,out]LONG* beginMonth, [in,out]LONG* beginDay, [in,out]LONG* endMonth, [in,out]LONG* endDay, [in,out]LONG* timeZoneID).
        ///</summary>
        public virtual bool SSR_GetHoliday(int dwMachineNumber, int holidayID, ref int beginMonth, ref int beginDay, ref int endMonth, ref int endDay, ref int timeZoneID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetHoliday", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // beginMonth through timeZoneID are ref, in the order listed.
            bool retVal = this.ocx.SSR_GetHoliday(dwMachineNumber, holidayID, ref beginMonth, ref beginDay, ref endMonth, ref endDay, ref timeZoneID);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetHoliday ( [in]LONG dwMachineNumber, [in]LONG holidayID, [in]LONG beginMonth, [in]LONG beginDay, [in]LONG endMonth, [in]LONG endDay, [in]LONG timeZoneID).
        ///</summary>
        public virtual bool SSR_SetHoliday(int dwMachineNumber, int holidayID, int beginMonth, int beginDay, int endMonth, int endDay, int timeZoneID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetHoliday", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // These are the same seven values as in SSR_GetHoliday, passed in by value.
            bool retVal = this.ocx.SSR_SetHoliday(dwMachineNumber, holidayID, beginMonth, beginDay, endMonth, endDay, timeZoneID);
            return retVal;
        }
        
        /// <summary>
        ///Method GetPlatform ( [in]LONG dwMachineNumber, [in,out]CSTRING* platform).
        ///</summary>
        public virtual bool GetPlatform(int dwMachineNumber, ref string platform) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetPlatform", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // platform is a ref string read back after the call.
            bool retVal = this.ocx.GetPlatform(dwMachineNumber, ref platform);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetUserSMS ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG sMSID).
        ///</summary>
        public virtual bool SSR_SetUserSMS(int dwMachineNumber, string dwEnrollNumber, int sMSID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetUserSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwEnrollNumber is a string here, while SetUserSMS takes an int.
            bool retVal = this.ocx.SSR_SetUserSMS(dwMachineNumber, dwEnrollNumber, sMSID);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_DeleteUserSMS ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG sMSID).
        ///</summary>
        public virtual bool SSR_DeleteUserSMS(int dwMachineNumber, string dwEnrollNumber, int sMSID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_DeleteUserSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This has the same string enrollment number as SSR_SetUserSMS.
            bool retVal = this.ocx.SSR_DeleteUserSMS(dwMachineNumber, dwEnrollNumber, sMSID);
            return retVal;
        }
        
        /// <summary>
        ///Method IsTFTMachine ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool IsTFTMachine(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("IsTFTMachine", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // No argument is passed by reference, so the returned bool is the only output.
            bool retVal = this.ocx.IsTFTMachine(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SetDeviceCommPwd ( [in]LONG dwMachineNumber, [in]LONG commKey).
        ///</summary>
        public virtual bool SetDeviceCommPwd(int dwMachineNumber, int commKey) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDeviceCommPwd", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // commKey goes in by value.
            bool retVal = this.ocx.SetDeviceCommPwd(dwMachineNumber, commKey);
            return retVal;
        }
        
        /// <summary>
        ///Method GetDoorState ( [in]LONG machineNumber, [in,out]LONG* state).
        ///</summary>
        public virtual bool GetDoorState(int machineNumber, ref int state) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDoorState", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // state is ref, so it must be initialised and holds the control's value afterwards.
            bool retVal = this.ocx.GetDoorState(machineNumber, ref state);
            return retVal;
        }
        
        /// <summary>
        ///Method GetVendor ( [in,out]CSTRING* strVendor).
        ///</summary>
        public virtual bool GetVendor(ref string strVendor) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetVendor", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no machine number. strVendor is read back through ref.
            bool retVal = this.ocx.GetVendor(ref strVendor);
            return retVal;
        }
        
        /// <summary>
        ///Method GetSensorSN ( [in]LONG dwMachineNumber, [in,out]CSTRING* sensorSN).
        ///</summary>
        public virtual bool GetSensorSN(int dwMachineNumber, ref string sensorSN) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSensorSN", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // sensorSN is a ref string output.
            bool retVal = this.ocx.GetSensorSN(dwMachineNumber, ref sensorSN);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadCustData ( [in]LONG dwMachineNumber, [in,out]CSTRING* custData).
        ///</summary>
        public virtual bool ReadCustData(int dwMachineNumber, ref string custData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadCustData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // custData is ref, so the caller's value goes in and the control's comes back.
            bool retVal = this.ocx.ReadCustData(dwMachineNumber, ref custData);
            return retVal;
        }
        
        /// <summary>
        ///Method WriteCustData ( [in]LONG dwMachineNumber, [in]CSTRING custData).
        ///</summary>
        public virtual bool WriteCustData(int dwMachineNumber, string custData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("WriteCustData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // custData is passed by value here.
            bool retVal = this.ocx.WriteCustData(dwMachineNumber, custData);
            return retVal;
        }
        
        /// <summary>
        ///Method BeginBatchUpdate ( [in]LONG dwMachineNumber, [in]LONG updateFlag).
        ///</summary>
        public virtual bool BeginBatchUpdate(int dwMachineNumber, int updateFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BeginBatchUpdate", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // updateFlag goes in by value alongside the machine number.
            bool retVal = this.ocx.BeginBatchUpdate(dwMachineNumber, updateFlag);
            return retVal;
        }
        
        /// <summary>
        ///Method BatchUpdate ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool BatchUpdate(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BatchUpdate", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a machine-number-only passthrough.
            bool retVal = this.ocx.BatchUpdate(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearData ( [in]LONG dwMachineNumber, [in]LONG dataFlag).
        ///</summary>
        public virtual bool ClearData(int dwMachineNumber, int dataFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dataFlag is passed through without interpretation.
            bool retVal = this.ocx.ClearData(dwMachineNumber, dataFlag);
            return retVal;
        }
        
        /// <summary>
        ///Method GetDataFile ( [in]LONG dwMachineNumber, [in]LONG dataFlag, [in]CSTRING fileName).
        ///</summary>
        public virtual bool GetDataFile(int dwMachineNumber, int dataFlag, string fileName) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDataFile", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dataFlag and fileName are forwarded as given.
            bool retVal = this.ocx.GetDataFile(dwMachineNumber, dataFlag, fileName);
            return retVal;
        }
        
        /// <summary>
        ///Method WriteCard ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwFingerIndex1, [in,out,size_is()]BYTE* tmpData1, [in]LONG dwFingerIndex2, [in,out]BYTE* tmpData2, [in]LONG dwFingerIndex3, [in,out]BYTE* tmpData3, [in]LONG dwFingerIndex4, [in,out]BYTE* tmpData4).
        ///</summary>
        public virtual bool WriteCard(int dwMachineNumber, int dwEnrollNumber, int dwFingerIndex1, ref byte tmpData1, int dwFingerIndex2, ref byte tmpData2, int dwFingerIndex3, ref byte tmpData3, int dwFingerIndex4, ref byte tmpData4) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("WriteCard", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Each of the four ref byte arguments passes a reference to the first byte of a
            // buffer. The wrapper never sees or checks buffer lengths, so each buffer must be
            // large enough for whatever the control reads or writes.
            bool retVal = this.ocx.WriteCard(dwMachineNumber, dwEnrollNumber, dwFingerIndex1, ref tmpData1, dwFingerIndex2, ref tmpData2, dwFingerIndex3, ref tmpData3, dwFingerIndex4, ref tmpData4);
            return retVal;
        }
        
        /// <summary>
        ///Method GetGeneralExtLogData ( [in]LONG dwMachineNumber, [in,out]LONG* dwEnrollNumber, [in,out]LONG* dwVerifyMode, [in,out]LONG* dwInOutMode, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute, [in,out]LONG* dwSecond, [in,out]LONG* dwWorkCode, [in,out]SLONG* dwReserved).
        ///</summary>
        public virtual bool GetGeneralExtLogData(int dwMachineNumber, ref int dwEnrollNumber, ref int dwVerifyMode, ref int dwInOutMode, ref int dwYear, ref int dwMonth, ref int dwDay, ref int dwHour, ref int dwMinute, ref int dwSecond, ref int dwWorkCode, ref int dwReserved) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetGeneralExtLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Eleven ref ints, from dwEnrollNumber to dwReserved, come back in the listed order,
            // and each must be initialised first.
            bool retVal = this.ocx.GetGeneralExtLogData(dwMachineNumber, ref dwEnrollNumber, ref dwVerifyMode, ref dwInOutMode, ref dwYear, ref dwMonth, ref dwDay, ref dwHour, ref dwMinute, ref dwSecond, ref dwWorkCode, ref dwReserved);
            return retVal;
        }
        
        /// <summary>
        ///Method EmptyCard ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool EmptyCard(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EmptyCard", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.EmptyCard(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetDeviceStrInfo ( [in]LONG dwMachineNumber, [in]LONG dwInfo, [in,out]CSTRING* value).
        ///</summary>
        public virtual bool GetDeviceStrInfo(int dwMachineNumber, int dwInfo, out string value) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDeviceStrInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // value is out, and dwInfo selects what the control reports.
            bool retVal = this.ocx.GetDeviceStrInfo(dwMachineNumber, dwInfo, out value);
            return retVal;
        }
        
        /// <summary>
        ///Method GetSysOption ( [in]LONG dwMachineNumber, [in]CSTRING option, [in,out]CSTRING* value).
        ///</summary>
        public virtual bool GetSysOption(int dwMachineNumber, string option, out string value) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSysOption", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // option goes in, and value comes back as out.
            bool retVal = this.ocx.GetSysOption(dwMachineNumber, option, out value);
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserInfoEx ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG verifyStyle, [in,out]UINT8* reserved).
        ///</summary>
        public virtual bool SetUserInfoEx(int dwMachineNumber, int dwEnrollNumber, int verifyStyle, ref byte reserved) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserInfoEx", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // reserved is a ref byte, which is a reference to the first byte of a caller buffer
            // rather than a single value.
            bool retVal = this.ocx.SetUserInfoEx(dwMachineNumber, dwEnrollNumber, verifyStyle, ref reserved);
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserInfoEx ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]LONG* verifyStyle, [in,out]UINT8* reserved).
        ///</summary>
        public virtual bool GetUserInfoEx(int dwMachineNumber, int dwEnrollNumber, out int verifyStyle, out byte reserved) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserInfoEx", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // verifyStyle and reserved are out here, although SetUserInfoEx takes reserved by ref.
            bool retVal = this.ocx.GetUserInfoEx(dwMachineNumber, dwEnrollNumber, out verifyStyle, out reserved);
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteUserInfoEx ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber).
        ///</summary>
        public virtual bool DeleteUserInfoEx(int dwMachineNumber, int dwEnrollNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteUserInfoEx", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a two-int passthrough.
            bool retVal = this.ocx.DeleteUserInfoEx(dwMachineNumber, dwEnrollNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetGeneralLogData ( [in]LONG dwMachineNumber, [in,out]CSTRING* dwEnrollNumber, [in,out]LONG* dwVerifyMode, [in,out]LONG* dwInOutMode, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute, [in,out]LONG* dwSecond, [in,out]LONG* dwWorkCode).
        ///</summary>
        public virtual bool SSR_GetGeneralLogData(int dwMachineNumber, out string dwEnrollNumber, out int dwVerifyMode, out int dwInOutMode, out int dwYear, out int dwMonth, out int dwDay, out int dwHour, out int dwMinute, out int dwSecond, ref int dwWorkCode) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetGeneralLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Every output except dwWorkCode is out. dwWorkCode is ref and needs a value before
            // the call.
            bool retVal = this.ocx.SSR_GetGeneralLogData(dwMachineNumber, out dwEnrollNumber, out dwVerifyMode, out dwInOutMode, out dwYear, out dwMonth, out dwDay, out dwHour, out dwMinute, out dwSecond, ref dwWorkCode);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetAllUserInfo ( [in]LONG dwMachineNumber, [in,out]CSTRING* dwEnrollNumber, [in,out]CSTRING* name, [in,out]CSTRING* password, [in,out]LONG* privilege, [in,out]BOOL* enabled).
        ///</summary>
        public virtual bool SSR_GetAllUserInfo(int dwMachineNumber, out string dwEnrollNumber, out string name, out string password, out int privilege, out bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetAllUserInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // All five outputs are out, and only the machine number goes in.
            bool retVal = this.ocx.SSR_GetAllUserInfo(dwMachineNumber, out dwEnrollNumber, out name, out password, out privilege, out enabled);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetUserInfo ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in,out]CSTRING* name, [in,out]CSTRING* password, [in,out]LONG* privilege, [in,out]BOOL* enabled).
        ///</summary>
        public virtual bool SSR_GetUserInfo(int dwMachineNumber, string dwEnrollNumber, out string name, out string password, out int privilege, out bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetUserInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwEnrollNumber goes in as a string, and the four values after it come back as out.
            bool retVal = this.ocx.SSR_GetUserInfo(dwMachineNumber, dwEnrollNumber, out name, out password, out privilege, out enabled);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetUserTmp ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG dwFingerIndex, [in,out,size_is()]BYTE* tmpData, [in,out]LONG* tmpLength).
        ///</summary>
        public virtual bool SSR_GetUserTmp(int dwMachineNumber, string dwEnrollNumber, int dwFingerIndex, out byte tmpData, out int tmpLength) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetUserTmp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // tmpData is an out byte reference and tmpLength an out int, so neither needs
            // initialising.
            bool retVal = this.ocx.SSR_GetUserTmp(dwMachineNumber, dwEnrollNumber, dwFingerIndex, out tmpData, out tmpLength);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_GetUserTmpStr ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG dwFingerIndex, [in,out]CSTRING* tmpData, [in,out]LONG* tmpLength).
        ///</summary>
        public virtual bool SSR_GetUserTmpStr(int dwMachineNumber, string dwEnrollNumber, int dwFingerIndex, out string tmpData, out int tmpLength) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_GetUserTmpStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is the string form: tmpData and tmpLength are both out.
            bool retVal = this.ocx.SSR_GetUserTmpStr(dwMachineNumber, dwEnrollNumber, dwFingerIndex, out tmpData, out tmpLength);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_DeleteEnrollData ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG dwBackupNumber).
        ///</summary>
        public virtual bool SSR_DeleteEnrollData(int dwMachineNumber, string dwEnrollNumber, int dwBackupNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_DeleteEnrollData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwBackupNumber goes in by value after the string enrollment number.
            bool retVal = this.ocx.SSR_DeleteEnrollData(dwMachineNumber, dwEnrollNumber, dwBackupNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetUserInfo ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]CSTRING name, [in]CSTRING password, [in]LONG privilege, [in]BOOL enabled).
        ///</summary>
        public virtual bool SSR_SetUserInfo(int dwMachineNumber, string dwEnrollNumber, string name, string password, int privilege, bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetUserInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // All six arguments go in by value.
            bool retVal = this.ocx.SSR_SetUserInfo(dwMachineNumber, dwEnrollNumber, name, password, privilege, enabled);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetUserTmp ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG dwFingerIndex, [in,out,size_is()]BYTE* tmpData).
        ///</summary>
        public virtual bool SSR_SetUserTmp(int dwMachineNumber, string dwEnrollNumber, int dwFingerIndex, ref byte tmpData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetUserTmp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // tmpData is a ref byte that references the start of a buffer whose length this
            // wrapper never checks.
            bool retVal = this.ocx.SSR_SetUserTmp(dwMachineNumber, dwEnrollNumber, dwFingerIndex, ref tmpData);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_SetUserTmpStr ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG dwFingerIndex, [in]CSTRING tmpData).
        ///</summary>
        public virtual bool SSR_SetUserTmpStr(int dwMachineNumber, string dwEnrollNumber, int dwFingerIndex, string tmpData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_SetUserTmpStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is the string form, with the template passed by value.
            bool retVal = this.ocx.SSR_SetUserTmpStr(dwMachineNumber, dwEnrollNumber, dwFingerIndex, tmpData);
            return retVal;
        }
        
        /// <summary>
        ///Method SSR_DelUserTmp ( [in]LONG dwMachineNumber, [in]CSTRING dwEnrollNumber, [in]LONG dwFingerIndex).
        ///</summary>
        public virtual bool SSR_DelUserTmp(int dwMachineNumber, string dwEnrollNumber, int dwFingerIndex) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SSR_DelUserTmp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a three-argument passthrough.
            bool retVal = this.ocx.SSR_DelUserTmp(dwMachineNumber, dwEnrollNumber, dwFingerIndex);
            return retVal;
        }
        
        /// <summary>
        ///Method get_STR_CardNumber ( [in]LONG index).
        ///</summary>
        public virtual string get_STR_CardNumber(int index) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_STR_CardNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This indexed read returns the string directly rather than a bool. The index is
            // passed unchecked.
            string retVal = this.ocx.get_STR_CardNumber(index);
            return retVal;
        }
        
        /// <summary>
        ///Method set_STR_CardNumber ( [in]LONG index, [in]CSTRING pVal).
        ///</summary>
        public virtual void set_STR_CardNumber(int index, string pVal) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("set_STR_CardNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This indexed write has no return value, so a failure can surface only as an
            // exception from the control.
            this.ocx.set_STR_CardNumber(index, pVal);
        }
        
        /// <summary>
        ///Method SetWorkCode ( [in]LONG workCodeID, [in]LONG aWorkCode).
        ///</summary>
        public virtual bool SetWorkCode(int workCodeID, int aWorkCode) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetWorkCode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetWorkCode(workCodeID, aWorkCode);
            // workCodeID and aWorkCode are adjacent ints passed in order.
            return retVal;
        }
        
        /// <summary>
        ///Method GetWorkCode ( [in]LONG workCodeID, [in,out]LONG* aWorkCode).
        ///</summary>
        public virtual bool GetWorkCode(int workCodeID, out int aWorkCode) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetWorkCode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // aWorkCode is out and needs no prior value.
            bool retVal = this.ocx.GetWorkCode(workCodeID, out aWorkCode);
            return retVal;
        }
        
        /// <summary>
        ///Method BackupData ( [in]CSTRING dataFile).
        ///</summary>
        public virtual bool BackupData(string dataFile) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("BackupData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dataFile is forwarded as given.
            bool retVal = this.ocx.BackupData(dataFile);
            return retVal;
        }
        
        /// <summary>
        ///Method RestoreData ( [in]CSTRING dataFile).
        ///</summary>
        public virtual bool RestoreData(string dataFile) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("RestoreData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This takes the same single string argument as BackupData.
            bool retVal = this.ocx.RestoreData(dataFile);
            return retVal;
        }
        
        /// <summary>
        ///Method WriteLCD ( [in]LONG row, [in]LONG col, [in]CSTRING text).
        ///</summary>
        public virtual bool WriteLCD(int row, int col, string text) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("WriteLCD", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // row and col are ints forwarded in that order, so swapping them compiles.
            bool retVal = this.ocx.WriteLCD(row, col, text);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearLCD ().
        ///</summary>
        public virtual bool ClearLCD() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearLCD", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments.
            bool retVal = this.ocx.ClearLCD();
            return retVal;
        }
        
        /// <summary>
        ///Method Beep ( [in]LONG delayMS).
        ///</summary>
        public virtual bool Beep(int delayMS) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Beep", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // delayMS goes in by value without any range check.
            bool retVal = this.ocx.Beep(delayMS);
            return retVal;
        }
        
        /// <summary>
        ///Method PlayVoice ( [in]LONG position, [in]LONG length).
        ///</summary>
        public virtual bool PlayVoice(int position, int length) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PlayVoice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // position and length are both ints, and their order is not checked.
            bool retVal = this.ocx.PlayVoice(position, length);
            return retVal;
        }
        
        /// <summary>
        ///Method PlayVoiceByIndex ( [in]LONG index).
        ///</summary>
        public virtual bool PlayVoiceByIndex(int index) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PlayVoiceByIndex", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This takes a single int index.
            bool retVal = this.ocx.PlayVoiceByIndex(index);
            return retVal;
        }
        
        /// <summary>
        ///Method EnableClock ( [in]LONG enabled).
        ///</summary>
        public virtual bool EnableClock(int enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableClock", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // enabled is an int, not a bool.
            bool retVal = this.ocx.EnableClock(enabled);
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserIDByPIN2 ( [in]LONG PIN2, [in,out]LONG* userID).
        ///</summary>
        public virtual bool GetUserIDByPIN2(int pIN2, ref int userID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserIDByPIN2", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // pIN2 goes in by value, and userID comes back by ref.
            bool retVal = this.ocx.GetUserIDByPIN2(pIN2, ref userID);
            return retVal;
        }
        
        /// <summary>
        ///Method GetPIN2 ( [in]LONG userID, [in,out]LONG* PIN2).
        ///</summary>
        public virtual bool GetPIN2(int userID, ref int pIN2) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetPIN2", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The argument roles are swapped relative to GetUserIDByPIN2: userID goes in by value,
            // and pIN2 comes back by ref.
            bool retVal = this.ocx.GetPIN2(userID, ref pIN2);
            return retVal;
        }
        
        /// <summary>
        ///Method FPTempConvertNew ( [in,out,size_is()]BYTE* tmpData1, [in,out,size_is()]BYTE* tmpData2, [in,out]LONG* size).
        ///</summary>
        public virtual bool FPTempConvertNew(ref byte tmpData1, ref byte tmpData2, ref int size) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("FPTempConvertNew", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This takes two ref byte buffers, each referenced by its first byte, plus a ref size.
            // Their lengths are not checked here.
            bool retVal = this.ocx.FPTempConvertNew(ref tmpData1, ref tmpData2, ref size);
            return retVal;
        }
        
        /// <summary>
        ///Method FPTempConvertNewStr ( [in]CSTRING tmpData1, [in,out]CSTRING* tmpData2, [in,out]LONG* size).
        ///</summary>
        public virtual bool FPTempConvertNewStr(string tmpData1, ref string tmpData2, ref int size) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("FPTempConvertNewStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is the string form: tmpData1 goes in by value, while tmpData2 and size are ref.
            bool retVal = this.ocx.FPTempConvertNewStr(tmpData1, ref tmpData2, ref size);
            return retVal;
        }
        
        /// <summary>
        ///Method ReadAllTemplate ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadAllTemplate(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAllTemplate", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ReadAllTemplate(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method DisableDeviceWithTimeOut ( [in]LONG dwMachineNumber, [in]LONG timeOutSec).
        ///</summary>
        public virtual bool DisableDeviceWithTimeOut(int dwMachineNumber, int timeOutSec) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DisableDeviceWithTimeOut", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // timeOutSec goes in by value.
            bool retVal = this.ocx.DisableDeviceWithTimeOut(dwMachineNumber, timeOutSec);
            return retVal;
        }
        
        /// <summary>
        ///Method SetDeviceTime2 ( [in]LONG dwMachineNumber, [in]LONG dwYear, [in]LONG dwMonth, [in]LONG dwDay, [in]LONG dwHour, [in]LONG dwMinute, [in]LONG dwSecond).
        ///</summary>
        public virtual bool SetDeviceTime2(int dwMachineNumber, int dwYear, int dwMonth, int dwDay, int dwHour, int dwMinute, int dwSecond) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDeviceTime2", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The six time parts come in the fixed order Year, Month, Day, Hour, Minute, Second,
            // all as ints. The wrapper does not check that they form a valid date.
            bool retVal = this.ocx.SetDeviceTime2(dwMachineNumber, dwYear, dwMonth, dwDay, dwHour, dwMinute, dwSecond);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearSLog ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearSLog(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearSLog", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a machine-number-only passthrough.
            bool retVal = this.ocx.ClearSLog(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method RestartDevice ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool RestartDevice(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("RestartDevice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This has the same shape as ClearSLog.
            bool retVal = this.ocx.RestartDevice(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetDeviceMAC ( [in]LONG dwMachineNumber, [in,out]CSTRING* sMAC).
        ///</summary>
        public virtual bool GetDeviceMAC(int dwMachineNumber, ref string sMAC) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDeviceMAC", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // sMAC is a ref string output.
            bool retVal = this.ocx.GetDeviceMAC(dwMachineNumber, ref sMAC);
            return retVal;
        }
        
        /// <summary>
        ///Method SetDeviceMAC ( [in]LONG dwMachineNumber, [in]CSTRING sMAC).
        ///</summary>
        public virtual bool SetDeviceMAC(int dwMachineNumber, string sMAC) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDeviceMAC", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // sMAC goes in by value here.
            bool retVal = this.ocx.SetDeviceMAC(dwMachineNumber, sMAC);
            return retVal;
        }
        
        /// <summary>
        ///Method GetWiegandFmt ( [in]LONG dwMachineNumber, [in,out]CSTRING* sWiegandFmt).
        ///</summary>
        public virtual bool GetWiegandFmt(int dwMachineNumber, ref string sWiegandFmt) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetWiegandFmt", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // sWiegandFmt is read back through ref.
            bool retVal = this.ocx.GetWiegandFmt(dwMachineNumber, ref sWiegandFmt);
            return retVal;
        }
        
        /// <summary>
        ///Method SetWiegandFmt ( [in]LONG dwMachineNumber, [in]CSTRING sWiegandFmt).
        ///</summary>
        public virtual bool SetWiegandFmt(int dwMachineNumber, string sWiegandFmt) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetWiegandFmt", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The format string is forwarded as given.
            bool retVal = this.ocx.SetWiegandFmt(dwMachineNumber, sWiegandFmt);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearSMS ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearSMS(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ClearSMS(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetSMS ( [in]LONG dwMachineNumber, [in]LONG ID, [in,out]LONG* tag, [in,out]LONG* validMinutes, [in,out]CSTRING* startTime, [in,out]CSTRING* content).
        ///</summary>
        public virtual bool GetSMS(int dwMachineNumber, int iD, ref int tag, ref int validMinutes, ref string startTime, ref string content) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // iD goes in by value, while tag, validMinutes, startTime and content are ref and must
            // be initialised.
            bool retVal = this.ocx.GetSMS(dwMachineNumber, iD, ref tag, ref validMinutes, ref startTime, ref content);
            return retVal;
        }
        
        /// <summary>
        ///Method SetSMS ( [in]LONG dwMachineNumber, [in]LONG ID, [in]LONG tag, [in]LONG validMinutes, [in]CSTRING startTime, [in]CSTRING content).
        ///</summary>
        public virtual bool SetSMS(int dwMachineNumber, int iD, int tag, int validMinutes, string startTime, string content) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // These are the same values as in GetSMS, all passed in by value.
            bool retVal = this.ocx.SetSMS(dwMachineNumber, iD, tag, validMinutes, startTime, content);
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteSMS ( [in]LONG dwMachineNumber, [in]LONG ID).
        ///</summary>
        public virtual bool DeleteSMS(int dwMachineNumber, int iD) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is a two-int passthrough.
            bool retVal = this.ocx.DeleteSMS(dwMachineNumber, iD);
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserSMS ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG sMSID).
        ///</summary>
        public virtual bool SetUserSMS(int dwMachineNumber, int dwEnrollNumber, int sMSID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The enrollment number is an int here, whereas SSR_SetUserSMS takes it as a string.
            bool retVal = this.ocx.SetUserSMS(dwMachineNumber, dwEnrollNumber, sMSID);
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteUserSMS ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG sMSID).
        ///</summary>
        public virtual bool DeleteUserSMS(int dwMachineNumber, int dwEnrollNumber, int sMSID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteUserSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This has the same int enrollment number as SetUserSMS.
            bool retVal = this.ocx.DeleteUserSMS(dwMachineNumber, dwEnrollNumber, sMSID);
            return retVal;
        }
        
        /// <summary>
        ///Method GetCardFun ( [in]LONG dwMachineNumber, [in,out]LONG* cardFun).
        ///</summary>
        public virtual bool GetCardFun(int dwMachineNumber, ref int cardFun) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetCardFun", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // cardFun is a ref int output.
            bool retVal = this.ocx.GetCardFun(dwMachineNumber, ref cardFun);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearUserSMS ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearUserSMS(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearUserSMS", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ClearUserSMS(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetGeneralLogDataStr ( [in]LONG dwMachineNumber, [in,out]LONG* dwEnrollNumber, [in,out]LONG* dwVerifyMode, [in,out]LONG* dwInOutMode, [in,out]CSTRING* timeStr).
        ///</summary>
        public virtual bool GetGeneralLogDataStr(int dwMachineNumber, ref int dwEnrollNumber, ref int dwVerifyMode, ref int dwInOutMode, ref string timeStr) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetGeneralLogDataStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // timeStr is a ref string that carries the time, instead of the separate time parts
            // used by GetGeneralLogData.
            bool retVal = this.ocx.GetGeneralLogDataStr(dwMachineNumber, ref dwEnrollNumber, ref dwVerifyMode, ref dwInOutMode, ref timeStr);
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserTmpStr ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwFingerIndex, [in,out]CSTRING* tmpData, [in,out]LONG* tmpLength).
        ///</summary>
        public virtual bool GetUserTmpStr(int dwMachineNumber, int dwEnrollNumber, int dwFingerIndex, ref string tmpData, ref int tmpLength) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserTmpStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // tmpData and tmpLength are ref, so unlike SSR_GetUserTmpStr they must be initialised.
            bool retVal = this.ocx.GetUserTmpStr(dwMachineNumber, dwEnrollNumber, dwFingerIndex, ref tmpData, ref tmpLength);
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserTmpStr ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwFingerIndex, [in]CSTRING tmpData).
        ///</summary>
        public virtual bool SetUserTmpStr(int dwMachineNumber, int dwEnrollNumber, int dwFingerIndex, string tmpData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserTmpStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The template string goes in by value.
            bool retVal = this.ocx.SetUserTmpStr(dwMachineNumber, dwEnrollNumber, dwFingerIndex, tmpData);
            return retVal;
        }
        
        /// <summary>
        ///Method GetEnrollDataStr ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber, [in,out]LONG* dwMachinePrivilege, [in,out]CSTRING* dwEnrollData, [in,out]LONG* dwPassWord).
        ///</summary>
        public virtual bool GetEnrollDataStr(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber, ref int dwMachinePrivilege, ref string dwEnrollData, ref int dwPassWord) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetEnrollDataStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwMachinePrivilege, dwEnrollData and dwPassWord are ref outputs, and the first four
            // arguments go in by value.
            bool retVal = this.ocx.GetEnrollDataStr(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber, ref dwMachinePrivilege, ref dwEnrollData, ref dwPassWord);
            return retVal;
        }
        
        /// <summary>
        ///Method SetEnrollDataStr ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber, [in]LONG dwMachinePrivilege, [in]CSTRING dwEnrollData, [in]LONG dwPassWord).
        ///</summary>
        public virtual bool SetEnrollDataStr(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber, int dwMachinePrivilege, string dwEnrollData, int dwPassWord) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetEnrollDataStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // All seven arguments go in by value, with dwEnrollData as a string.
            bool retVal = this.ocx.SetEnrollDataStr(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber, dwMachinePrivilege, dwEnrollData, dwPassWord);
            return retVal;
        }
        
        /// <summary>
        ///Method GetGroupTZStr ( [in]LONG dwMachineNumber, [in]LONG groupIndex, [in,out]CSTRING* tZs).
        ///</summary>
        public virtual bool GetGroupTZStr(int dwMachineNumber, int groupIndex, ref string tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetGroupTZStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // tZs is a ref string output.
            bool retVal = this.ocx.GetGroupTZStr(dwMachineNumber, groupIndex, ref tZs);
            return retVal;
        }
        
        /// <summary>
        ///Method SetGroupTZStr ( [in]LONG dwMachineNumber, [in]LONG groupIndex, [in]CSTRING tZs).
        ///</summary>
        public virtual bool SetGroupTZStr(int dwMachineNumber, int groupIndex, string tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetGroupTZStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // tZs goes in by value.
            bool retVal = this.ocx.SetGroupTZStr(dwMachineNumber, groupIndex, tZs);
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserTZStr ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]CSTRING* tZs).
        ///</summary>
        public virtual bool GetUserTZStr(int dwMachineNumber, int dwEnrollNumber, ref string tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserTZStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The per-user time zones come back through the ref string.
            bool retVal = this.ocx.GetUserTZStr(dwMachineNumber, dwEnrollNumber, ref tZs);
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserTZStr ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]CSTRING tZs).
        ///</summary>
        public virtual bool SetUserTZStr(int dwMachineNumber, int dwEnrollNumber, string tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserTZStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This has the same shape as SetGroupTZStr, but with an enrollment number.
            bool retVal = this.ocx.SetUserTZStr(dwMachineNumber, dwEnrollNumber, tZs);
            return retVal;
        }
        
        /// <summary>
        ///Method FPTempConvertStr ( [in]CSTRING tmpData1, [in,out]CSTRING* tmpData2, [in,out]LONG* size).
        ///</summary>
        public virtual bool FPTempConvertStr(string tmpData1, ref string tmpData2, ref int size) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("FPTempConvertStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // tmpData1 goes in, while tmpData2 and size come back by ref.
            bool retVal = this.ocx.FPTempConvertStr(tmpData1, ref tmpData2, ref size);
            return retVal;
        }
        
        /// <summary>
        ///Method GetFPTempLengthStr ( [in]CSTRING dwEnrollData).
        ///</summary>
        public virtual int GetFPTempLengthStr(string dwEnrollData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetFPTempLengthStr", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This returns an int directly instead of a bool, so there is no separate success
            // flag.
            int retVal = this.ocx.GetFPTempLengthStr(dwEnrollData);
            return retVal;
        }
        
        /// <summary>
        ///Method get_AccTimeZones ( [in]LONG index).
        ///</summary>
        public virtual int get_AccTimeZones(int index) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_AccTimeZones", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This indexed getter returns an int. The index range is not checked here.
            int retVal = this.ocx.get_AccTimeZones(index);
            return retVal;
        }
        
        /// <summary>
        ///Method set_AccTimeZones ( [in]LONG index, [in]LONG pVal).
        ///</summary>
        public virtual void set_AccTimeZones(int index, int pVal) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("set_AccTimeZones", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This indexed setter has no return value.
            this.ocx.set_AccTimeZones(index, pVal);
        }
        
        /// <summary>
        ///Method GetUserInfoByPIN2 ( [in]LONG dwMachineNumber, [in,out]CSTRING* name, [in,out]CSTRING* password, [in,out]LONG* privilege, [in,out]BOOL* enabled).
        ///</summary>
        public virtual bool GetUserInfoByPIN2(int dwMachineNumber, ref string name, ref string password, ref int privilege, ref bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserInfoByPIN2", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // All four outputs are ref and must be initialised.
            bool retVal = this.ocx.GetUserInfoByPIN2(dwMachineNumber, ref name, ref password, ref privilege, ref enabled);
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserInfoByCard ( [in]LONG dwMachineNumber, [in,out]CSTRING* name, [in,out]CSTRING* password, [in,out]LONG* privilege, [in,out]BOOL* enabled).
        ///</summary>
        public virtual bool GetUserInfoByCard(int dwMachineNumber, ref string name, ref string password, ref int privilege, ref bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserInfoByCard", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This has the same outputs as GetUserInfoByPIN2.
            bool retVal = this.ocx.GetUserInfoByCard(dwMachineNumber, ref name, ref password, ref privilege, ref enabled);
            return retVal;
        }
        
        /// <summary>
        ///Method get_CardNumber ( [in]LONG index).
        ///</summary>
        public virtual int get_CardNumber(int index) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("get_CardNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This indexed getter returns the int card number directly.
            int retVal = this.ocx.get_CardNumber(index);
            return retVal;
        }
        
        /// <summary>
        ///Method set_CardNumber ( [in]LONG index, [in]LONG pVal).
        ///</summary>
        public virtual void set_CardNumber(int index, int pVal) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("set_CardNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This indexed setter returns nothing, so only an exception reports failure.
            this.ocx.set_CardNumber(index, pVal);
        }
        
        /// <summary>
        ///Method CaptureImage ( [in]BOOL fullImage, [in,out]LONG* width, [in,out]LONG* height, [in,out,size_is()]BYTE* image, [in]CSTRING imageFile).
        ///</summary>
        public virtual bool CaptureImage(bool fullImage, ref int width, ref int height, ref byte image, string imageFile) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CaptureImage", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // width, height and image are ref, and image references the first byte of a caller
            // buffer whose size the wrapper never checks. imageFile goes in by value.
            bool retVal = this.ocx.CaptureImage(fullImage, ref width, ref height, ref image, imageFile);
            return retVal;
        }
        
        /// <summary>
        ///Method UpdateFirmware ( [in]CSTRING firmwareFile).
        ///</summary>
        public virtual bool UpdateFirmware(string firmwareFile) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UpdateFirmware", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // firmwareFile is forwarded as given.
            bool retVal = this.ocx.UpdateFirmware(firmwareFile);
            return retVal;
        }
        
        /// <summary>
        ///Method StartEnroll ( [in]LONG userID, [in]LONG fingerID).
        ///</summary>
        public virtual bool StartEnroll(int userID, int fingerID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartEnroll", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // userID and fingerID are both ints, so their order matters.
            bool retVal = this.ocx.StartEnroll(userID, fingerID);
            return retVal;
        }
        
        /// <summary>
        ///Method StartVerify ( [in]LONG userID, [in]LONG fingerID).
        ///</summary>
        public virtual bool StartVerify(int userID, int fingerID) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartVerify", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This takes the same two ints as StartEnroll.
            bool retVal = this.ocx.StartVerify(userID, fingerID);
            return retVal;
        }
        
        /// <summary>
        ///Method StartIdentify ().
        ///</summary>
        public virtual bool StartIdentify() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("StartIdentify", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments.
            bool retVal = this.ocx.StartIdentify();
            return retVal;
        }
        
        /// <summary>
        ///Method CancelOperation ().
        ///</summary>
        public virtual bool CancelOperation() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CancelOperation", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments and returns only the bool.
            bool retVal = this.ocx.CancelOperation();
            return retVal;
        }
        
        /// <summary>
        ///Method QueryState ( [in,out]LONG* state).
        ///</summary>
        public virtual bool QueryState(ref int state) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("QueryState", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // state is ref, so it must be initialised before the call.
            bool retVal = this.ocx.QueryState(ref state);
            return retVal;
        }
        
        /// <summary>
        ///Method GetBackupNumber ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual int GetBackupNumber(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetBackupNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This returns an int directly.
            int retVal = this.ocx.GetBackupNumber(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetProductCode ( [in]LONG dwMachineNumber, [in,out]CSTRING* lpszProductCode).
        ///</summary>
        public virtual bool GetProductCode(int dwMachineNumber, out string lpszProductCode) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetProductCode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // lpszProductCode is out and needs no prior value.
            bool retVal = this.ocx.GetProductCode(dwMachineNumber, out lpszProductCode);
            return retVal;
        }
        
        /// <summary>
        ///Method GetFirmwareVersion ( [in]LONG dwMachineNumber, [in,out]CSTRING* strVersion).
        ///</summary>
        public virtual bool GetFirmwareVersion(int dwMachineNumber, ref string strVersion) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetFirmwareVersion", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // strVersion is ref, so it must be initialised.
            bool retVal = this.ocx.GetFirmwareVersion(dwMachineNumber, ref strVersion);
            return retVal;
        }
        
        /// <summary>
        ///Method GetSDKVersion ( [in,out]CSTRING* strVersion).
        ///</summary>
        public virtual bool GetSDKVersion(ref string strVersion) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSDKVersion", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no machine number, and strVersion is ref.
            bool retVal = this.ocx.GetSDKVersion(ref strVersion);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearGLog ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearGLog(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearGLog", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ClearGLog(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetFPTempLength ( [in,out]BYTE* dwEnrollData).
        ///</summary>
        public virtual int GetFPTempLength(ref byte dwEnrollData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetFPTempLength", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwEnrollData is a ref byte pointing at the start of a caller buffer. The int result
            // is returned unchanged.
            int retVal = this.ocx.GetFPTempLength(ref dwEnrollData);
            return retVal;
        }
        
        /// <summary>
        ///Method Connect_Com ( [in]LONG comPort, [in]LONG machineNumber, [in]LONG baudRate).
        ///</summary>
        public virtual bool Connect_Com(int comPort, int machineNumber, int baudRate) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Connect_Com", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The three ints go in the order comPort, machineNumber, baudRate, and a swap still
            // compiles.
            bool retVal = this.ocx.Connect_Com(comPort, machineNumber, baudRate);
            return retVal;
        }
        
        /// <summary>
        ///Method Connect_Net ( [in]CSTRING iPAdd, [in]LONG port).
        ///</summary>
        public virtual bool Connect_Net(string iPAdd, int port) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Connect_Net", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The address string and port go through unchanged. The wrapper does no parsing of the
            // address.
            bool retVal = this.ocx.Connect_Net(iPAdd, port);
            return retVal;
        }
        
        /// <summary>
        ///Method Disconnect ().
        ///</summary>
        public virtual void Disconnect() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Disconnect", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This call is void on both sides, with no result and no ref arguments, so only an
            // exception signals trouble.
            this.ocx.Disconnect();
        }
        
        /// <summary>
        ///Method SetUserInfo ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]CSTRING name, [in]CSTRING password, [in]LONG privilege, [in]BOOL enabled).
        ///</summary>
        public virtual bool SetUserInfo(int dwMachineNumber, int dwEnrollNumber, string name, string password, int privilege, bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetUserInfo(dwMachineNumber, dwEnrollNumber, name, password, privilege, enabled);
            // The enrollment number is an int here, while SSR_SetUserInfo takes a string.
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserInfo ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]CSTRING* name, [in,out]CSTRING* password, [in,out]LONG* privilege, [in,out]BOOL* enabled).
        ///</summary>
        public virtual bool GetUserInfo(int dwMachineNumber, int dwEnrollNumber, ref string name, ref string password, ref int privilege, ref bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetUserInfo(dwMachineNumber, dwEnrollNumber, ref name, ref password, ref privilege, ref enabled);
            // name, password, privilege and enabled are ref and must be initialised.
            return retVal;
        }
        
        /// <summary>
        ///Method SetDeviceIP ( [in]LONG dwMachineNumber, [in]CSTRING iPAddr).
        ///</summary>
        public virtual bool SetDeviceIP(int dwMachineNumber, string iPAddr) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDeviceIP", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetDeviceIP(dwMachineNumber, iPAddr);
            // iPAddr is forwarded as given.
            return retVal;
        }
        
        /// <summary>
        ///Method GetDeviceIP ( [in]LONG dwMachineNumber, [in,out]CSTRING* iPAddr).
        ///</summary>
        public virtual bool GetDeviceIP(int dwMachineNumber, ref string iPAddr) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDeviceIP", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetDeviceIP(dwMachineNumber, ref iPAddr);
            // iPAddr is a ref string output.
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserTmp ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwFingerIndex, [in,out,size_is()]BYTE* tmpData, [in,out]LONG* tmpLength).
        ///</summary>
        public virtual bool GetUserTmp(int dwMachineNumber, int dwEnrollNumber, int dwFingerIndex, ref byte tmpData, ref int tmpLength) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserTmp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetUserTmp(dwMachineNumber, dwEnrollNumber, dwFingerIndex, ref tmpData, ref tmpLength);
            // tmpData references the first byte of a caller buffer, and tmpLength is ref.
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserTmp ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwFingerIndex, [in,out,size_is()]BYTE* tmpData).
        ///</summary>
        public virtual bool SetUserTmp(int dwMachineNumber, int dwEnrollNumber, int dwFingerIndex, ref byte tmpData) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserTmp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetUserTmp(dwMachineNumber, dwEnrollNumber, dwFingerIndex, ref tmpData);
            // tmpData is the start of a buffer whose length the wrapper does not check.
            return retVal;
        }
        
        /// <summary>
        ///Method GetAllUserInfo ( [in]LONG dwMachineNumber, [in,out]LONG* dwEnrollNumber, [in,out]CSTRING* name, [in,out]CSTRING* password, [in,out]LONG* privilege, [in,out]BOOL* enabled).
        ///</summary>
        public virtual bool GetAllUserInfo(int dwMachineNumber, ref int dwEnrollNumber, ref string name, ref string password, ref int privilege, ref bool enabled) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetAllUserInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetAllUserInfo(dwMachineNumber, ref dwEnrollNumber, ref name, ref password, ref privilege, ref enabled);
            // dwEnrollNumber and the four values after it are ref, so each must be initialised.
            return retVal;
        }
        
        /// <summary>
        ///Method DelUserTmp ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwFingerIndex).
        ///</summary>
        public virtual bool DelUserTmp(int dwMachineNumber, int dwEnrollNumber, int dwFingerIndex) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DelUserTmp", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.DelUserTmp(dwMachineNumber, dwEnrollNumber, dwFingerIndex);
            // This is a three-int passthrough.
            return retVal;
        }
        
        /// <summary>
        ///Method RefreshData ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool RefreshData(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("RefreshData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.RefreshData(dwMachineNumber);
            // This method takes only the machine number.
            return retVal;
        }
        
        /// <summary>
        ///Method FPTempConvert ( [in,out,size_is()]BYTE* tmpData1, [in,out,size_is()]BYTE* tmpData2, [in,out]LONG* size).
        ///</summary>
        public virtual bool FPTempConvert(ref byte tmpData1, ref byte tmpData2, ref int size) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("FPTempConvert", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.FPTempConvert(ref tmpData1, ref tmpData2, ref size);
            // Two ref byte buffers and a ref size are used, as in FPTempConvertNew.
            return retVal;
        }
        
        /// <summary>
        ///Method SetCommPassword ( [in]LONG commKey).
        ///</summary>
        public virtual bool SetCommPassword(int commKey) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetCommPassword", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetCommPassword(commKey);
            // commKey goes in by value, with no machine number.
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserGroup ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]LONG* userGrp).
        ///</summary>
        public virtual bool GetUserGroup(int dwMachineNumber, int dwEnrollNumber, ref int userGrp) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserGroup", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetUserGroup(dwMachineNumber, dwEnrollNumber, ref userGrp);
            // userGrp is a ref int output.
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserGroup ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG userGrp).
        ///</summary>
        public virtual bool SetUserGroup(int dwMachineNumber, int dwEnrollNumber, int userGrp) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserGroup", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetUserGroup(dwMachineNumber, dwEnrollNumber, userGrp);
            // userGrp goes in by value.
            return retVal;
        }
        
        /// <summary>
        ///Method GetTZInfo ( [in]LONG dwMachineNumber, [in]LONG tZIndex, [in,out]CSTRING* tZ).
        ///</summary>
        public virtual bool GetTZInfo(int dwMachineNumber, int tZIndex, ref string tZ) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetTZInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetTZInfo(dwMachineNumber, tZIndex, ref tZ);
            // tZ is a ref string output.
            return retVal;
        }
        
        /// <summary>
        ///Method SetTZInfo ( [in]LONG dwMachineNumber, [in]LONG tZIndex, [in]CSTRING tZ).
        ///</summary>
        public virtual bool SetTZInfo(int dwMachineNumber, int tZIndex, string tZ) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetTZInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetTZInfo(dwMachineNumber, tZIndex, tZ);
            // tZ goes in by value.
            return retVal;
        }
        
        /// <summary>
        ///Method GetUnlockGroups ( [in]LONG dwMachineNumber, [in,out]CSTRING* grps).
        ///</summary>
        public virtual bool GetUnlockGroups(int dwMachineNumber, ref string grps) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUnlockGroups", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetUnlockGroups(dwMachineNumber, ref grps);
            // grps is read back through ref.
            return retVal;
        }
        
        /// <summary>
        ///Method SetUnlockGroups ( [in]LONG dwMachineNumber, [in]CSTRING grps).
        ///</summary>
        public virtual bool SetUnlockGroups(int dwMachineNumber, string grps) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUnlockGroups", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetUnlockGroups(dwMachineNumber, grps);
            // grps is forwarded as given.
            return retVal;
        }
        
        /// <summary>
        ///Method GetGroupTZs ( [in]LONG dwMachineNumber, [in]LONG groupIndex, [in,out]LONG* tZs).
        ///</summary>
        public virtual bool GetGroupTZs(int dwMachineNumber, int groupIndex, ref int tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetGroupTZs", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetGroupTZs(dwMachineNumber, groupIndex, ref tZs);
            // tZs is a ref int output.
            return retVal;
        }
        
        /// <summary>
        ///Method SetGroupTZs ( [in]LONG dwMachineNumber, [in]LONG groupIndex, [in,out]LONG* tZs).
        ///</summary>
        public virtual bool SetGroupTZs(int dwMachineNumber, int groupIndex, ref int tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetGroupTZs", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetGroupTZs(dwMachineNumber, groupIndex, ref tZs);
            // tZs is ref even though this is a setter, so the variable must be initialised and may
            // come back changed.
            return retVal;
        }
        
        /// <summary>
        ///Method GetUserTZs ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]LONG* tZs).
        ///</summary>
        public virtual bool GetUserTZs(int dwMachineNumber, int dwEnrollNumber, ref int tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetUserTZs", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetUserTZs(dwMachineNumber, dwEnrollNumber, ref tZs);
            // tZs comes back through ref.
            return retVal;
        }
        
        /// <summary>
        ///Method SetUserTZs ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in,out]LONG* tZs).
        ///</summary>
        public virtual bool SetUserTZs(int dwMachineNumber, int dwEnrollNumber, ref int tZs) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetUserTZs", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetUserTZs(dwMachineNumber, dwEnrollNumber, ref tZs);
            // As with SetGroupTZs, tZs is ref in this setter.
            return retVal;
        }
        
        /// <summary>
        ///Method ACUnlock ( [in]LONG dwMachineNumber, [in]LONG delay).
        ///</summary>
        public virtual bool ACUnlock(int dwMachineNumber, int delay) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ACUnlock", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ACUnlock(dwMachineNumber, delay);
            // delay goes in by value.
            return retVal;
        }
        
        /// <summary>
        ///Method GetACFun ( [in,out]LONG* aCFun).
        ///</summary>
        public virtual bool GetACFun(ref int aCFun) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetACFun", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetACFun(ref aCFun);
            // This method takes no machine number, and aCFun is ref.
            return retVal;
        }
        
        /// <summary>
        ///Method ClearAdministrators ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearAdministrators(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearAdministrators", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ClearAdministrators(dwMachineNumber);
            // This method takes only the machine number.
            return retVal;
        }
        
        /// <summary>
        ///Method DeleteEnrollData ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber).
        ///</summary>
        public virtual bool DeleteEnrollData(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DeleteEnrollData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.DeleteEnrollData(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber);
            // All four ints go in by value, in order.
            return retVal;
        }
        
        /// <summary>
        ///Method ReadSuperLogData ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadSuperLogData(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadSuperLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ReadSuperLogData(dwMachineNumber);
            // This is a machine-number-only passthrough.
            return retVal;
        }
        
        /// <summary>
        ///Method ReadAllSLogData ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadAllSLogData(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAllSLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ReadAllSLogData(dwMachineNumber);
            // This has the same shape as ReadSuperLogData.
            return retVal;
        }
        
        /// <summary>
        ///Method ReadGeneralLogData ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadGeneralLogData(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadGeneralLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ReadGeneralLogData(dwMachineNumber);
            // This method takes only the machine number.
            return retVal;
        }
        
        /// <summary>
        ///Method ReadAllGLogData ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadAllGLogData(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAllGLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ReadAllGLogData(dwMachineNumber);
            // This has the same shape as ReadGeneralLogData.
            return retVal;
        }
        
        /// <summary>
        ///Method EnableUser ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber, [in]BOOL bFlag).
        ///</summary>
        public virtual bool EnableUser(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber, bool bFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableUser", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.EnableUser(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber, bFlag);
            // This takes four ints and a bool, all by value.
            return retVal;
        }
        
        /// <summary>
        ///Method EnableDevice ( [in]LONG dwMachineNumber, [in]BOOL bFlag).
        ///</summary>
        public virtual bool EnableDevice(int dwMachineNumber, bool bFlag) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("EnableDevice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.EnableDevice(dwMachineNumber, bFlag);
            // bFlag is a bool passed in by value.
            return retVal;
        }
        
        /// <summary>
        ///Method GetDeviceStatus ( [in]LONG dwMachineNumber, [in]LONG dwStatus, [in,out]LONG* dwValue).
        ///</summary>
        public virtual bool GetDeviceStatus(int dwMachineNumber, int dwStatus, ref int dwValue) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDeviceStatus", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetDeviceStatus(dwMachineNumber, dwStatus, ref dwValue);
            // dwValue is ref, so the caller's value goes in and the control's comes back.
            return retVal;
        }
        
        /// <summary>
        ///Method GetDeviceInfo ( [in]LONG dwMachineNumber, [in]LONG dwInfo, [in,out]LONG* dwValue).
        ///</summary>
        public virtual bool GetDeviceInfo(int dwMachineNumber, int dwInfo, ref int dwValue) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDeviceInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetDeviceInfo(dwMachineNumber, dwInfo, ref dwValue);
            // This has the same shape as GetDeviceStatus, with dwInfo selecting the item.
            return retVal;
        }
        
        /// <summary>
        ///Method SetDeviceInfo ( [in]LONG dwMachineNumber, [in]LONG dwInfo, [in]LONG dwValue).
        ///</summary>
        public virtual bool SetDeviceInfo(int dwMachineNumber, int dwInfo, int dwValue) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDeviceInfo", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetDeviceInfo(dwMachineNumber, dwInfo, dwValue);
            // dwValue goes in by value here.
            return retVal;
        }
        
        /// <summary>
        ///Method SetDeviceTime ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool SetDeviceTime(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetDeviceTime", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetDeviceTime(dwMachineNumber);
            // Only the machine number is passed. No time value goes from the caller into this
            // call.
            return retVal;
        }
        
        /// <summary>
        ///Method PowerOnAllDevice ().
        ///</summary>
        public virtual void PowerOnAllDevice() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PowerOnAllDevice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes no arguments and returns no result.
            this.ocx.PowerOnAllDevice();
        }
        
        /// <summary>
        ///Method PowerOffDevice ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool PowerOffDevice(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("PowerOffDevice", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.PowerOffDevice(dwMachineNumber);
            // This method takes only the machine number.
            return retVal;
        }
        
        /// <summary>
        ///Method ModifyPrivilege ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber, [in]LONG dwMachinePrivilege).
        ///</summary>
        public virtual bool ModifyPrivilege(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber, int dwMachinePrivilege) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ModifyPrivilege", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.ModifyPrivilege(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber, dwMachinePrivilege);
            // The five ints go in by value, in order.
            return retVal;
        }
        
        /// <summary>
        ///Method GetLastError ( [in,out]LONG* dwErrorCode).
        ///</summary>
        public virtual void GetLastError(ref int dwErrorCode) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetLastError", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method is void, so the error code arrives only through the ref argument.
            this.ocx.GetLastError(ref dwErrorCode);
        }
        
        /// <summary>
        ///Method GetEnrollData ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber, [in,out]LONG* dwMachinePrivilege, [in,out]LONG* dwEnrollData, [in,out]LONG* dwPassWord).
        ///</summary>
        public virtual bool GetEnrollData(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber, ref int dwMachinePrivilege, ref int dwEnrollData, ref int dwPassWord) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetEnrollData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.GetEnrollData(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber, ref dwMachinePrivilege, ref dwEnrollData, ref dwPassWord);
            // The three values after dwBackupNumber are ref outputs.
            return retVal;
        }
        
        /// <summary>
        ///Method SetEnrollData ( [in]LONG dwMachineNumber, [in]LONG dwEnrollNumber, [in]LONG dwEMachineNumber, [in]LONG dwBackupNumber, [in]LONG dwMachinePrivilege, [in,out]LONG* dwEnrollData, [in]LONG dwPassWord).
        ///</summary>
        public virtual bool SetEnrollData(int dwMachineNumber, int dwEnrollNumber, int dwEMachineNumber, int dwBackupNumber, int dwMachinePrivilege, ref int dwEnrollData, int dwPassWord) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("SetEnrollData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool retVal = this.ocx.SetEnrollData(dwMachineNumber, dwEnrollNumber, dwEMachineNumber, dwBackupNumber, dwMachinePrivilege, ref dwEnrollData, dwPassWord);
            // dwEnrollData is ref, although the other enrollment values go in by value.
            return retVal;
        }
        
        /// <summary>
        ///Method GetDeviceTime ( [in]LONG dwMachineNumber, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute, [in,out]LONG* dwSecond).
        ///</summary>
        public virtual bool GetDeviceTime(int dwMachineNumber, ref int dwYear, ref int dwMonth, ref int dwDay, ref int dwHour, ref int dwMinute, ref int dwSecond) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetDeviceTime", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The six time parts come back by ref, in Year to Second order.
            bool retVal = this.ocx.GetDeviceTime(dwMachineNumber, ref dwYear, ref dwMonth, ref dwDay, ref dwHour, ref dwMinute, ref dwSecond);
            return retVal;
        }
        
        /// <summary>
        ///Method GetGeneralLogData ( [in]LONG dwMachineNumber, [in,out]LONG* dwTMachineNumber, [in,out]LONG* dwEnrollNumber, [in,out]LONG* dwEMachineNumber, [in,out]LONG* dwVerifyMode, [in,out]LONG* dwInOutMode, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute).
        ///</summary>
        public virtual bool GetGeneralLogData(int dwMachineNumber, ref int dwTMachineNumber, ref int dwEnrollNumber, ref int dwEMachineNumber, ref int dwVerifyMode, ref int dwInOutMode, ref int dwYear, ref int dwMonth, ref int dwDay, ref int dwHour, ref int dwMinute) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetGeneralLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Ten ref ints follow the machine number. The time parts stop at dwMinute, with no
            // second.
            bool retVal = this.ocx.GetGeneralLogData(dwMachineNumber, ref dwTMachineNumber, ref dwEnrollNumber, ref dwEMachineNumber, ref dwVerifyMode, ref dwInOutMode, ref dwYear, ref dwMonth, ref dwDay, ref dwHour, ref dwMinute);
            return retVal;
        }
        
        /// <summary>
        ///Method GetSuperLogData ( [in]LONG dwMachineNumber, [in,out]LONG* dwTMachineNumber, [in,out]LONG* dwSEnrollNumber, [in,out]LONG* dwBackupNumber, [in,out]LONG* dwSuperAdmin, [in,out]LONG* dwSO, [in,out]LONG* dwManipulation, [in,out]LONG* dwBackupData, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute).
        ///</summary>
        public virtual bool GetSuperLogData(int dwMachineNumber, ref int dwTMachineNumber, ref int dwSEnrollNumber, ref int dwBackupNumber, ref int dwSuperAdmin, ref int dwSO, ref int dwManipulation, ref int dwBackupData, ref int dwYear, ref int dwMonth, ref int dwDay, ref int dwHour, ref int dwMinute) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSuperLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Twelve ref ints follow the machine number, each needing a prior value.
            bool retVal = this.ocx.GetSuperLogData(dwMachineNumber, ref dwTMachineNumber, ref dwSEnrollNumber, ref dwBackupNumber, ref dwSuperAdmin, ref dwSO, ref dwManipulation, ref dwBackupData, ref dwYear, ref dwMonth, ref dwDay, ref dwHour, ref dwMinute);
            return retVal;
        }
        
        /// <summary>
        ///Method GetAllSLogData ( [in]LONG dwMachineNumber, [in,out]LONG* dwTMachineNumber, [in,out]LONG* dwSEnrollNumber, [in,out]LONG* dwBackupNumber, [in,out]LONG* dwSuperAdmin, [in,out]LONG* dwSO, [in,out]LONG* dwManipulation, [in,out]LONG* dwBackupData, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute).
        ///</summary>
        public virtual bool GetAllSLogData(int dwMachineNumber, ref int dwTMachineNumber, ref int dwSEnrollNumber, ref int dwBackupNumber, ref int dwSuperAdmin, ref int dwSO, ref int dwManipulation, ref int dwBackupData, ref int dwYear, ref int dwMonth, ref int dwDay, ref int dwHour, ref int dwMinute) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetAllSLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This takes the same twelve ref outputs as GetSuperLogData.
            bool retVal = this.ocx.GetAllSLogData(dwMachineNumber, ref dwTMachineNumber, ref dwSEnrollNumber, ref dwBackupNumber, ref dwSuperAdmin, ref dwSO, ref dwManipulation, ref dwBackupData, ref dwYear, ref dwMonth, ref dwDay, ref dwHour, ref dwMinute);
            return retVal;
        }
        
        /// <summary>
        ///Method GetAllGLogData ( [in]LONG dwMachineNumber, [in,out]LONG* dwTMachineNumber, [in,out]LONG* dwEnrollNumber, [in,out]LONG* dwEMachineNumber, [in,out]LONG* dwVerifyMode, [in,out]LONG* dwInOutMode, [in,out]LONG* dwYear, [in,out]LONG* dwMonth, [in,out]LONG* dwDay, [in,out]LONG* dwHour, [in,out]LONG* dwMinute).
        ///</summary>
        public virtual bool GetAllGLogData(int dwMachineNumber, ref int dwTMachineNumber, ref int dwEnrollNumber, ref int dwEMachineNumber, ref int dwVerifyMode, ref int dwInOutMode, ref int dwYear, ref int dwMonth, ref int dwDay, ref int dwHour, ref int dwMinute) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetAllGLogData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This takes the same ten ref outputs as GetGeneralLogData.
            bool retVal = this.ocx.GetAllGLogData(dwMachineNumber, ref dwTMachineNumber, ref dwEnrollNumber, ref dwEMachineNumber, ref dwVerifyMode, ref dwInOutMode, ref dwYear, ref dwMonth, ref dwDay, ref dwHour, ref dwMinute);
            return retVal;
        }
        
        /// <summary>
        ///Method ConvertPassword ( [in]LONG dwSrcPSW, [in,out]LONG* dwDestPSW, [in]LONG dwLength).
        ///</summary>
        public virtual void ConvertPassword(int dwSrcPSW, ref int dwDestPSW, int dwLength) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ConvertPassword", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method is void: dwDestPSW carries the result back by ref, while dwSrcPSW and
            // dwLength go in by value.
            this.ocx.ConvertPassword(dwSrcPSW, ref dwDestPSW, dwLength);
        }
        
        /// <summary>
        ///Method ReadAllUserID ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ReadAllUserID(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ReadAllUserID", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This method takes only the machine number.
            bool retVal = this.ocx.ReadAllUserID(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method GetAllUserID ( [in]LONG dwMachineNumber, [in,out]LONG* dwEnrollNumber, [in,out]LONG* dwEMachineNumber, [in,out]LONG* dwBackupNumber, [in,out]LONG* dwMachinePrivilege, [in,out]LONG* dwEnable).
        ///</summary>
        public virtual bool GetAllUserID(int dwMachineNumber, ref int dwEnrollNumber, ref int dwEMachineNumber, ref int dwBackupNumber, ref int dwMachinePrivilege, ref int dwEnable) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetAllUserID", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Five ref outputs follow the machine number.
            bool retVal = this.ocx.GetAllUserID(dwMachineNumber, ref dwEnrollNumber, ref dwEMachineNumber, ref dwBackupNumber, ref dwMachinePrivilege, ref dwEnable);
            return retVal;
        }
        
        /// <summary>
        ///Method GetSerialNumber ( [in]LONG dwMachineNumber, [in,out]CSTRING* dwSerialNumber).
        ///</summary>
        public virtual bool GetSerialNumber(int dwMachineNumber, out string dwSerialNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("GetSerialNumber", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // dwSerialNumber is out and needs no prior value.
            bool retVal = this.ocx.GetSerialNumber(dwMachineNumber, out dwSerialNumber);
            return retVal;
        }
        
        /// <summary>
        ///Method ClearKeeperData ( [in]LONG dwMachineNumber).
        ///</summary>
        public virtual bool ClearKeeperData(int dwMachineNumber) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClearKeeperData", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // This is the last forwarding method and follows the same check-then-forward pattern.
            bool retVal = this.ocx.ClearKeeperData(dwMachineNumber);
            return retVal;
        }
        
        /// <summary>
        ///Called by the base class to create an event sink.
        ///</summary>
        protected override void CreateSink() {
            // Any exception in this block is caught and discarded. A failed connection therefore
            // leaves events silently unconnected, and no error reaches the caller.
            try {
                // The sink is built first because the ConnectionPointCookie constructor needs it
                // as the object to register.
                this.eventMulticaster = new AxCZKEMEventMulticaster(this);
                // ConnectionPointCookie finds the _IZKEMEvents connection point on ocx and
                // attaches the sink to it. If it throws, cookie stays null and the catch below
                // hides the failure.
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, eventMulticaster, typeof(zkemkeeper._IZKEMEvents));
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        ///Called by the base class to detach an event sink.
        ///</summary>
        protected override void DetachSink() {
            // The catch absorbs any exception from Disconnect, including the one thrown when
            // cookie is still null.
            try {
                // Disconnect releases the connection made in CreateSink.
                this.cookie.Disconnect();
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        ///Called by the base class to attach to the ActiveX control.
        ///</summary>
        protected override void AttachInterfaces() {
            // Any exception from the cast is caught, and ocx then keeps the instance the
            // constructor created.
            try {
                // The cast to IZKEM throws if the returned object lacks that interface. A null
                // from GetOcx casts to null and would make every forwarding member throw
                // InvalidActiveXStateException.
                this.ocx = ((zkemkeeper.IZKEM)(this.GetOcx()));
            }
            catch (System.Exception ) {
            }
        }

        /// <summary>
        /// Within this class, only these internal raise methods invoke the delegate fields. sender
        /// and e pass straight through to the handlers.
        /// </summary>
        internal void RaiseOnOnAttTransaction(object sender, _IZKEMEvents_OnAttTransactionEvent e) {
            // A null field means no subscribers, so the event is dropped silently.
            if ((this._IZKEMEvents_OnAttTransactionEvent != null)) {
                // The handlers run in subscription order. An exception from one handler propagates
                // to the caller and stops the handlers after it.
                this._IZKEMEvents_OnAttTransactionEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raise method follows the same pattern for OnKeyPress.
        /// </summary>
        internal void RaiseOnOnKeyPress(object sender, _IZKEMEvents_OnKeyPressEvent e) {
            // The field is read here without the lock the accessors take.
            if ((this._IZKEMEvents_OnKeyPressEvent != null)) {
                this._IZKEMEvents_OnKeyPressEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnEnrollFinger only; OnEnrollFingerEx has its own method.
        /// </summary>
        internal void RaiseOnOnEnrollFinger(object sender, _IZKEMEvents_OnEnrollFingerEvent e) {
            if ((this._IZKEMEvents_OnEnrollFingerEvent != null)) {
                this._IZKEMEvents_OnEnrollFingerEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnNewUser with the caller's argument object.
        /// </summary>
        internal void RaiseOnOnNewUser(object sender, _IZKEMEvents_OnNewUserEvent e) {
            if ((this._IZKEMEvents_OnNewUserEvent != null)) {
                this._IZKEMEvents_OnNewUserEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnEMData.
        /// </summary>
        internal void RaiseOnOnEMData(object sender, _IZKEMEvents_OnEMDataEvent e) {
            if ((this._IZKEMEvents_OnEMDataEvent != null)) {
                this._IZKEMEvents_OnEMDataEvent(sender, e);
            }
        }
        
        /// <summary>
        /// The EventArgs instance passed in reaches every handler unchanged.
        /// </summary>
        internal void RaiseOnOnConnected(object sender, System.EventArgs e) {
            if ((this._IZKEMEvents_OnConnectedEvent != null)) {
                this._IZKEMEvents_OnConnectedEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnDisConnected, which is separate from OnConnected.
        /// </summary>
        internal void RaiseOnOnDisConnected(object sender, System.EventArgs e) {
            if ((this._IZKEMEvents_OnDisConnectedEvent != null)) {
                this._IZKEMEvents_OnDisConnectedEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnFinger with plain EventArgs.
        /// </summary>
        internal void RaiseOnOnFinger(object sender, System.EventArgs e) {
            if ((this._IZKEMEvents_OnFingerEvent != null)) {
                this._IZKEMEvents_OnFingerEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnVerify.
        /// </summary>
        internal void RaiseOnOnVerify(object sender, _IZKEMEvents_OnVerifyEvent e) {
            if ((this._IZKEMEvents_OnVerifyEvent != null)) {
                this._IZKEMEvents_OnVerifyEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnFingerFeature.
        /// </summary>
        internal void RaiseOnOnFingerFeature(object sender, _IZKEMEvents_OnFingerFeatureEvent e) {
            if ((this._IZKEMEvents_OnFingerFeatureEvent != null)) {
                this._IZKEMEvents_OnFingerFeatureEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnHIDNum.
        /// </summary>
        internal void RaiseOnOnHIDNum(object sender, _IZKEMEvents_OnHIDNumEvent e) {
            if ((this._IZKEMEvents_OnHIDNumEvent != null)) {
                this._IZKEMEvents_OnHIDNumEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnDoor.
        /// </summary>
        internal void RaiseOnOnDoor(object sender, _IZKEMEvents_OnDoorEvent e) {
            if ((this._IZKEMEvents_OnDoorEvent != null)) {
                this._IZKEMEvents_OnDoorEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnAlarm.
        /// </summary>
        internal void RaiseOnOnAlarm(object sender, _IZKEMEvents_OnAlarmEvent e) {
            if ((this._IZKEMEvents_OnAlarmEvent != null)) {
                this._IZKEMEvents_OnAlarmEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnWriteCard.
        /// </summary>
        internal void RaiseOnOnWriteCard(object sender, _IZKEMEvents_OnWriteCardEvent e) {
            if ((this._IZKEMEvents_OnWriteCardEvent != null)) {
                this._IZKEMEvents_OnWriteCardEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnEmptyCard.
        /// </summary>
        internal void RaiseOnOnEmptyCard(object sender, _IZKEMEvents_OnEmptyCardEvent e) {
            if ((this._IZKEMEvents_OnEmptyCardEvent != null)) {
                this._IZKEMEvents_OnEmptyCardEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnDeleteTemplate.
        /// </summary>
        internal void RaiseOnOnDeleteTemplate(object sender, _IZKEMEvents_OnDeleteTemplateEvent e) {
            if ((this._IZKEMEvents_OnDeleteTemplateEvent != null)) {
                this._IZKEMEvents_OnDeleteTemplateEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnAttTransactionEx only; OnAttTransaction subscribers are not called.
        /// </summary>
        internal void RaiseOnOnAttTransactionEx(object sender, _IZKEMEvents_OnAttTransactionExEvent e) {
            if ((this._IZKEMEvents_OnAttTransactionExEvent != null)) {
                this._IZKEMEvents_OnAttTransactionExEvent(sender, e);
            }
        }
        
        /// <summary>
        /// This raises OnEnrollFingerEx, the last of the eighteen raise methods.
        /// </summary>
        internal void RaiseOnOnEnrollFingerEx(object sender, _IZKEMEvents_OnEnrollFingerExEvent e) {
            if ((this._IZKEMEvents_OnEnrollFingerExEvent != null)) {
                this._IZKEMEvents_OnEnrollFingerExEvent(sender, e);
            }
        }
    }
}
