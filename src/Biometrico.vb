''' <summary>
''' Builds a numeric password from the current year, hour, month and day, doubled and offset by
''' numeroSuc.
''' </summary>
Public Class Biometrico
    Public Function CreaPass(ByVal numeroSuc As Integer)

        Dim pass As String = ""
        Dim res As Integer = 0

        Dim Dia As String = String.Format("{0:00}", Now.Day)
        Dim Mes As String = String.Format("{0:00}", Now.Month)
        Dim Ano As String = Now.Year.ToString.Substring(2)
        Dim Hora As String = String.Format("{0:00}", Now.Hour)

        pass = Ano & Hora & Mes & Dia

        'multiplico x 2
        res = Convert.ToInt32(pass)
        ' For example, 5 March 2024 at 14h gives 24140305, which doubles to 48280610 and, plus 7,
        ' gives 48280617.
        res = (res * 2) + numeroSuc
        pass = res.ToString
        Return pass
    End Function
End Class
