' Stand-in for zkemkeeper._IZKEMEvents, the COM event interface of ZKTeco's clock-reader SDK. 012's
' AxCZKEMEventMulticaster names it; the stand-in CZKEM raises no events, so it declares no members.
Public Interface _IZKEMEvents
End Interface
