Imports KT_Viewer.config


Namespace PLCAP
End Namespace
