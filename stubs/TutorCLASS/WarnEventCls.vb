' Stand-in for TutorCLASS.WarnEventCls (Windows-only tutor helper); the program only declares variables of this type.
Public Class WarnEventCls
End Class
