' Translates a small SQL-like source text into SQL text for the database class held in
' CR_iDbClasse. CR_fLexico reads one token at a time into the shared TOKEN. CR_sMatch checks that
' token against an expected code, runs the numbered semantic action in CR_sSemantica on it, and
' only then reads the next token. The actions append to CR_sSQLSaida or to the join condition
' CR_sJCond, record tables and aliases in TBSIMB, and pass table indexes, join types and field
' names through the CR_iStack stack. Reserved words are recognised only after
' CR_sCarregaPalReservadas has filled its table, since their token codes are positions in that
' table.
Option Explicit On

Imports VBLibrary
Imports CRLib80

''' <summary>
''' All lexer and translator state lives in shared module fields, so one translation at a time uses
''' them.
''' </summary>
Friend Module CRSQLLib
    '	Rotinas Lexicas
    Public CR_vTokens(0 To 140) As String

    ''' <summary>
    ''' CR_sSQLSaida accumulates the generated SQL; CR_sDBEsquema is prefixed to table names as they
    ''' are written out.
    ''' </summary>
    Public CR_sSQLSaida As String = "", CR_sDBEsquema As String = ""

    ''' <summary>
    ''' Supplies the value, text and date formatting helpers used by the semantic actions.
    ''' </summary>
    Public oLib As New CRBiblioteca

    ''' <summary>
    ''' Chosen database class; compared with Constantes.ORACLE and Constantes.INFORMIX to pick
    ''' outer-join syntax, the substring function name and the FROM clause layout; any other value
    ''' takes the JOIN ... ON path.
    ''' </summary>
    Public CR_iDbClasse As Short

    ''' <summary>
    ''' Symbol table of the tables named in FROM, stored uppercase; each entry carries its alias and
    ''' scope, and for joins the join type code, the ON condition and the index of the joined table
    ''' in Link (-1 when none).
    ''' </summary>
    Public TBSIMB() As TD_TabSimbolo
    ''' <summary>
    ''' Current token: Codigo is its token code, Lexeme its text, TabLexeme the qualifier before a
    ''' dot, Classe a kind tag set by the lexer.
    ''' </summary>
    Public TOKEN As TD_Token
    ''' <summary>
    ''' Name and alias of a single table, used by actions 5, 6, 8 and 9 instead of the symbol table.
    ''' </summary>
    Public SQL As TD_SQLAssbly
    ''' <summary>
    ''' Last error code and message; the lexer clears it on every call.
    ''' </summary>
    Public ERRO As TD_Erro
    ''' <summary>
    ''' CR_sJCond collects the ON condition of the join being parsed; CR_sWCond gathers Oracle join
    ''' conditions that end up in the WHERE clause.
    ''' </summary>
    Public CR_sJCond As String = "", CR_sWCond As String = ""
    ''' <summary>
    ''' Informix outer-join tail " OR field IS NULL)" waiting to close the current comparison; empty
    ''' when no outer marker is pending.
    ''' </summary>
    Public CR_sOrCampoNull As String = ""
    ''' <summary>
    ''' Untyped value stack shared by the actions, holding table indexes, join keyword codes and
    ''' field names; CR_iSP is its top and CR_iSPTopo its allocated upper bound.
    ''' </summary>
    Public CR_iStack() As Object
    Public CR_vPalReservada() As TD_PalRes
    ''' <summary>
    ''' True while an ON condition is being read, which sends action 20 output to CR_sJCond instead
    ''' of CR_sSQLSaida.
    ''' </summary>
    Public CR_fJoin As Boolean
    ''' <summary>
    ''' CR_iEscopo is stamped on each new symbol and filters the FROM list written by action 7.
    ''' </summary>
    Public CR_iEscopo As Short, CR_iSP As Short
    ''' <summary>
    ''' CR_iTSPtr is the index of the last symbol inserted into TBSIMB.
    ''' </summary>
    Public CR_iSPTopo As Short, CR_iTSPtr As Short
    ''' <summary>
    ''' Table name read by action 10 and consumed by action 11 or 12 when its symbol is created.
    ''' </summary>
    Private gTab As String

    ''' <summary>
    ''' Reads the next token into TOKEN and returns False with ERRO filled on a lexical error.
    ''' Characters come from CR_fsProximo, whose empty result is treated as end of text; a
    ''' one-character lookahead is undone by decrementing CR_iPosTexto so the character is read
    ''' again on the next call.
    ''' </summary>
    Public Function CR_fLexico() As Boolean
        ' Guard stack for the number branch: one entry is pushed before jumping to CTEnum and
        ' popped at MontaNum.
        Dim tpDec As New Stack(Of Integer)
        Dim cCar As String = ""

        On Error GoTo ErrorHandler

        CR_fLexico = True

        ERRO.CodErro = 0
        ERRO.MsgErro = ""
        TOKEN.Lexeme = ""
        TOKEN.Classe = 3
        TOKEN.Ender = -1

