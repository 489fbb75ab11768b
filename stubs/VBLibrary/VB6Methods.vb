' Stand-in for the VBLibrary migration runtime, which no registry serves: only the members
' that CRSql80 calls, each handing on to Microsoft.VisualBasic.

Public Module VB6ArrayMethods
    Public Function UBound6(ByVal pArray As Array, ByVal pDimensao As Integer) As Integer
        Return UBound(pArray, pDimensao)
    End Function
End Module

Public Module VB6Methods
    Public Function String6(ByVal pQtde As Integer, ByVal pCaracter As String) As String
        Return StrDup(pQtde, pCaracter)
    End Function

    Public Function Len6(ByVal pTexto As String) As Integer
        Return Len(pTexto)
    End Function
End Module
