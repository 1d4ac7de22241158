Imports Garretor.QuintinVision

Namespace PLCAP

  
End Namespace