' Restart point after skipping blanks, control characters and line breaks.
Inicio:
        cCar = CR_fsProximo()
        If cCar = "" Then
            ' Code 999 marks end of text and is returned as a success.
            TOKEN.Codigo = 999
            TOKEN.Lexeme = "Fim do Fonte"
            Exit Function
        End If
        'ignora Brancos.
        If cCar = Chr(32) Then GoTo Inicio
        'Ignora Controle.
        If Asc(cCar) < 32 And cCar <> vbCr Then
            ' Tabs, line feeds and other control characters below 32 are skipped; carriage return
            ' is kept for line counting.
            GoTo Inicio
        End If

        Select Case cCar
            Case vbCr
                ' CR followed by LF counts as one line; a lone CR also counts one, and the
                ' character after it is pushed back.
                CR_iLinha += 1
                cCar = CR_fsProximo()
                If cCar <> vbLf Then CR_iPosTexto -= 1
                GoTo Inicio

            ' Double-quoted text becomes a constant without its quotes; it also ends at a carriage
            ' return or at end of text, so an unclosed string is still accepted.
            Case """"
                cCar = CR_fsProximo()
                While cCar <> """" And cCar <> vbCr And cCar <> ""
                    TOKEN.Lexeme &= cCar
                    cCar = CR_fsProximo()
                End While
                TOKEN.Codigo = CR_CTE
                TOKEN.Classe = 2
                Exit Function

            ' Text between brackets becomes a constant without the brackets; only "]" or end of
            ' text stops it, so it may span line breaks.
            Case "["
                cCar = CR_fsProximo()
                While cCar <> "]" And cCar <> ""
                    TOKEN.Lexeme &= cCar
                    cCar = CR_fsProximo()
                End While
                TOKEN.Codigo = CR_CTE
                TOKEN.Classe = 2
                Exit Function

            ' A minus sign enters the number path too, so "-5" is read as a negative constant; a
            ' minus not followed by a digit is turned back into the operator there.
            Case "-", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                tpDec.Push(1)
                GoTo CTEnum

            Case ","
                TOKEN.Codigo = CR_VRG
                TOKEN.Lexeme = cCar
                Exit Function

            Case "("
                TOKEN.Codigo = CR_AP
                TOKEN.Lexeme = cCar
                Exit Function
            Case ")"
                TOKEN.Codigo = CR_FP
                TOKEN.Lexeme = cCar
                Exit Function
            Case "@"
                TOKEN.Codigo = CR_ATPROC
                TOKEN.Lexeme = cCar
                Exit Function
            Case "#"
                TOKEN.Codigo = CR_CERQUILHA
                TOKEN.Lexeme = cCar
                Exit Function

            Case "%"
                TOKEN.Codigo = CR_PORCENT
                TOKEN.Lexeme = cCar
                Exit Function
            Case "$"
                TOKEN.Codigo = CR_DOLAR
                TOKEN.Lexeme = cCar
                Exit Function

            Case "+"
                TOKEN.Codigo = CR_MAIS
                TOKEN.Lexeme = cCar
                Exit Function
            Case "*"
                TOKEN.Codigo = CR_ASTER
                TOKEN.Lexeme = cCar
                Exit Function
            Case "/"
                TOKEN.Codigo = CR_DIVIDIR
                TOKEN.Lexeme = cCar
                Exit Function

            ' Two-character operators are tried first; when the second character does not fit, it
            ' is pushed back and the single operator is returned.
            Case ">"
                TOKEN.Lexeme = cCar
                cCar = CR_fsProximo()
                If cCar = "=" Then
                    TOKEN.Lexeme &= cCar
                    TOKEN.Codigo = CR_GTEQ
                Else
                    TOKEN.Codigo = CR_GT
                    CR_iPosTexto -= 1
                End If
                Exit Function
            Case "<"
                TOKEN.Lexeme = cCar
                cCar = CR_fsProximo()
                If cCar = "=" Then
                    TOKEN.Lexeme &= cCar
                    TOKEN.Codigo = CR_LSEQ
                ElseIf cCar = ">" Then
                    TOKEN.Lexeme &= cCar
                    TOKEN.Codigo = CR_DIFER
                Else
                    TOKEN.Codigo = CR_LS
                    CR_iPosTexto -= 1
                End If
                Exit Function

            ' "=>" and "=<" are accepted as spellings of >= and <=.
            Case "="
                TOKEN.Lexeme = cCar
                cCar = CR_fsProximo()
                If cCar = ">" Then
                    TOKEN.Lexeme &= cCar
                    TOKEN.Codigo = CR_GTEQ
                ElseIf cCar = "<" Then
                    TOKEN.Lexeme &= cCar
                    TOKEN.Codigo = CR_LSEQ
                Else
                    CR_iPosTexto -= 1
                    TOKEN.Codigo = CR_EQ
                End If
                Exit Function

            ' Words must start with a letter; letters, digits, underscore and apostrophe may
            ' follow.
            Case Else
                If CR_fLetra(cCar) = True Then
                    TOKEN.Lexeme &= cCar
                    cCar = CR_fsProximo()
                Else
                    ERRO.CodErro = 607
                    ERRO.MsgErro = "Caracter inválido no fonte"
                    CR_fLexico = False
                    Exit Function
                End If

                Do While CR_fLetra(cCar) Or CR_fDigito(cCar) Or cCar = "_" Or cCar = "'"
                    TOKEN.Lexeme &= cCar
                    cCar = CR_fsProximo()
                Loop

                TOKEN.Tipo = -1
                ' A dot makes the word a table qualifier: "C.NOME" gives TabLexeme "C", Lexeme
                ' "NOME" and code CR_CAMPO, while "C.*" gives CR_POINTAST with Lexeme "C.*".
                If cCar = "." Then
                    TOKEN.TabLexeme = TOKEN.Lexeme
                    TOKEN.Lexeme = ""
                    cCar = CR_fsProximo()
                    If cCar = "*" Then
                        TOKEN.Codigo = CR_POINTAST
                        TOKEN.Lexeme = TOKEN.TabLexeme & ".*"
                        Exit Function
                    End If
                    ' The field part, unlike the qualifier, does not accept an apostrophe.
                    While CR_fLetra(cCar) Or CR_fDigito(cCar) Or cCar = "_"
                        TOKEN.Lexeme &= cCar
                        cCar = CR_fsProximo()
                    End While
                    CR_iPosTexto -= 1
                    TOKEN.Codigo = CR_CAMPO
                    Exit Function
                Else
                    ' A plain word is looked up case-insensitively; a reserved word takes its
                    ' table position as token code, e.g. "left" yields 8, and any other word
                    ' becomes a constant of class 4.
                    CR_iPosTexto -= 1
                    TOKEN.Codigo = CR_fGetPalRes(TOKEN.Lexeme)
                    If TOKEN.Codigo <> -1 Then
                        TOKEN.Classe = 6
                        Exit Function
                    Else
                        TOKEN.Codigo = CR_CTE
                        TOKEN.Classe = 4
                        Exit Function
                    End If
                End If
        End Select

        ' The labels below are reached only through GoTo from the number branch.
        Exit Function

