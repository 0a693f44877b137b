''' <summary>
''' Formats the parts of a Date as two-digit text and joins them into a six-character year-month-day
''' stamp, which the logger uses for its daily folder names; it also computes a difference in years.
''' </summary>
Module Control_Fechas

    Function GeneraFecha6Dig(ByVal Fecha As Date)
        ' Order is year, month, day, so 5 March 2024 gives "240305".
        GeneraFecha6Dig = Year2Dig(Fecha) & Mes2Dig(Fecha) & Dia2Dig(Fecha)
        Return GeneraFecha6Dig
    End Function

    Function Edad(ByVal Nacimiento As Date, ByVal Actual As Date)
        Dim TmpAnyos As Object

        ' Only the years are subtracted, so 31 Dec 2000 to 1 Jan 2001 gives 1.
        TmpAnyos = Actual.Date.Year - Nacimiento.Date.Year

        Return TmpAnyos
    End Function

    Function Dia2Dig(ByVal Fecha As Date)
        Dim TmpDia As String = "0"
        ' Len minus one is 0 for days 1–9, which are padded to "05", and 1 for days 10–31.
        Select Case Len(Fecha.Day.ToString) - 1
            Case Is = 0
                TmpDia = "0" & Fecha.Day.ToString
            Case Is = 1
                TmpDia = Fecha.Day.ToString
        End Select
        Return TmpDia
    End Function

    Function Mes2Dig(ByVal Fecha As Date)
        Dim TmpMes As String = "0"
        Select Case Len(Fecha.Month.ToString) - 1
            Case Is = 0
                TmpMes = "0" & Fecha.Month.ToString
            Case Is = 1
                TmpMes = Fecha.Month.ToString
        End Select
        Return TmpMes
    End Function

    Function Year2Dig(ByVal Fecha As Date) As String
        Dim TmpYear As String = "0"
        Select Case Len(Fecha.Year.ToString) - 1
            Case Is = 0
                TmpYear = "0" & Fecha.Year.ToString
            Case Is = 1
                TmpYear = Fecha.Year.ToString
            Case Is = 2
                ' Starts at Len-1, so "2024" yields Mid(..., 3, 2) = "24".
                TmpYear = Mid(Fecha.Year.ToString, CInt(Val(Len(Fecha.Year.ToString) - 1)), 2)
            Case Is = 3
                TmpYear = Mid(Fecha.Year.ToString, CInt(Val(Len(Fecha.Year.ToString) - 1)), 2)
        End Select
        Return TmpYear
    End Function

End Module
