' Stand-in for CRLib80, which is not to be had: the formatting routines that CRSql80 calls,
' written from their callers.

Public Class CRBiblioteca

    ''' <summary>
    ''' A number with a decimal comma as an SQL number: "1.234,56" gives 1234.56.
    ''' </summary>
    Public Function CR_fDesformatVlr(ByVal pValor As String) As String
        Return Replace(Replace(Trim(pValor), ".", ""), ",", ".")
    End Function

    ''' <summary>
    ''' Text made safe inside '...': each single quote is doubled.
    ''' </summary>
    Public Function CR_fCheckTexto(ByVal pTexto As String) As String
        Return Replace(pTexto, "'", "''")
    End Function

    ''' <summary>
    ''' A d/m/y date as the date literal of the database class.
    ''' </summary>
    Public Function CR_fFormatData(ByVal pData As String, ByVal pDbClasse As Short) As String
        Dim vPartes() As String = Split(pData, "/")
        Return CR_fLiteralData(New Date(CInt(vPartes(2)), CInt(vPartes(1)), CInt(vPartes(0))), pDbClasse)
    End Function

    ''' <summary>
    ''' As CR_fFormatData, for INSERT and UPDATE values, where an empty pData is today's date.
    ''' No caller gives a pFormato.
    ''' </summary>
    Public Function CR_fFormatDataEdit(ByVal pData As String, ByVal pDbClasse As Short, ByVal pFormato As String) As String
        If pData = "" Then
            Return CR_fLiteralData(Today, pDbClasse)
        End If
        Return CR_fFormatData(pData, pDbClasse)
    End Function

    Private Function CR_fLiteralData(ByVal pData As Date, ByVal pDbClasse As Short) As String
        Select Case pDbClasse
            Case 0
                Return "#" & pData.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "#"
            Case Constantes.ORACLE
                Return "TO_DATE('" & pData.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "','DD/MM/YYYY')"
            Case Constantes.INFORMIX
                Return "'" & pData.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) & "'"
            Case Else
                Return "'" & pData.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Select
    End Function

End Class
