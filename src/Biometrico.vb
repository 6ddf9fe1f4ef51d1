Public Class Biometrico
    Public Function CreaPass(ByVal numeroSuc As Integer)

        Dim pass As String = ""
        Dim res As Integer = 0

        Dim Dia As String = Now.Day
        Dim Mes As String = Now.Month
        Dim Ano As String = Now.Year
        Dim Hora As String = Now.Hour

        Dia = String.Format("{0:00}", Convert.ToInt32(Dia))
        Mes = String.Format("{0:00}", Convert.ToInt32(Mes))
        Ano = String.Format("{0:00}", Convert.ToInt32(Ano))

        Ano = Ano.Substring(2)
        Hora = String.Format("{0:00}", Convert.ToInt32(Hora))
        pass = Ano & Hora & Mes & Dia

        'multiplico x 2
        res = Convert.ToInt32(pass)
        res = (res * 2) + numeroSuc
        pass = res.ToString.Trim
        Return pass
    End Function
End Class
