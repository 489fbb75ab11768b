Option Explicit On

''' <summary>
''' Translates one statement of the CRSql80 dialect into the SQL of a database class: 0 for DAO
''' (Access), Constantes.INFORMIX, Constantes.ORACLE, or any other for JOIN ... ON.
''' </summary>
Public Class CRSQLTradutor

    Public ReadOnly Property CodErro As Integer
        Get
            Return ERRO.CodErro
        End Get
    End Property

    Public ReadOnly Property MsgErro As String
        Get
            Return ERRO.MsgErro
        End Get
    End Property

    ''' <summary>
    ''' Returns the translation, or "" with the error left in CodErro and MsgErro. pEsquema is
    ''' written before each table name ("VENDAS." say, or "").
    ''' </summary>
    Public Function CR_fTraduz(ByVal pTexto As String, ByVal pDbClasse As Short, ByVal pEsquema As String) As String
        CR_iDbClasse = pDbClasse
        CR_sDBEsquema = pEsquema

        CR_sSQLSaida = ""
        CR_sJCond = ""
        CR_sWCond = ""
        CR_sOrCampoNull = ""
        CR_fJoin = False
        CR_iEscopo = 0
        CR_iSP = -1
        CR_iSPTopo = -1
        ReDim TBSIMB(0)
        CR_iTSPtr = -1
        ERRO.CodErro = 0
        ERRO.MsgErro = ""
        CR_sTexto = pTexto
        CR_iPosTexto = 0
        CR_iLinha = 1

        CR_sCarregaTokens()
        CR_sCarregaPalReservadas()
        Try
            If CR_fLexico() Then
                PR_SQL()
                Return CR_sSQLSaida
            End If
        Catch When Err.Number = 5017
        End Try
        Return ""
    End Function

End Class
