Namespace PLCAP

End Namespace
