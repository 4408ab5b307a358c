' Stands in for the ADODB (ActiveX Data Objects) enumerations the program passes.
Namespace Global.ADODB
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockPessimistic = 2
    End Enum

    Public Enum AffectEnum
        adAffectCurrent = 1
        adAffectAll = 3
    End Enum
End Namespace
