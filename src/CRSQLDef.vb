Option Explicit On

Friend Module CRSQLDef
    '	Tipos, códigos dos tokens e leitura do fonte usados por CRSQLLib e CRSQLPrd

    Public Structure TD_Token
        Dim Codigo As Short
        Dim Lexeme As String
        Dim TabLexeme As String
        Dim Classe As Short
        Dim Tipo As Short
        Dim Ender As Short
    End Structure

    Public Structure TD_Erro
        Dim CodErro As Integer
        Dim MsgErro As String
    End Structure

    Public Structure TD_TabSimbolo
        Dim NomeTab As String
        Dim [Alias] As String
        Dim TpJoin As Short
        Dim JCond As String
        Dim Escopo As Short
        Dim Link As Short
    End Structure

    Public Structure TD_SQLAssbly
        Dim NomeTab As String
        Dim [Alias] As String
    End Structure

    Public Structure TD_PalRes
        Dim ident As String
    End Structure

    ' 104 e 105, números com e sem vírgula decimal, ficam como literais no parser.
    Public Const CR_CAMPO As Short = 101
    Public Const CR_CTE As Short = 102
    Public Const CR_POINTAST As Short = 103
    Public Const CR_DATA As Short = 106

    ' Símbolos, na ordem de CR_sCarregaTokens.
    Public Const CR_AP As Short = 120
    Public Const CR_FP As Short = 121
    Public Const CR_ASTER As Short = 122
    Public Const CR_VRG As Short = 123
    Public Const CR_GT As Short = 124
    Public Const CR_LS As Short = 125
    Public Const CR_GTEQ As Short = 126
    Public Const CR_LSEQ As Short = 127
    Public Const CR_DIFER As Short = 128
    Public Const CR_MAIS As Short = 129
    Public Const CR_MENOS As Short = 130
    Public Const CR_DIVIDIR As Short = 131
    Public Const CR_EQ As Short = 132
    Public Const CR_ATPROC As Short = 133
    Public Const CR_CERQUILHA As Short = 134
    Public Const CR_PORCENT As Short = 135
    Public Const CR_DOLAR As Short = 136

    ''' <summary>
    ''' CR_sTexto and CR_iPosTexto are the reading state shared by all readers of the source.
    ''' CR_fTraduz stores the statement here and sets CR_iPosTexto to 0 and CR_iLinha to 1, and
    ''' CR_fsProximo then advances the position.
    ''' </summary>
    Public CR_sTexto As String = ""
    Public CR_iPosTexto As Integer, CR_iLinha As Integer

    ''' <summary>
    ''' Reads the character after CR_iPosTexto and moves to it, or gives "" past the end.
    ''' </summary>
    Public Function CR_fsProximo() As String
        ' The position moves before the read, so 0 means nothing has been read yet. For "AB" the
        ' calls give "A" (position 1), then "B" (2), then "" (3), and each later call keeps
        ' raising the position past the end.
        CR_iPosTexto += 1
        If CR_iPosTexto > Len(CR_sTexto) Then
            CR_fsProximo = ""
        Else
            CR_fsProximo = Mid(CR_sTexto, CR_iPosTexto, 1)
        End If
    End Function

    Public Function CR_fLetra(ByVal pCar As String) As Boolean
        ' The empty-string check comes first because Char.IsLetter with index 0 throws on an empty
        ' string. This makes the end-of-text value "" not a letter. Accented letters count as
        ' letters.
        CR_fLetra = pCar <> "" AndAlso Char.IsLetter(pCar, 0)
    End Function

    Public Function CR_fDigito(ByVal pCar As String) As Boolean
        ' Like with a single bracket pattern matches exactly one character, so "" and "12" both
        ' give False.
        CR_fDigito = pCar Like "[0-9]"
    End Function

End Module
