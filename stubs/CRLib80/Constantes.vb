' Stand-in for CRLib80, which is not to be had: the database classes that CRSql80 tests.
' Class 0 is DAO (Access); any class other than these takes the generic JOIN ... ON path.

Public Module Constantes
    Public Const INFORMIX As Short = 1
    Public Const ORACLE As Short = 2
End Module