ErrorHandler:
        ERRO.CodErro = Err.Number
        ERRO.MsgErro = Err.Description
        CR_fLexico = False
        Exit Function
' Number scanning: an optional minus and digits, then either a comma decimal part or slashes for a
' date.
CTEnum:
        TOKEN.Classe = 2
        TOKEN.Lexeme = cCar
        If cCar = "-" Then
            cCar = CR_fsProximo()
            If Not CR_fDigito(cCar) Then
                CR_iPosTexto -= 1
                TOKEN.Codigo = CR_MENOS
                GoTo MontaNum
            Else
                TOKEN.Lexeme &= cCar
            End If
        End If

        Do
            cCar = CR_fsProximo()
            If Not CR_fDigito(cCar) Then Exit Do
            TOKEN.Lexeme &= cCar
        Loop

        ' A comma is a decimal separator only when a digit follows it: "12,30" is one code 104
        ' token, while "12, 0" gives code 105 for "12" and steps back two so the comma and the
        ' blank are read again.
        If cCar = "," Then
            '12,30 para usar como valores disponíveis: 12,3 0, => 0 Centavos
            cCar = CR_fsProximo()
            If CR_fDigito(cCar) Then
                TOKEN.Lexeme &= ","
                TOKEN.Lexeme &= cCar
                GoTo Num2
            Else
                TOKEN.Codigo = 105
                CR_iPosTexto -= 2
                GoTo MontaNum
            End If
        ElseIf cCar = "/" Then
            TOKEN.Lexeme &= cCar
            GoTo Data
        Else
            ' No comma or slash follows: an integer constant with code 105, and the terminating
            ' character is pushed back.
            TOKEN.Codigo = 105
            CR_iPosTexto -= 1
            GoTo MontaNum
        End If
Num2:
        While True
            cCar = CR_fsProximo()
            If CR_fDigito(cCar) = False Then Exit While
            TOKEN.Lexeme &= cCar
        End While

        TOKEN.Codigo = 104
        CR_iPosTexto -= 1
        TOKEN.Classe = 2
        GoTo MontaNum
Data:
        While True
            cCar = CR_fsProximo()
            If CR_fDigito(cCar) = False Then Exit While
            TOKEN.Lexeme &= cCar
        End While
        If cCar = "/" Then
            TOKEN.Lexeme &= cCar
        Else
            ' A date missing its second slash fails with code 22 and still passes through MontaNum
            ' so the guard stack is popped.
            ERRO.CodErro = 22
            ERRO.MsgErro = "Constante Data inválida"
            CR_fLexico = False
            GoTo MontaNum
        End If

        While True
            cCar = CR_fsProximo()
            If CR_fDigito(cCar) = False Then Exit While
            TOKEN.Lexeme &= cCar
        End While

        TOKEN.Codigo = CR_DATA
        CR_iPosTexto -= 1
        TOKEN.Classe = 2
