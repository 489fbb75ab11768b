Option Explicit On

' Os módulos do tradutor guardam o estado em variáveis globais: todos os testes ficam nesta
' classe, que o xunit executa em sequência.
Public Class CRSQLTradutorTestes

    ''' <summary>
    ''' CR_fTraduz clears the error before each translation, so CodErro and MsgErro read right after
    ''' a call describe only that call.
    ''' </summary>
    Private ReadOnly oTradutor As New CRSQLTradutor

    ''' <summary>
    ''' NULL after a column marks the side of a join that may be missing. Against A.ID = B.CID NULL,
    ''' ORACLE yields A.ID=B.CID(+). INT 1 becomes the bare 1.
    ''' </summary>
    Private Const CR_sSelectJoin As String = "SELECT A.NOME, C.QTD FROM ((CLI A LEFT JOIN PED B ON A.ID = B.CID NULL) INNER JOIN ITEM C ON B.ID = C.PID) WHERE C.QTD > INT 1"

    <Fact>
    Public Sub Traduz_Select()
        ' Each typed constant is rewritten: TEXTO "O'Hara" gives 'O''Hara', DEC 12,50 gives 12.50,
        ' and DATA 25/12/2026 gives '2026-12-25' for class 3. A $ constant gives quoted text, #
        ' gives a number, and LIST ( ... ) gives a bare list. Tokens come out separated by spaces,
        ' after a leading space.
        Assert.Equal(" SELECT A.NOME , A.IDADE FROM  CLIENTE A WHERE A.NOME = 'O''Hara' AND A.IDADE > 30 AND A.SALDO >= 12.50 AND A.NASC < '2026-12-25' AND A.UF LIKE 'S%' AND A.IDADE BETWEEN 1 AND 9 AND A.UF IN ( 'SP' , 'RJ' ) AND A.ID IN ( SELECT B.CID FROM  PEDIDO B WHERE B.VALOR > 100 ) GROUP BY A.NOME , A.IDADE ORDER BY A.NOME DESC",
                     oTradutor.CR_fTraduz("SELECT A.NOME, A.IDADE FROM CLIENTE A WHERE A.NOME = TEXTO ""O'Hara"" AND A.IDADE > INT 30 AND A.SALDO >= DEC 12,50 AND A.NASC < DATA 25/12/2026 AND A.UF LIKE $""S%"" AND A.IDADE BETWEEN INT 1 AND INT 9 AND A.UF IN LIST ($SP, $""RJ"") AND A.ID IN (SELECT B.CID FROM PEDIDO B WHERE B.VALOR > # 100) GROUP BY A.NOME, A.IDADE ORDER BY A.NOME DESC", 3, ""))
    End Sub

    ' O esquema vai antes de cada tabela, também das ligadas por JOIN.
    <Theory>
    <InlineData(Constantes.ORACLE, " SELECT A.NOME , C.QTD FROM  VENDAS.CLI A, VENDAS.PED B, VENDAS.ITEM C WHERE   A.ID=B.CID(+) AND  B.ID=C.PID AND C.QTD > 1")>
    <InlineData(3, " SELECT A.NOME , C.QTD FROM  ( VENDAS.CLI A LEFT JOIN VENDAS.PED B ON  A.ID=B.CID) INNER JOIN VENDAS.ITEM C ON  B.ID=C.PID WHERE C.QTD > 1")>
    Public Sub Traduz_SelectComJoin(ByVal pDbClasse As Short, ByVal pEsperado As String)
        ' ORACLE drops the JOIN syntax, listing the tables with commas and moving each ON
        ' condition into WHERE, while class 3 keeps JOIN ... ON. Both put VENDAS. before all three
        ' tables.
        Assert.Equal(pEsperado, oTradutor.CR_fTraduz(CR_sSelectJoin, pDbClasse, "VENDAS."))
    End Sub

    <Fact>
    Public Sub Traduz_Insert()
        ' A DATA with no value becomes today's date, which is why the expected text is built from
        ' Today. DATA 1/2/2026 is read day first, giving '2026-02-01', and NULL passes through as
        ' NULL.
        Assert.Equal(" INSERT INTO CLI  ( NOME , IDADE , SALDO , NASC , CRIADO , OBS ) VALUES ( 'Ana' , 3 , 1.5 , '2026-02-01' , '" & Today.ToString("yyyy-MM-dd") & "' , NULL )",
                     oTradutor.CR_fTraduz("INSERT INTO CLI (NOME, IDADE, SALDO, NASC, CRIADO, OBS) VALUES (TEXTO ""Ana"", INT 3, DEC 1,5, DATA 1/2/2026, DATA, NULL)", 3, ""))
    End Sub

    <Fact>
    Public Sub Traduz_Update()
        ' % and # also take a number, and # turns the decimal comma of 2,5 into 2.5. With an empty
        ' schema the table name stands alone.
        Assert.Equal(" UPDATE CLI  SET NOME = 'Rui' , SALDO = 2.5 WHERE ID = 7",
                     oTradutor.CR_fTraduz("UPDATE CLI SET NOME = $""Rui"", SALDO = # 2,5 WHERE ID = % 7", 3, ""))
    End Sub

    <Fact>
    Public Sub Traduz_Delete()
        ' The schema prefixes the DELETE table, and IS NOT NULL passes through unchanged.
        Assert.Equal(" DELETE FROM VENDAS.CLI  WHERE ID = 7 AND NOME IS NOT NULL",
                     oTradutor.CR_fTraduz("DELETE FROM CLI WHERE ID = INT 7 AND NOME IS NOT NULL", 3, "VENDAS."))
    End Sub

    <Theory>
    <InlineData("DROP TABLE CLI", 1, "*** Sintaxe: Comando ilegal:DROP")>
    <InlineData("DELETE FROM CLI WHERE ID = INT 7 )", 3, "*** Sintaxe: Comando ilegal:)")>
    <InlineData("SELECT A.X FROM CLI A WHERE A.X = ;", 607, "Caracter inválido no fonte")>
    <InlineData("SELECT A.X FROM CLI A WHERE A.D = DATA 25/12", 22, "Constante Data inválida")>
    <InlineData("SELECT A.X FROM CLI A WHERE A.X IN LIST 1", 1, "*** Sintaxe: era esperado (")>
    <InlineData("SELECT A.X FROM CLI A, PED A", 5, "*** Semantico: Aliás já existe")>
    Public Sub Traduz_Erro(ByVal pTexto As String, ByVal pCodErro As Integer, ByVal pMsgErro As String)
        ' A failed call returns "" and sets a code: 607 for the stray ;, 22 for a date with no
        ' year, 5 for a second alias A, and 1 or 3 for the syntax cases.
        Assert.Equal("", oTradutor.CR_fTraduz(pTexto, 3, ""))
        Assert.Equal(pCodErro, oTradutor.CodErro)
        Assert.Equal(pMsgErro, oTradutor.MsgErro)
    End Sub

    ' Por classe: a marca de junção externa, UPPER (omitido no DAO), o nome de SUBSTRING e a data.
    <Theory>
    <InlineData(0, " SELECT * FROM  CLI A LEFT JOIN PED B ON  B.CID=A.ID AND B.TIPO= 1 WHERE A.NOME = 'A' AND SUBSTRING ( A.NOME , 1 , 2 ) = 'B' AND A.D = #12/25/2026#")>
    <InlineData(Constantes.INFORMIX, " SELECT * FROM  CLI A LEFT JOIN PED B ON  (B.CID=A.ID OR B.CID IS NULL) AND (B.TIPO= 1 OR B.TIPO IS NULL) WHERE UPPER ( A.NOME ) = 'A' AND MID ( A.NOME , 1 , 2 ) = 'B' AND A.D = '12/25/2026'")>
    <InlineData(Constantes.ORACLE, " SELECT * FROM  CLI A, PED B WHERE   B.CID(+)=A.ID AND B.TIPO(+)= 1 AND UPPER ( A.NOME ) = 'A' AND SUBSTR ( A.NOME , 1 , 2 ) = 'B' AND A.D = TO_DATE('25/12/2026','DD/MM/YYYY')")>
    <InlineData(3, " SELECT * FROM  CLI A LEFT JOIN PED B ON  B.CID=A.ID AND B.TIPO= 1 WHERE UPPER ( A.NOME ) = 'A' AND SUBSTRING ( A.NOME , 1 , 2 ) = 'B' AND A.D = '2026-12-25'")>
    Public Sub Traduz_RegrasPorClasse(ByVal pDbClasse As Short, ByVal pEsperado As String)
        ' The same input differs only where the classes do. DAO drops UPPER and writes
        ' #12/25/2026#. INFORMIX turns each NULL-marked comparison into (x OR column IS NULL) and
        ' writes SUBSTRING as MID. ORACLE uses (+) and SUBSTR.
        Assert.Equal(pEsperado, oTradutor.CR_fTraduz("SELECT * FROM (CLI A LEFT JOIN PED B ON B.CID NULL = A.ID AND B.TIPO NULL = INT 1) WHERE UPPER(A.NOME) = $A AND SUBSTRING(A.NOME, INT 1, INT 2) = $B AND A.D = DATA 25/12/2026", pDbClasse, ""))
    End Sub

    ' Cada chamada parte do zero: nem as tabelas nem a pilha de uma chamada, mesmo interrompida
    ' por um erro, passam para a seguinte.
    <Fact>
    Public Sub Traduz_ChamadasSeguidas()
        Const sEsperado As String = " SELECT A.NOME , C.QTD FROM  ( CLI A LEFT JOIN PED B ON  A.ID=B.CID) INNER JOIN ITEM C ON  B.ID=C.PID WHERE C.QTD > 1"
        ' This call fails midway through the nested join. The two later calls must still give
        ' identical text, as CR_fTraduz resets TBSIMB and the stack pointers on entry.
        Assert.Equal("", oTradutor.CR_fTraduz("SELECT A.X FROM ((CLI A LEFT JOIN PED B ON A.ID = ;", 3, ""))
        Assert.Equal(sEsperado, oTradutor.CR_fTraduz(CR_sSelectJoin, 3, ""))
        Assert.Equal(sEsperado, oTradutor.CR_fTraduz(CR_sSelectJoin, 3, ""))
    End Sub

End Class
