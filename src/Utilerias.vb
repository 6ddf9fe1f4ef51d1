Imports System
Imports System.Web

Public Class Utilerias

    Public Function ArchivoEvneza(ByVal intEmpresa As Integer, ByVal intSucursal As Integer, ByVal dtFecha As Date, ByVal dblFolio As Double)
        Dim strArchivo As String
        ' Builds a relative path under Temp: "T", the company padded to 2 digits, the branch
        ' padded to 4, the four-digit year, the month padded to 2, the folio padded to 8, then
        ' ".Evneza". For example, company 1, branch 25, month 3, folio 123 gives T010025, then the
        ' year, then 0300000123.Evneza. PadLeft never shortens a value, so a longer number widens
        ' the name.
        strArchivo = "Temp\" & "T" & intEmpresa.ToString.Trim.PadLeft(2, "0") & intSucursal.ToString.Trim.PadLeft(4, "0") & dtFecha.Year.ToString.Trim & dtFecha.Month.ToString.Trim.PadLeft(2, "0") & dblFolio.ToString.Trim.PadLeft(8, "0") & ".Evneza"
        Return strArchivo
    End Function


    'FUNCIONES DIGITO VERIFICADOR POR PRODUCTO---------------------------------------
    Public Function CalculaDigitoV(ByVal strCadena As String) As Integer
        Dim strCaracter As String = ""
        Dim iCaracter As Integer = 0
        Dim iSumaTot As Integer = 0
        Dim iSuma As Integer = 0
        Dim iDigitoV As Integer = 0
        Dim iPeso As Integer = 2 '(2 y 1)
        Dim iDecena As Integer = 0
        ' Walks the trimmed code from the rightmost digit, weighting the digits 2, 1, 2, 1 and so
        ' on. Any character that is not a digit makes Convert.ToInt16 throw FormatException.
        For xI As Integer = strCadena.Trim.Length - 1 To 0 Step -1
            strCaracter = strCadena.Trim.Substring(xI, 1)
            iCaracter = Convert.ToInt16(strCaracter)
            iSuma = iCaracter * iPeso
            If iPeso = 1 Then
                iPeso = 2
            Else
                iPeso = 1
            End If
            If iSuma > 9 Then
                ' A product is at most 9 × 2 = 18, so adding its two digits is enough. For
                ' example, 14 becomes 1 + 4 = 5.
                iSuma = Convert.ToInt16(iSuma.ToString.Trim.Substring(0, 1)) + Convert.ToInt16(iSuma.ToString.Trim.Substring(1, 1))
            End If
            iSumaTot = iSumaTot + iSuma
        Next
        ' Rounds the total up to the next ten and keeps the difference from 0 to 9. For example,
        ' "4567" totals 5 + 6 + 1 + 4 = 16, giving 20 - 16 = 4; a total of 20 gives 0.
        iDecena = (iSumaTot \ 10 + 1) * 10
        iDigitoV = (iDecena - iSumaTot) Mod 10
        Return iDigitoV
    End Function
End Class