MontaNum:
        ' Every path here came through CTEnum, which pushed one entry; an empty stack raises error
        ' 3, which the active handler records in ERRO.
        If tpDec.Count = 0 Then Err.Raise(3)
        tpDec.Pop()
        Exit Function
    End Function

    ''' <summary>
    ''' Returns the index of the first symbol whose table name (pTipo 0) or alias (any other pTipo)
    ''' equals pArg uppercased, or -1; entries are stored uppercase, so the match ignores case.
    ''' </summary>
    Public Function CR_fLookUpSimbolo(ByVal pTipo As Short, ByVal pArg As String) As Short
        Dim i As Short
        CR_fLookUpSimbolo = -1
        For i = 0 To VB6ArrayMethods.UBound6(TBSIMB, 1)
            If pTipo = 0 Then
                If Not UCase(pArg) = TBSIMB(i).NomeTab Then Continue For
                CR_fLookUpSimbolo = i
                Exit For
            Else
                If Not UCase(pArg) = TBSIMB(i).Alias Then Continue For
                CR_fLookUpSimbolo = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Appends a symbol for table pSimbolo in the current scope, with no alias, no join and Link
    ''' -1, and returns its index; errors are ignored under Resume Next.
    ''' </summary>
    Public Function CR_fInsereSimbolo(ByVal pSimbolo) As Short
        On Error Resume Next

        CR_iTSPtr += 1
        ' Index 0 is written without resizing, so TBSIMB must already hold one element when the
        ' first insert makes CR_iTSPtr 0.
        If CR_iTSPtr > 0 Then
            ReDim Preserve TBSIMB(0 To CR_iTSPtr)
        End If
        TBSIMB(CR_iTSPtr).NomeTab = UCase(pSimbolo)
        TBSIMB(CR_iTSPtr).Alias = ""
        TBSIMB(CR_iTSPtr).TpJoin = 0
        TBSIMB(CR_iTSPtr).JCond = ""
        TBSIMB(CR_iTSPtr).Escopo = CR_iEscopo
        TBSIMB(CR_iTSPtr).Link = -1
        CR_fInsereSimbolo = CR_iTSPtr
    End Function

    ''' <summary>
    ''' Fills CR_vTokens, the display text of each symbol token indexed by its code, which CR_sMatch
    ''' uses in "expected" messages; codes not set here stay empty.
    ''' </summary>
    Public Sub CR_sCarregaTokens()
        CR_vTokens(CR_AP) = "("
        CR_vTokens(CR_FP) = ")"
        CR_vTokens(CR_ASTER) = "*"
        CR_vTokens(CR_VRG) = ","
        CR_vTokens(CR_GT) = ">"
        CR_vTokens(CR_LS) = "<"
        CR_vTokens(CR_GTEQ) = ">="
        CR_vTokens(CR_LSEQ) = "<="
        CR_vTokens(CR_DIFER) = "<>"
        CR_vTokens(CR_MAIS) = "+"
        CR_vTokens(CR_MENOS) = "-"
        CR_vTokens(CR_DIVIDIR) = "/"
        CR_vTokens(CR_EQ) = "="
        CR_vTokens(CR_ATPROC) = "@"
        CR_vTokens(CR_CERQUILHA) = "#"
        CR_vTokens(CR_PORCENT) = "%"
        CR_vTokens(CR_DOLAR) = "$"
    End Sub

    ''' <summary>
    ''' Builds the reserved-word table; each word's array index is the token code the lexer returns
    ''' for it, so moving entries changes the codes, including join types 8, 9 and 25 tested in
    ''' CR_sMontaFromClause. Indexes 0 and 45 stay unset.
    ''' </summary>
    Public Sub CR_sCarregaPalReservadas()
        ReDim CR_vPalReservada(45)
        CR_vPalReservada(1).ident = "SELECT"
        CR_vPalReservada(2).ident = "MIN"
        CR_vPalReservada(3).ident = "MAX"
        CR_vPalReservada(4).ident = "SUM"
        CR_vPalReservada(5).ident = "COUNT"
        CR_vPalReservada(6).ident = "AS"
        CR_vPalReservada(7).ident = "FROM"
        CR_vPalReservada(8).ident = "LEFT"
        CR_vPalReservada(9).ident = "RIGHT"
        CR_vPalReservada(10).ident = "JOIN"
        CR_vPalReservada(11).ident = "OUTER"
        CR_vPalReservada(12).ident = "ON"
        CR_vPalReservada(13).ident = "UPPER"
        CR_vPalReservada(14).ident = "ORDER"
        CR_vPalReservada(15).ident = "GROUP"
        CR_vPalReservada(16).ident = "BY"
        CR_vPalReservada(17).ident = "HAVING"
        CR_vPalReservada(18).ident = "WHERE"
        CR_vPalReservada(19).ident = "ASC"
        CR_vPalReservada(20).ident = "DESC"
        CR_vPalReservada(21).ident = "DISTINCT"
        CR_vPalReservada(22).ident = "BETWEEN"
        CR_vPalReservada(23).ident = "AND"
        CR_vPalReservada(24).ident = "OR"
        CR_vPalReservada(25).ident = "INNER"
        CR_vPalReservada(26).ident = "IS"
        CR_vPalReservada(27).ident = "NOT"
        CR_vPalReservada(28).ident = "NULL"
        CR_vPalReservada(29).ident = "DEC"
        CR_vPalReservada(30).ident = "INT"
        CR_vPalReservada(31).ident = "DATA"
        CR_vPalReservada(32).ident = "TEXTO"
        CR_vPalReservada(33).ident = "IN"
        CR_vPalReservada(34).ident = "DELETE"
        CR_vPalReservada(35).ident = "UPDATE"
        CR_vPalReservada(36).ident = "SET"
        CR_vPalReservada(37).ident = "INSERT"
        CR_vPalReservada(38).ident = "INTO"
        CR_vPalReservada(39).ident = "VALUES"
        CR_vPalReservada(40).ident = "LIKE"
        CR_vPalReservada(41).ident = "LIST"
        CR_vPalReservada(42).ident = "SUBSTRING"
        CR_vPalReservada(43).ident = "TOP"
        CR_vPalReservada(44).ident = "DBNULL"
    End Sub

    ''' <summary>
    ''' Consumes the current token if its code equals pToken: action pRS runs first, while TOKEN
    ''' still holds the matched token, and only then is the next token read. Any failure raises
    ''' error 5017 to the caller, with the cause left in ERRO.
    ''' </summary>
    Public Sub CR_sMatch(ByVal pToken As Short, ByVal pRS As Short)
        If pToken = TOKEN.Codigo Then
            If Not CR_sSemantica(pRS) Then
                Err.Raise(5017)
            ElseIf Not CR_fLexico Then
                Err.Raise(5017)
            End If
        Else
            ERRO.CodErro = 1
            ' The first Case is tested first, so identifier and constant codes get the identifier
            ' message whatever range they fall in.
            Select Case pToken
                ' Codes below 100 are reserved words and codes from 120 up are symbols, which
                ' picks the table for the message.
                Case CR_CAMPO, 100, CR_CTE, CR_POINTAST, 104, 105, CR_DATA
                    ERRO.MsgErro = "*** Sintaxe: era esperado um identificador"
                Case Is < 100
                    ERRO.MsgErro = "*** Sintaxe: era esperado " & CR_vPalReservada(pToken).ident
                Case Is >= 120
                    ERRO.MsgErro = "*** Sintaxe: era esperado " & CR_vTokens(pToken)
                ' Codes from 100 to 119 not listed above land here.
                Case Else
                    ERRO.MsgErro = "*** Sintaxe: erro inesperado" & TOKEN.Lexeme
            End Select
            Err.Raise(5017)
        End If
    End Sub

    ''' <summary>
    ''' Runs semantic action pRS on the current TOKEN, appending to CR_sSQLSaida or CR_sJCond or
    ''' updating the symbol table and stack. Returns False with ERRO filled on a duplicate alias or
    ''' table or on any runtime error; an unknown action number does nothing and returns True.
    ''' </summary>
    Public Function CR_sSemantica(ByVal pRS As Short) As Boolean
        Dim iTab As Short, iTpJoin As Short, iLigaJoin As Short
        Dim cVirg As String = "", cCampo As String = ""

        On Error GoTo ErrorHandler

        CR_sSemantica = True
        Select Case pRS
            Case 1
                CR_sSQLSaida &= " SELECT"
            Case 2
                ' Qualified fields are written as TABLE.FIELD; identifiers are uppercased here,
                ' unlike in action 20.
                If TOKEN.Codigo = CR_CAMPO Then
                    CR_sSQLSaida &= " " & UCase(TOKEN.TabLexeme & "." & TOKEN.Lexeme)
                Else
                    CR_sSQLSaida &= " " & UCase(TOKEN.Lexeme)
                End If
            Case 3
                CR_sSQLSaida &= " " & oLib.CR_fDesformatVlr(TOKEN.Lexeme)
            Case 4
                CR_sSQLSaida &= " NULL"
            Case 5
                ' The schema prefix is joined to the table name without any separator.
                SQL.NomeTab = UCase(CR_sDBEsquema & TOKEN.Lexeme)
                SQL.Alias = ""
            Case 6
                SQL.Alias = UCase(TOKEN.Lexeme)
            Case 7
                CR_sSQLSaida &= " FROM "
                cVirg = ""
                ' Lists only the symbols of the current scope, comma-separated; cVirg is empty
                ' before the first, so no leading comma appears.
                For iTab = 0 To VB6ArrayMethods.UBound6(TBSIMB, 1)
                    If TBSIMB(iTab).Escopo = CR_iEscopo Then
                        CR_sSQLSaida &= cVirg & " " & CR_sDBEsquema
                        CR_sSQLSaida &= TBSIMB(iTab).NomeTab
                        CR_sSQLSaida &= " " & TBSIMB(iTab).Alias
                        cVirg = ","
                    End If
                Next
            Case 8
                CR_sSQLSaida &= " " & SQL.NomeTab & " " & SQL.Alias
            Case 9
                CR_sSQLSaida &= " FROM " & SQL.NomeTab & " " & SQL.Alias
            Case 10
                gTab = TOKEN.Lexeme

            Case 11
                ' A new alias creates the symbol for the table held in gTab and pushes its index
                ' for a later action 14; the table name itself is not checked, so one table may
                ' appear under several aliases.
                iTab = CR_fLookUpSimbolo(1, TOKEN.Lexeme)
                If iTab = -1 Then
                    iTab = CR_fInsereSimbolo(gTab)
                    TBSIMB(iTab).Alias = UCase(TOKEN.Lexeme)
                    CR_fPush(iTab)
                Else
                    ERRO.CodErro = 5
                    ERRO.MsgErro = "*** Semantico: Aliás já existe"
                    CR_sSemantica = False
                    Exit Function
                End If
            Case 12
                ' Without an alias the table name itself must be unique.
                iTab = CR_fLookUpSimbolo(0, gTab)
                If iTab = -1 Then
                    iTab = CR_fInsereSimbolo(gTab)
                    CR_fPush(iTab)
                Else
                    ERRO.CodErro = 5
                    ERRO.MsgErro = "*** Semantico: Tabela duplicada"
                    CR_sSemantica = False
                    Exit Function
                End If
                'Montagem do FROM para Join
            Case 13
                ' Pushes the join keyword code (8 LEFT, 9 RIGHT, 25 INNER by reserved-word
                ' position) and starts a fresh ON condition.
                Call CR_fPush(TOKEN.Codigo)
                CR_sJCond = ""
                CR_fJoin = True
            Case 14
                ' Pops in reverse push order: right-hand table, join code, left-hand table. For "A
                ' LEFT JOIN B", stack [0, 8, 1] sets TBSIMB(0).TpJoin to 8 and Link to 1, then
                ' pushes 1 so B is the left side of any next join.
                iTab = CShort(CR_fPop())
                iTpJoin = CShort(CR_fPop())
                iLigaJoin = CShort(CR_fPop())
                TBSIMB(iLigaJoin).TpJoin = iTpJoin
                TBSIMB(iLigaJoin).JCond = CR_sJCond
                TBSIMB(iLigaJoin).Link = iTab
                CR_fPush(iTab)
            Case 15
                ' Drops the last table index and writes the FROM clause from the linked symbols.
                CR_fPop()
                CR_fJoin = False
                CR_sMontaFromClause()

            Case 17
                CR_sSQLSaida &= " " & TOKEN.Lexeme
            ' Unlike action 2, text is written as read, without uppercasing.
            Case 20
                If CR_fJoin Then
                    'condição do Join
                    If TOKEN.Codigo = CR_CAMPO Then
                        CR_sJCond &= " " & TOKEN.TabLexeme & "." & TOKEN.Lexeme
                    Else
                        CR_sJCond &= " " & TOKEN.Lexeme
                    End If
                ElseIf TOKEN.Codigo = CR_CAMPO Then
                    CR_sSQLSaida &= " " & TOKEN.TabLexeme & "." & TOKEN.Lexeme
                Else
                    CR_sSQLSaida &= " " & TOKEN.Lexeme
                End If
            ' Saves the left field of a comparison on the stack so action 22 can mark it before
            ' action 23 writes it.
            Case 21
                'campo dos delimitadores de igualdade
                If TOKEN.Codigo = CR_CAMPO Then
                    cCampo = TOKEN.TabLexeme & "." & TOKEN.Lexeme
                Else
                    cCampo = TOKEN.Lexeme
                End If
                Call CR_fPush(cCampo)
                CR_sOrCampoNull = ""
            Case 22
                ' Outer-join marker: on Informix it prepares the closing " OR field IS NULL)" and
                ' puts the field back; on Oracle it appends "(+)" to the field; other databases
                ' ignore it.
                If CR_iDbClasse = Constantes.INFORMIX Then
                    cCampo = CStr(CR_fPop())
                    CR_sOrCampoNull = " OR " & cCampo & " IS NULL)"
                    Call CR_fPush(cCampo)
                ElseIf CR_iDbClasse = Constantes.ORACLE Then
                    cCampo = CStr(CR_fPop())
                    cCampo &= "(+)"
                    Call CR_fPush(cCampo)
                End If
            ' Writes "field=" and opens a parenthesis when an Informix tail is pending. On
            ' Informix, field A.X, the marker, then B.Y through action 24 give " (A.X=B.Y OR A.X
            ' IS NULL)"; on Oracle the same steps give " A.X(+)=B.Y".
            Case 23
                cCampo = CStr(CR_fPop())
                If CR_sOrCampoNull <> "" Then
                    CR_sJCond &= " (" & cCampo & "="
                Else
                    CR_sJCond &= " " & cCampo & "="
                End If
            ' Writes the right field and any pending Informix tail, then clears the tail so it
            ' closes only one comparison.
            Case 24
                If TOKEN.Codigo = CR_CAMPO Then
                    cCampo = TOKEN.TabLexeme & "." & TOKEN.Lexeme
                Else
                    cCampo = TOKEN.Lexeme
                End If
                CR_sJCond &= cCampo & CR_sOrCampoNull
                CR_sOrCampoNull = ""
            ' Marks the right side as the outer one: Oracle appends "(+)", Informix appends the
            ' pending tail without clearing it.
            Case 241
                If CR_iDbClasse = Constantes.ORACLE Then
                    CR_sJCond &= "(+)"
                ElseIf CR_iDbClasse = Constantes.INFORMIX Then
                    If Not CR_sOrCampoNull = "" Then
                        CR_sJCond &= CR_sOrCampoNull
                    End If
                End If
            ' Right side of a join comparison given as a constant, formatted by token code; a code
            ' not listed leaves cCampo empty.
            Case 243
                Select Case TOKEN.Codigo
                    Case CR_CTE
                        ' Text starting with "|" becomes a quoted run of blanks as long as the
                        ' lexeme, e.g. "|abc" gives four spaces.
                        If Left(TOKEN.Lexeme, 1) = "|" Then
                            cCampo = "'" & VB6Methods.String6(VB6Methods.Len6(TOKEN.Lexeme), " ") & "'"
                        Else
                            cCampo = "'" & oLib.CR_fCheckTexto(TOKEN.Lexeme) & "'"
                        End If
                    Case 104
                        cCampo = oLib.CR_fDesformatVlr(TOKEN.Lexeme)
                    Case 105
                        cCampo = TOKEN.Lexeme
                    Case CR_DATA
                        cCampo = oLib.CR_fFormatData(TOKEN.Lexeme, CR_iDbClasse)
                End Select
                CR_sJCond &= " " & cCampo
                If Not CR_sOrCampoNull = "" Then
                    CR_sJCond &= CR_sOrCampoNull
                End If
            Case 25
                CR_sSQLSaida &= " " & oLib.CR_fDesformatVlr(TOKEN.Lexeme)
            Case 26
                CR_sSQLSaida &= " " & oLib.CR_fFormatData(TOKEN.Lexeme, CR_iDbClasse)
            ' Text value: blank gives NULL, "@@" gives an empty string literal, a leading "|"
            ' gives blanks of the same length, and anything else passes through CR_fCheckTexto and
            ' is quoted.
            Case 27
                If Trim(TOKEN.Lexeme) = "" Then
                    CR_sSQLSaida &= " " & "NULL"
                ElseIf Trim(TOKEN.Lexeme) = "@@" Then
                    CR_sSQLSaida &= " ''"
                ElseIf Left(TOKEN.Lexeme, 1) = "|" Then
                    CR_sSQLSaida &= "'" & VB6Methods.String6(VB6Methods.Len6(TOKEN.Lexeme), " ") & "'"
                Else
                    CR_sSQLSaida &= " '" & oLib.CR_fCheckTexto(TOKEN.Lexeme) & "'"
                End If
            Case 28
                CR_sSQLSaida &= " '" & oLib.CR_fCheckTexto(TOKEN.Lexeme) & "'"
            ' Starts the WHERE clause; on Oracle, when CR_sMontaFromClause already put join
            ' conditions into a WHERE, the user's conditions are appended with AND instead.
            Case 30
                CR_sJCond = ""
                CR_fJoin = False
                If CR_iDbClasse = Constantes.ORACLE Then
                    If CR_sWCond <> "" Then
                        CR_sSQLSaida &= " AND"
                    Else
                        CR_sSQLSaida &= " WHERE"
                    End If
                Else
                    CR_sSQLSaida &= " WHERE"
                End If
            ' Same constant formatting as action 243, but written to the output, and dates go
            ' through CR_fFormatDataEdit.
            Case 32
                'condição do Where usa campos do Insert e do Update ( INFORMIX ).
                Select Case TOKEN.Codigo
                    Case CR_CTE
                        If Left(TOKEN.Lexeme, 1) = "|" Then
                            cCampo = "'" & VB6Methods.String6(VB6Methods.Len6(TOKEN.Lexeme), " ") & "'"
                        Else
                            cCampo = "'" & oLib.CR_fCheckTexto(TOKEN.Lexeme) & "'"
                        End If
                    Case 104
                        cCampo = oLib.CR_fDesformatVlr(TOKEN.Lexeme)
                    Case 105
                        cCampo = TOKEN.Lexeme
                    Case CR_DATA
                        cCampo = oLib.CR_fFormatDataEdit(TOKEN.Lexeme, CR_iDbClasse, "")
                End Select
                CR_sSQLSaida &= " " & cCampo
            Case 33
                CR_sSQLSaida &= " " & "["
            Case 34
                CR_sSQLSaida &= " " & "]"
            ' Substring function name per database: MID for Informix, SUBSTR for Oracle, SUBSTRING
            ' otherwise; it also ends any join condition.
            Case 35
                CR_sJCond = ""
                CR_fJoin = False
                If CR_iDbClasse = Constantes.INFORMIX Then
                    CR_sSQLSaida &= " MID"
                ElseIf CR_iDbClasse = Constantes.ORACLE Then
                    CR_sSQLSaida &= " SUBSTR"
                Else
                    CR_sSQLSaida &= " SUBSTRING"
                End If
            Case 36
                CR_sJCond = ""
                CR_fJoin = False
                CR_sSQLSaida &= " NULL"
            Case Else
        End Select
Sair:
        Exit Function

' Records the runtime error, returns False and resumes at Sair so the handler is cleared.
ErrorHandler:
        ERRO.CodErro = Err.Number
        ERRO.MsgErro = Err.Description
        CR_sSemantica = False
        Resume Sair
    End Function

    ''' <summary>
    ''' Writes the FROM clause for joined tables from TBSIMB. Oracle gets a comma list of all
    ''' symbols, with every nonempty join condition moved into a WHERE clause joined by AND; other
    ''' databases get nested JOIN ... ON syntax by following Link from entry 0.
    ''' </summary>
    Public Sub CR_sMontaFromClause()
        Dim iSaveTS As Short, iLinks As Short, cAnd As String, cVirg As String

        CR_sWCond = ""
        CR_sSQLSaida &= " FROM "
        If CR_iDbClasse = Constantes.ORACLE Then
            cAnd = ""
            cVirg = ""
            ' Unlike action 7, scope is not checked here: every symbol is listed.
            For iSaveTS = 0 To VB6ArrayMethods.UBound6(TBSIMB, 1)
                CR_sSQLSaida = CR_sSQLSaida & cVirg & " " & CR_sDBEsquema
                CR_sSQLSaida &= TBSIMB(iSaveTS).NomeTab
                CR_sSQLSaida = CR_sSQLSaida & " " & TBSIMB(iSaveTS).Alias
                cVirg = ","
                If Not TBSIMB(iSaveTS).JCond = "" Then
                    CR_sWCond &= " " & cAnd & TBSIMB(iSaveTS).JCond
                    cAnd = "AND "
                End If
            Next
            If CR_sWCond <> "" Then
                CR_sSQLSaida &= " " & "WHERE " & CR_sWCond
            End If
        Else
            ' When the symbols form one chain, the upper bound equals the number of joins; one "("
            ' fewer than the joins is opened, because each join writes ")" and the last one is
            ' removed at the end.
            iLinks = VB6ArrayMethods.UBound6(TBSIMB, 1)
            If iLinks > 1 Then
                CR_sSQLSaida = CR_sSQLSaida & " " & VB6Methods.String6(iLinks - 1, "(")
            End If
            iSaveTS = 0
            ' Walks the chain from entry 0, writing its join keyword, the linked table and the ON
            ' condition; it stops when the linked entry has no join type, so entry 0 must start a
            ' chain whose Link values are valid.
            While iSaveTS <> -1
                If iSaveTS = 0 Then
                    CR_sSQLSaida = CR_sSQLSaida & " " & CR_sDBEsquema & TBSIMB(iSaveTS).NomeTab
                    CR_sSQLSaida = CR_sSQLSaida & " " & TBSIMB(iSaveTS).Alias
                End If
                Select Case TBSIMB(iSaveTS).TpJoin
                    Case 8
                        CR_sSQLSaida &= " " & "LEFT JOIN"
                    Case 9
                        CR_sSQLSaida &= " " & "RIGHT JOIN"
                    Case 25
                        CR_sSQLSaida &= " " & "INNER JOIN"
                End Select
                CR_sSQLSaida = CR_sSQLSaida & " " & CR_sDBEsquema & TBSIMB(TBSIMB(iSaveTS).Link).NomeTab
                CR_sSQLSaida = CR_sSQLSaida & " " & TBSIMB(TBSIMB(iSaveTS).Link).Alias
                CR_sSQLSaida = CR_sSQLSaida & " " & "ON" & " " & TBSIMB(iSaveTS).JCond & ")"
                iSaveTS = TBSIMB(iSaveTS).Link
                If TBSIMB(iSaveTS).TpJoin = 0 Then
                    iSaveTS = -1
                End If
            End While
            ' Drops the final ")". For tables A, B, C chained by LEFT then INNER this leaves " ( A
            ' a LEFT JOIN B b ON c1) INNER JOIN C c ON c2"; with two tables no parenthesis
            ' remains.
            CR_sSQLSaida = Left(CR_sSQLSaida, VB6Methods.Len6(CR_sSQLSaida) - 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns the position of pLex in the reserved-word table, which is its token code, or -1; the
    ''' scan runs to the end, so with unique words the result is the only match.
    ''' </summary>
    Public Function CR_fGetPalRes(ByVal pLex As String) As Short
        Dim i As Short
        CR_fGetPalRes = -1
        For i = 0 To VB6ArrayMethods.UBound6(CR_vPalReservada, 1)
            If UCase(pLex) = CR_vPalReservada(i).ident Then
                CR_fGetPalRes = i
            End If
        Next
    End Function

    ''' <summary>
    ''' Pushes pValor, growing the stack by one slot whenever CR_iSP passes the allocated top
    ''' CR_iSPTopo.
    ''' </summary>
    Public Function CR_fPush(ByVal pValor) As Boolean
        CR_iSP += 1
        If CR_iSP > CR_iSPTopo Then
            CR_iSPTopo += 1
            ReDim Preserve CR_iStack(0 To CR_iSPTopo)
        End If
        CR_iStack(CR_iSP) = pValor
    End Function

    ''' <summary>
    ''' Returns the top value, or an empty string when CR_iSP is below zero, so popping an empty
    ''' stack yields "".
    ''' </summary>
    Public Function CR_fPop() As Object
        If CR_iSP < 0 Then
            CR_fPop = ""
        Else
            CR_fPop = CR_iStack(CR_iSP)
            CR_iSP -= 1
        End If
    End Function

End Module
