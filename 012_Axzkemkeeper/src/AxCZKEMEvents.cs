// The rest of the AxImp output for zkemkeeper that AxInterop.zkemkeeper.cs names but does not
// hold: the event-handler delegates and event-data classes of the wrapper's events, and the sink object that
// AxCZKEM.CreateSink connects to the control's _IZKEMEvents source. Under Mono no ActiveX control is hosted and
// the stand-in zkemkeeper.CZKEM (stubs/zkemkeeper) raises no events, so the event-data classes carry no fields
// and the sink forwards nothing.
namespace Axzkemkeeper {

    public delegate void _IZKEMEvents_OnAttTransactionEventHandler(object sender, _IZKEMEvents_OnAttTransactionEvent e);

    public class _IZKEMEvents_OnAttTransactionEvent {
    }

    public delegate void _IZKEMEvents_OnKeyPressEventHandler(object sender, _IZKEMEvents_OnKeyPressEvent e);

    public class _IZKEMEvents_OnKeyPressEvent {
    }

    public delegate void _IZKEMEvents_OnEnrollFingerEventHandler(object sender, _IZKEMEvents_OnEnrollFingerEvent e);

    public class _IZKEMEvents_OnEnrollFingerEvent {
    }

    public delegate void _IZKEMEvents_OnNewUserEventHandler(object sender, _IZKEMEvents_OnNewUserEvent e);

    public class _IZKEMEvents_OnNewUserEvent {
    }

    public delegate void _IZKEMEvents_OnEMDataEventHandler(object sender, _IZKEMEvents_OnEMDataEvent e);

    public class _IZKEMEvents_OnEMDataEvent {
    }

    public delegate void _IZKEMEvents_OnVerifyEventHandler(object sender, _IZKEMEvents_OnVerifyEvent e);

    public class _IZKEMEvents_OnVerifyEvent {
    }

    public delegate void _IZKEMEvents_OnFingerFeatureEventHandler(object sender, _IZKEMEvents_OnFingerFeatureEvent e);

    public class _IZKEMEvents_OnFingerFeatureEvent {
    }

    public delegate void _IZKEMEvents_OnHIDNumEventHandler(object sender, _IZKEMEvents_OnHIDNumEvent e);

    public class _IZKEMEvents_OnHIDNumEvent {
    }

    public delegate void _IZKEMEvents_OnDoorEventHandler(object sender, _IZKEMEvents_OnDoorEvent e);

    public class _IZKEMEvents_OnDoorEvent {
    }

    public delegate void _IZKEMEvents_OnAlarmEventHandler(object sender, _IZKEMEvents_OnAlarmEvent e);

    public class _IZKEMEvents_OnAlarmEvent {
    }

    public delegate void _IZKEMEvents_OnWriteCardEventHandler(object sender, _IZKEMEvents_OnWriteCardEvent e);

    public class _IZKEMEvents_OnWriteCardEvent {
    }

    public delegate void _IZKEMEvents_OnEmptyCardEventHandler(object sender, _IZKEMEvents_OnEmptyCardEvent e);

    public class _IZKEMEvents_OnEmptyCardEvent {
    }

    public delegate void _IZKEMEvents_OnDeleteTemplateEventHandler(object sender, _IZKEMEvents_OnDeleteTemplateEvent e);

    public class _IZKEMEvents_OnDeleteTemplateEvent {
    }

    public delegate void _IZKEMEvents_OnAttTransactionExEventHandler(object sender, _IZKEMEvents_OnAttTransactionExEvent e);

    public class _IZKEMEvents_OnAttTransactionExEvent {
    }

    public delegate void _IZKEMEvents_OnEnrollFingerExEventHandler(object sender, _IZKEMEvents_OnEnrollFingerExEvent e);

    public class _IZKEMEvents_OnEnrollFingerExEvent {
    }


    public class AxCZKEMEventMulticaster : zkemkeeper._IZKEMEvents {

        private AxCZKEM parent;

        public AxCZKEMEventMulticaster(AxCZKEM parent) {
            this.parent = parent;
        }
    }
}
