Option Explicit On

' Traduz: lê um comando por linha da entrada padrão e escreve a tradução, ou ERRO <código>: <mensagem>.
' Uso: Traduz <classe> [esquema]
Module Program
    Sub Main(ByVal pArgs() As String)
        Dim oTradutor As New CRSQLTradutor
        Dim sEsquema As String = If(pArgs.Length > 1, pArgs(1), "")
        Dim sLinha As String = Console.ReadLine()

        Do While sLinha IsNot Nothing
            Dim sSaida As String = oTradutor.CR_fTraduz(sLinha, CShort(pArgs(0)), sEsquema)
            If sSaida = "" Then
                Console.WriteLine("ERRO " & oTradutor.CodErro & ": " & oTradutor.MsgErro)
            Else
                Console.WriteLine(sSaida)
            End If
            sLinha = Console.ReadLine()
        Loop
    End Sub
End Module
