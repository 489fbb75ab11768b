Option Explicit On

Module CRSQLPrd

    ''' <summary>
    ''' This needs at least one constant. A trailing comma makes PR_CONST2 raise on the following
    ''' token.
    ''' </summary>
    Public Sub PR_LSTCST()

        Do
            PR_CONST2()
            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 2)
        Loop

    End Sub

    ''' <summary>
    ''' Parses one field comparison and recurses on 23 to chain more, so N conditions nest N calls.
    ''' The chain must stop on 18 or CR_FP, otherwise it raises.
    ''' </summary>
    Public Sub PR_COND1()

        Dim bt As Short

        ' bt is the action for the 13 ( ) wrapper: 0 when CR_iDbClasse is 0 and 20 otherwise. The
        ' field itself always gets action 21.
        If CR_iDbClasse = 0 Then       'no dao usa parenteses no campo
            bt = 0
        Else
            bt = 20
        End If

        If TOKEN.Codigo = 13 Then
            CR_sMatch(13, bt)
            CR_sMatch(CR_AP, bt)          'abre paranteses
            CR_sMatch(TOKEN.Codigo, 21)         'campo
            CR_sMatch(CR_FP, bt)         'fecha parenteses
        Else
            CR_sMatch(TOKEN.Codigo, 21)         'campo
        End If

        If TOKEN.Codigo = 28 Then
            CR_sMatch(28, 22)
        End If

        ' Only CR_EQ is accepted as the comparison. Any other token raises "condição inválida".
        If TOKEN.Codigo = CR_EQ Then
            CR_sMatch(CR_EQ, 23)
            ' A 101/102 right side may be followed by one CR_ATPROC or 28, matched with action 241.
            ' Anything else must be a prefixed constant for PR_CONST1.
            If TOKEN.Codigo = 101 Or TOKEN.Codigo = 102 Then
                CR_sMatch(TOKEN.Codigo, 24)
                If TOKEN.Codigo = CR_ATPROC Or TOKEN.Codigo = 28 Then
                    CR_sMatch(TOKEN.Codigo, 241)
                End If
            Else
                PR_CONST1()
            End If
        Else
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: condição inválida"
            Err.Raise(5017)
        End If

        If TOKEN.Codigo = 23 Then
            CR_sMatch(TOKEN.Codigo, 20)          'op booleano
            PR_COND1()
        Else
            If TOKEN.Codigo = 18 Then Exit Sub
            If TOKEN.Codigo = CR_FP Then Exit Sub
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: esperava cláusula WHERE ou OpLog AND"
            Err.Raise(5017)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' This is the entry point and dispatches on the first token. Every syntax error in this module
    ''' fills ERRO and raises 5017, so callers tell errors apart by ERRO.CodErro and ERRO.MsgErro.
    ''' </summary>
    Public Sub PR_SQL()

        If TOKEN.Codigo = 1 Then
            PR_SELECT()
        ElseIf TOKEN.Codigo = 34 Then
            PR_DELETE()
        ElseIf TOKEN.Codigo = 35 Then
            PR_UPDATE()
        ElseIf TOKEN.Codigo = 37 Then
            PR_INSERT()
        Else
            ERRO.CodErro = 1
            ERRO.MsgErro = "*** Sintaxe: Comando ilegal:" + TOKEN.Lexeme
            Err.Raise(5017)
        End If

        ' After the command only token 999 may remain. Any other token is reported with CodErro 3,
        ' while an unknown leading token uses CodErro 1.
        If TOKEN.Codigo <> 999 Then
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: Comando ilegal:" + TOKEN.Lexeme
            Err.Raise(5017)
            Exit Sub
        End If

    End Sub

    Public Sub PR_SELECT()

        ' CR_iEscopo counts SELECT nesting. An IN subquery in PR_CONDWHR re-enters here, so the
        ' count is 2 inside a first-level subquery.
        CR_iEscopo = CR_iEscopo + 1

        CR_sMatch(1, 1)

        'trata distinct e unique

        If TOKEN.Codigo = 43 Then
            CR_sMatch(43, 2)
            CR_sMatch(105, 2)
        End If

        If TOKEN.Codigo = 44 Then
            CR_sMatch(44, 2)
            CR_sMatch(105, 2)
        End If

        If TOKEN.Codigo = CR_ASTER Then
            CR_sMatch(CR_ASTER, 2)
        ElseIf TOKEN.Codigo = 21 Then
            CR_sMatch(21, 2)
            If TOKEN.Codigo = 101 Or _
                TOKEN.Codigo = 103 Or _
                TOKEN.Codigo = 102 Then
                CR_sMatch(TOKEN.Codigo, 2)
                PR_LSTCMP()
            Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: Falta nome de campo:" + TOKEN.Lexeme
                Err.Raise(5017)
            End If
        Else
            PR_ARGSEL()
        End If

        ' Only the PR_ARGSEL path checked for 7 beforehand. The CR_ASTER and 21 paths depend on this
        ' match.
        CR_sMatch(7, 0)
        PR_FROM()
        If TOKEN.Codigo = 18 Then            'where
            ' In a SELECT the 18 is matched with action 30, while DELETE and UPDATE use 2.
            CR_sMatch(18, 30)
            PR_CONDWHR()
        End If
        If TOKEN.Codigo = 15 Then
            CR_sMatch(15, 2)
            CR_sMatch(16, 2)                 'by
            PR_CMPGRP()
        End If

        If TOKEN.Codigo = 14 Then
            CR_sMatch(14, 2)
            CR_sMatch(16, 2)                 'by
            PR_CMPORD()
        End If

        CR_iEscopo = CR_iEscopo - 1
    End Sub

    Public Sub PR_DELETE()

        CR_sMatch(34, 2)                  'deleta
        CR_sMatch(7, 0)            'from
        CR_sMatch(102, 5)         'tabela
        If TOKEN.Codigo = 102 Then
            CR_sMatch(102, 6)
        End If

        ' Semantic 9 runs after the table and its optional second 102, before any 18 is examined.
        If Not CR_sSemantica(9) Then
            Err.Raise(5017)
        End If

        If TOKEN.Codigo = 18 Then            'where
            CR_sMatch(18, 2)
            PR_CONDWHR()
        End If
    End Sub

    Public Sub PR_UPDATE()
        CR_sMatch(35, 2)                  'update
        CR_sMatch(102, 5)         'tabela
        If TOKEN.Codigo = 102 Then
            CR_sMatch(102, 6)
        End If
        ' Semantic 8 must succeed before 36 is matched.
        If Not CR_sSemantica(8) Then        'tabela
            Err.Raise(5017)
        End If

        CR_sMatch(36, 2)                    'set
        PR_CMPSET()

        If TOKEN.Codigo = 18 Then              'where
            CR_sMatch(18, 2)
            PR_CONDWHR()
        End If
    End Sub

    Public Sub PR_CMPSET()
        Do
            PR_CAMPO(2)
            CR_sMatch(CR_EQ, 2)                  'igual
            Select Case TOKEN.Codigo

                ' 28 To 32 covers 28 through 32 inclusive. These and CR_ATPROC to CR_DOLAR go to PR_CONST2,
                ' and any other token must start a PR_EXPR.
                Case 28 To 32, _
                     CR_ATPROC To CR_DOLAR
                    PR_CONST2()
                Case Else
                    PR_EXPR()
            End Select
            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 2)
        Loop

    End Sub

    Public Sub PR_INSERT()
        CR_sMatch(37, 2)                  'insert
        CR_sMatch(38, 2)                   'into

        CR_sMatch(102, 5)         'tabela
        If TOKEN.Codigo = 102 Then
            CR_sMatch(102, 6)
        End If

        If Not CR_sSemantica(8) Then        'tabela
            Err.Raise(5017)
        End If

        ' The field list is optional, but the value list is required. Their lengths are not
        ' compared here.
        If TOKEN.Codigo = CR_AP Then
            CR_sMatch(CR_AP, 2)
            PR_LSTFLD()
            CR_sMatch(CR_FP, 2)             'fecha parenteses
        End If

        CR_sMatch(39, 2)                     'values
        CR_sMatch(CR_AP, 2)
        PR_LSTVLR()
        CR_sMatch(CR_FP, 2)
    End Sub

    Public Sub PR_LSTFLD()
        Do
            PR_CAMPO(2)
            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 2)
        Loop
    End Sub

    ''' <summary>
    ''' This needs at least one value. A trailing comma makes PR_CONST2 raise on the following
    ''' token.
    ''' </summary>
    Public Sub PR_LSTVLR()

        Do
            PR_CONST2()
            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 2)
        Loop
    End Sub

    ''' <summary>
    ''' Parses one select item. PR_LSTCMP recurses back here after a comma or an operator token, so
    ''' N items nest N calls.
    ''' </summary>
    Public Sub PR_ARGSEL()

        If TOKEN.Codigo = 101 Or _
            TOKEN.Codigo = 102 Then
            CR_sMatch(TOKEN.Codigo, 2)
            If TOKEN.Codigo = 6 Then
                CR_sMatch(6, 2)
                CR_sMatch(102, 2)
            End If
            PR_LSTCMP()

        ElseIf TOKEN.Codigo = 44 Then
            CR_sMatch(TOKEN.Codigo, 4)
            If TOKEN.Codigo = 6 Then
                CR_sMatch(6, 2)
                CR_sMatch(102, 2)
            End If

            PR_LSTCMP()

        ElseIf TOKEN.Codigo = 103 Then
            CR_sMatch(103, 2)
            PR_LSTCMP()
        Else
            Select Case TOKEN.Codigo

                ' Cases 2, 3 and 4 require 6 and a 102 after the closing parenthesis. Only the CR_AP
                ' form makes that pair optional.
                Case 2, 3, 4
                    CR_sMatch(TOKEN.Codigo, 2)
                    CR_sMatch(CR_AP, 2)
                    PR_EXPR()
                    CR_sMatch(CR_FP, 2)
                    CR_sMatch(6, 2)
                    CR_sMatch(102, 2)

                Case 5
                    CR_sMatch(5, 2)
                    CR_sMatch(CR_AP, 2)

                    ' The argument is a single CR_ASTER, 101 or 102 token, not an expression.
                    If TOKEN.Codigo = CR_ASTER Then       'count(*)
                        CR_sMatch(CR_ASTER, 2)
                    ElseIf TOKEN.Codigo = 101 _
                    Or TOKEN.Codigo = 102 Then
                        CR_sMatch(TOKEN.Codigo, 2)
                    Else
                        ERRO.CodErro = 3
                        ERRO.MsgErro = "*** Sintaxe: argumento inválido:" + TOKEN.Lexeme
                        Err.Raise(5017)
                    End If
                    CR_sMatch(CR_FP, 2)
                    CR_sMatch(6, 2)
                    CR_sMatch(102, 2)

                Case CR_AP
                    CR_sMatch(CR_AP, 2)
                    PR_EXPR()
                    CR_sMatch(CR_FP, 2)
                    If TOKEN.Codigo = 6 Then
                        CR_sMatch(6, 2)
                        CR_sMatch(102, 2)
                    End If

                Case Else
                    ERRO.CodErro = 3
                    ERRO.MsgErro = "*** Sintaxe: argumento inválido:" + TOKEN.Lexeme
                    Err.Raise(5017)
            End Select
            PR_LSTCMP()
        End If

        ' Nothing is consumed after the nested call returns, so every level repeats this check on
        ' the same token.
        If TOKEN.Codigo <> 7 Then
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: era esperada a cláusula FROM"
            Err.Raise(5017)
        End If
    End Sub

    Public Sub PR_LSTCMP()

        If TOKEN.Codigo = CR_VRG Then
            CR_sMatch(CR_VRG, 2)
            PR_ARGSEL()
        Else
            Select Case TOKEN.Codigo
                Case CR_ASTER, CR_MAIS, _
                     CR_MENOS, CR_DIVIDIR
                    CR_sMatch(TOKEN.Codigo, 2)
                    PR_ARGSEL()
                Case Else
                    'nao faz nada
            End Select
        End If
    End Sub

    ''' <summary>
    ''' This reads one operand and at most one operator. Longer expressions continue in PR_FATOR.
    ''' Constants here go through PR_CONST2, but PR_FATOR uses PR_CONST, so the same literal gets
    ''' different actions depending on its position.
    ''' </summary>
    Public Sub PR_EXPR()        'denotação da expressão
        Select Case TOKEN.Codigo
            Case 101, 102, 104, 105
                CR_sMatch(TOKEN.Codigo, 2)

            Case 29, 30, CR_CERQUILHA, CR_PORCENT
                PR_CONST2()

            Case Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: expressão incorreta:" + TOKEN.Lexeme
                Err.Raise(5017)
        End Select
        Select Case TOKEN.Codigo
            Case CR_ASTER, _
                    CR_MAIS, _
                    CR_MENOS, _
                    CR_DIVIDIR
                CR_sMatch(TOKEN.Codigo, 2)         'operador aritmetico
                PR_FATOR()                              'fator
            Case Else
                'nao faz nada
        End Select
    End Sub

    ''' <summary>
    ''' After the operand, a CR_AP opens a parenthesized PR_EXPR, an operator recurses here, and
    ''' another operand token hands over to PR_EXPR.
    ''' </summary>
    Public Sub PR_FATOR()
        Select Case TOKEN.Codigo
            Case 101, 102, _
                104, 105
                CR_sMatch(TOKEN.Codigo, 2)

            Case 29, 30, CR_CERQUILHA, CR_PORCENT
                PR_CONST()

            Case Else

                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: expressão incorreta:" + TOKEN.Lexeme
                Err.Raise(5017)
        End Select
        Select Case TOKEN.Codigo
            Case CR_AP
                CR_sMatch(CR_AP, 2)
                PR_EXPR()
                CR_sMatch(CR_FP, 2)
            Case CR_ASTER, _
                    CR_MAIS, _
                    CR_MENOS, _
                    CR_DIVIDIR
                CR_sMatch(TOKEN.Codigo, 2)
                PR_FATOR()
            Case 101, 102, _
                    104, 105, _
                    29, 30, CR_CERQUILHA, CR_PORCENT
                PR_EXPR()
            Case Else
                'nao faz nada
        End Select
    End Sub

    ''' <summary>
    ''' CR_sWCond is emptied at the start of every FROM, including the FROM of an IN subquery.
    ''' </summary>
    Public Sub PR_FROM()
        'detecta se from é (relacao) ou [relacao]

        CR_sWCond = ""

        ' Each parenthesis level holds one PR_ALFA operand and exactly one PR_BETA join, so more
        ' joins need nested parentheses. CR_sSemantica(15) runs only after the outer CR_FP is
        ' matched.
        If TOKEN.Codigo = CR_AP Then      'abre ( com relacao multipla
            CR_sMatch(CR_AP, 0)
            PR_ALFA()                                   'pode ser varios joins
            PR_BETA()                                   'serah precedido por
            '                                   ( ou por um nome de tabela
            CR_sMatch(CR_FP, 14)   'fecha )
            If Not CR_sSemantica(15) Then
                Err.Raise(5017)
            End If
        ElseIf TOKEN.Codigo = 102 Then
            PR_LSTTAB()
        Else
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: cláusula FROM mal especificada:" + TOKEN.Lexeme
            Err.Raise(5017)
        End If

    End Sub

    ''' <summary>
    ''' This needs at least one table, with tables separated by commas. Each name is followed either
    ''' by a second 102 (action 11) or by CR_sSemantica(12). Semantic 7 runs once, after the whole
    ''' list.
    ''' </summary>
    Public Sub PR_LSTTAB()

        Do
            CR_sMatch(102, 10)     'nome de tabela
            If TOKEN.Codigo = 102 Then
                CR_sMatch(102, 11)
            Else
                If Not CR_sSemantica(12) Then
                    Err.Raise(5017)
                End If
            End If

            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 0)             'continua tabelas
        Loop
        If Not CR_sSemantica(7) Then   '1 tabela como from
            Err.Raise(5017)
        End If
    End Sub

    ''' <summary>
    ''' On any token other than 102 or CR_AP nothing is consumed, and PR_BETA then reports that token
    ''' as an invalid JOIN operator.
    ''' </summary>
    Public Sub PR_ALFA()

        If TOKEN.Codigo = 102 Then
            CR_sMatch(102, 10)
            If TOKEN.Codigo = 102 Then
                CR_sMatch(102, 11)
            Else
                If Not CR_sSemantica(12) Then
                    Err.Raise(5017)
                End If
            End If
        ElseIf TOKEN.Codigo = CR_AP Then
            CR_sMatch(CR_AP, 0)
            PR_ALFA()
            PR_BETA()
            CR_sMatch(CR_FP, 14)
        End If

    End Sub

    ''' <summary>
    ''' This needs 8, 9 or 25, then 10, then a table that follows the same second-102-or-semantic-12
    ''' rule as PR_LSTTAB, then 12 and a PR_COND condition.
    ''' </summary>
    Public Sub PR_BETA()

        If TOKEN.Codigo = 8 Or _
                    TOKEN.Codigo = 9 Or _
                    TOKEN.Codigo = 25 Then
            CR_sMatch(TOKEN.Codigo, 13)            'inner outer left
            CR_sMatch(10, 0)            'join
            CR_sMatch(102, 10)        'nome de tabela
            If TOKEN.Codigo = 102 Then
                CR_sMatch(102, 11)
            Else
                If Not CR_sSemantica(12) Then
                    Err.Raise(5017)
                End If
            End If
            CR_sMatch(12, 0)             'ON

            PR_COND()

        Else
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: operador JOIN inválido: " + TOKEN.Lexeme
            Err.Raise(5017)
        End If

    End Sub

    Public Sub PR_COND()
    'nao pode aceitar beta e igual por ter a gramatica ambigua!

        'verifica se eh <cond>::=<cond1> or <cond1>
        '!!!! somente !!!!
        '<cond>::= <cond1> or <cond1> é o único local para uso do or
        '<cond1> and <cond1> sem ( ) é válido.
        'funciona por decisao preditiva, visto que APENAS o OR dá
        'escopo ao <cond> enquanto que o AND dá escopo ao <cond1>
        If TOKEN.Codigo = CR_AP Then
            ' The parentheses hold a single PR_COND1 chain. That chain stops on CR_FP, which is
            ' matched here.
            CR_sMatch(CR_AP, 20)   '(
            PR_COND1()
            CR_sMatch(CR_FP, 20) ')
        ElseIf TOKEN.Codigo = 101 Or _
               TOKEN.Codigo = 102 Then
                PR_COND1()
        ElseIf TOKEN.Codigo = 13 Then
                PR_COND1()
        Else
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: condição inválida"
            Err.Raise(5017)
        End If

    End Sub

    ''' <summary>
    ''' Recursion on 23 or 24 at the end means N chained conditions nest N calls. A parenthesized
    ''' part can still be followed by 23 or 24.
    ''' </summary>
    Public Sub PR_CONDWHR()

        Dim bt As Short

        'detecta (<cond1>)
        '        op_pred_ect
        '        op_pred_ect (<cond1>)
        If TOKEN.Codigo = CR_AP Then
            CR_sMatch(CR_AP, 20)
            PR_CONDWHR()
            CR_sMatch(CR_FP, 20)
        Else          '!! apenas uma das opcoes acima !!!
            ' If the left side is none of 13, 101 or 102, nothing is matched and the token goes
            ' straight to the operator checks.
            If TOKEN.Codigo = 13 Then
                'verifica se eh (nome de campo) ou apenas nome de campo
                If CR_iDbClasse = 0 Then       'no dao usa parenteses no campo
                    bt = 0
                Else
                    bt = 20
                End If
                CR_sMatch(13, bt)
                CR_sMatch(CR_AP, bt)          '(
                PR_CAMPO(20)
                CR_sMatch(CR_FP, bt)          ')
            ElseIf TOKEN.Codigo = 101 Or _
             TOKEN.Codigo = 102 Then
                CR_sMatch(TOKEN.Codigo, 20)
            End If

            If TOKEN.Codigo = 26 Then      'like
                CR_sMatch(26, 20)
                If TOKEN.Codigo = 27 Then
                    CR_sMatch(27, 20)
                End If
                CR_sMatch(28, 20)

            ElseIf TOKEN.Codigo = 40 Then
                CR_sMatch(40, 20)
                CR_sMatch(CR_DOLAR, 0)
                CR_sMatch(102, 28)

            Else
                ' An optional 27 may precede any operator below, including 22 and 33.
                If TOKEN.Codigo = 27 Then
                    CR_sMatch(27, 20)
                End If

                Select Case TOKEN.Codigo
                    Case CR_GT, CR_LS, CR_GTEQ, CR_LSEQ, CR_DIFER, CR_EQ
                        'operador predicado puro
                        CR_sMatch(TOKEN.Codigo, 20)
                        PR_IDENT()

                    Case 22              'between
                        CR_sMatch(22, 20)
                        PR_CONST()                                  'x contido em
                        CR_sMatch(23, 20)             'y
                        PR_CONST()

                    Case 33               'in
                        CR_sMatch(33, 20)
                        ' After 41 the parentheses hold constants. Otherwise they must hold a full
                        ' SELECT.
                        If TOKEN.Codigo = 41 Then
                            CR_sMatch(41, 0)
                            CR_sMatch(CR_AP, 20)
                            PR_LSTCST()                             'lista constte
                            CR_sMatch(CR_FP, 20)
                        Else
                            CR_sMatch(CR_AP, 20)
                            ' The outer CR_sJCond is saved and cleared so that the subquery starts
                            ' from an empty value. It is popped back before the closing
                            ' parenthesis, so the push and the pop must stay paired around
                            ' PR_SELECT.
                            CR_fPush(CR_sJCond)           'empilha
                            CR_sJCond = ""
                            PR_SELECT()
                            'recupera sJcond
                            CR_sJCond = CType(CR_fPop(), String)      'desempilha
                            CR_sMatch(CR_FP, 20)
                        End If

                    Case 42
                        CR_sMatch(42, 35)
                        CR_sMatch(CR_AP, 20)
                        PR_CONDWHR()
                        PR_CONST()
                        PR_CONDWHR()
                        PR_CONST()
                        CR_sMatch(CR_FP, 20)
                        PR_CONDWHR()

                    Case CR_VRG
                        CR_sMatch(CR_VRG, 20)

                    Case Else
                        ERRO.CodErro = 3
                        ERRO.MsgErro = "*** Sintaxe: operador ilegal ou condição mal formada: " + TOKEN.Lexeme
                        Err.Raise(5017)
                End Select
            End If
        End If
        If TOKEN.Codigo = 23 Or _
            TOKEN.Codigo = 24 Then
            CR_sMatch(TOKEN.Codigo, 2)
            PR_CONDWHR()
        End If
    End Sub

    Public Sub PR_IDENT()
        'mascara operandos do where

        Dim bt As Short

        If TOKEN.Codigo = 13 Then
            'verifica se eh (nome de campo) ou apenas nome de campo
            If CR_iDbClasse = 0 Then       'no dao usa parenteses no campo
                bt = 0
            Else
                bt = 20
            End If
            CR_sMatch(13, bt)
            CR_sMatch(CR_AP, bt)          '(
            PR_CAMPO(20)
            CR_sMatch(CR_FP, bt)          ')
            'no where pode ter parenteses redundantes. (campo)=2
            'como o motor nao aceita, como campo só pode ser ident,
            'descarta-se esses parenteses assim que primeiro identificador
            'for conhecido como nome de campo

        ElseIf TOKEN.Codigo = 101 Or _
            TOKEN.Codigo = 102 Then
            ' A CR_ATPROC right after the field is matched with action 21. Any token other than 13, 101
            ' or 102 must be a constant for PR_CONST.
            CR_sMatch(TOKEN.Codigo, 20)            'campo
            If TOKEN.Codigo = CR_ATPROC Then
                CR_sMatch(CR_ATPROC, 21)
            End If
        Else
            PR_CONST()
        End If
    End Sub

    ''' <summary>
    ''' Each case accepts either of two prefix codes. The inner If only chooses which one to match;
    ''' the value that follows is the same for both.
    ''' </summary>
    Public Sub PR_CONST()

        Select Case TOKEN.Codigo
            Case 28
                CR_sMatch(28, 17)
            Case 29, CR_CERQUILHA
                If TOKEN.Codigo = 29 Then
                    CR_sMatch(29, 0)
                Else
                    CR_sMatch(CR_CERQUILHA, 0)
                End If
                If TOKEN.Codigo = 104 Then
                    CR_sMatch(104, 25)
                Else
                    CR_sMatch(105, 20)
                End If

            Case 30, CR_PORCENT
                If TOKEN.Codigo = 30 Then
                    CR_sMatch(30, 0)
                Else
                    CR_sMatch(CR_PORCENT, 0)
                End If
                CR_sMatch(105, 20)

            Case 31, CR_ATPROC
                If TOKEN.Codigo = 31 Then
                    CR_sMatch(31, 0)
                Else
                    CR_sMatch(CR_ATPROC, 0)
                End If
                CR_sMatch(106, 26)

            Case 32, CR_DOLAR
                If TOKEN.Codigo = 32 Then
                    CR_sMatch(32, 0)
                Else
                    CR_sMatch(CR_DOLAR, 0)
                End If
                ' A 105 after this prefix is relabelled 102 before matching, so both codes reach
                ' action 27 as a 102.
                If TOKEN.Codigo = 105 Then
                    TOKEN.Codigo = 102
                End If
                CR_sMatch(102, 27)

            Case Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: identificador inválido: " + TOKEN.Lexeme
                Err.Raise(5017)

        End Select

    End Sub

    ''' <summary>
    ''' Unlike PR_CONST and PR_CONST2 there is no bare 28 case, and every value is matched with
    ''' action 243.
    ''' </summary>
    Public Sub PR_CONST1()

        Select Case TOKEN.Codigo

            Case 29, CR_CERQUILHA
                If TOKEN.Codigo = 29 Then
                    CR_sMatch(29, 0)
                Else
                    CR_sMatch(CR_CERQUILHA, 0)
                End If
                CR_sMatch(104, 243)

            Case 30, CR_PORCENT
                If TOKEN.Codigo = 30 Then
                    CR_sMatch(30, 0)
                Else
                    CR_sMatch(CR_PORCENT, 0)
                End If
                CR_sMatch(105, 243)

            Case 31, CR_ATPROC
                If TOKEN.Codigo = 31 Then
                    CR_sMatch(31, 0)
                Else
                    CR_sMatch(CR_ATPROC, 0)
                End If
                CR_sMatch(106, 243)

            Case 32, CR_DOLAR
                If TOKEN.Codigo = 32 Then
                    CR_sMatch(32, 0)
                Else
                    CR_sMatch(CR_DOLAR, 0)
                End If
                If TOKEN.Codigo = 105 Then
                    TOKEN.Codigo = 102
                End If
                CR_sMatch(102, 243)

            Case Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: identificador inválido: " + TOKEN.Lexeme
                Err.Raise(5017)

        End Select

    End Sub

    Public Sub PR_CONST2()

        Select Case TOKEN.Codigo

            Case 28
                CR_sMatch(28, 17)

            Case 29, CR_CERQUILHA
                If TOKEN.Codigo = 29 Then
                    CR_sMatch(29, 0)
                Else
                    CR_sMatch(CR_CERQUILHA, 0)
                End If
                ' A 105 after this prefix is accepted here as a 104, so both reach action 32.
                ' PR_CONST instead matches 104 and 105 with different actions (25 and 20).
                If TOKEN.Codigo = 105 Then
                    TOKEN.Codigo = 104
                End If
                CR_sMatch(104, 32)

            Case 30, CR_PORCENT
                If TOKEN.Codigo = 30 Then
                    CR_sMatch(30, 0)
                Else
                    CR_sMatch(CR_PORCENT, 0)
                End If

                CR_sMatch(105, 32)

            Case 31, CR_ATPROC
                If TOKEN.Codigo = 31 Then
                    CR_sMatch(31, 0)
                Else
                    CR_sMatch(CR_ATPROC, 0)
                End If

                ' A prefix followed directly by a comma has no value of its own. The token is
                ' relabelled 106 with an empty lexeme only while CR_sSemantica(32) runs, and the
                ' comma itself is not consumed.
                If TOKEN.Codigo = CR_VRG Then
                    'converte campo em valor
                    TOKEN.Codigo = 106
                    TOKEN.Lexeme = ""
                    CR_sSemantica(32)      'gera a data automatico agora.
                    ' Restoring code CR_VRG and lexeme "," lets the caller's list loop still see the
                    ' separator. Without it a 106 token would be left in the stream. Only a comma
                    ' triggers this path; before any other token a 106 value must follow.
                    TOKEN.Codigo = CR_VRG         'recoloca as coisas no seu lugar
                    TOKEN.Lexeme = ","
                Else
                    CR_sMatch(106, 32)
                End If


            Case 32, CR_DOLAR
                If TOKEN.Codigo = 32 Then
                    CR_sMatch(32, 0)
                Else
                    CR_sMatch(CR_DOLAR, 0)
                End If

                ' This is the same handling as the 31/CR_ATPROC branch, except that the token is set to
                ' 102 during CR_sSemantica(32).
                If TOKEN.Codigo = CR_VRG Then
                    'converte campo em valor
                    TOKEN.Codigo = 102
                    TOKEN.Lexeme = ""
                    CR_sSemantica(32)      'apanha automatico
                    TOKEN.Codigo = CR_VRG
                    TOKEN.Lexeme = ","
                Else
                    If TOKEN.Codigo = 105 Then
                        TOKEN.Codigo = 102
                    End If
                    CR_sMatch(102, 32)
                End If

            Case Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: identificador inválido: " + TOKEN.Lexeme
                Err.Raise(5017)

        End Select

    End Sub

    ''' <summary>
    ''' This needs at least one field, and a 19 or 20 after a field is optional.
    ''' </summary>
    Public Sub PR_CMPORD()
        'order by

        Do
            If TOKEN.Codigo = 101 Or _
             TOKEN.Codigo = 102 Then
                CR_sMatch(TOKEN.Codigo, 2)
                If TOKEN.Codigo = 19 Or _
                 TOKEN.Codigo = 20 Then
                    CR_sMatch(TOKEN.Codigo, 2)
                End If
            Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: ordenação deve ser por campo: " + TOKEN.Lexeme
                Err.Raise(5017)
            End If
            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 2)
        Loop
    End Sub

    Public Sub PR_CMPGRP()
        'group by

        Do
            If TOKEN.Codigo = 101 Or _
             TOKEN.Codigo = 102 Then
                CR_sMatch(TOKEN.Codigo, 2)
            Else
                ERRO.CodErro = 3
                ERRO.MsgErro = "*** Sintaxe: grupamento deve ser por campo: " + TOKEN.Lexeme
                Err.Raise(5017)
            End If
            If TOKEN.Codigo <> CR_VRG Then Exit Do
            CR_sMatch(CR_VRG, 2)
        Loop
    End Sub

    ''' <summary>
    ''' pRS is passed through as the action for CR_sMatch. Only 101 and 102 are accepted.
    ''' </summary>
    Public Sub PR_CAMPO(ByVal pRS As Short)

        If TOKEN.Codigo = 101 Then
            CR_sMatch(101, pRS)
        ElseIf TOKEN.Codigo = 102 Then
            CR_sMatch(102, pRS)
        Else
            ERRO.CodErro = 3
            ERRO.MsgErro = "*** Sintaxe: esperava ID para o campo " + TOKEN.Lexeme
            Err.Raise(5017)
        End If
    End Sub

End Module
