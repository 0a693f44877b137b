Module Control_Time
    'Retorna con formato hh-mm-ss
    Function Time_String() As String
        ' Colons are not allowed in Windows file names, so dashes keep the result usable there.
        Return Replace(TimeString, ":", "-")
    End Function
End Module
