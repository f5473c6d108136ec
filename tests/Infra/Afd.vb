''' <summary>
''' Writes the lines of AFD files (the punch clock's record of punches) as the clocks do: a header
''' (type 1), punches (type 3) and a trailer, at the fixed positions the import reads.
''' </summary>
Friend Module Afd

    ''' <summary>
    ''' The header: NSR 0, type 1, employer CNPJ, CEI, company name, clock serial, the period
    ''' (ddmmyyyy) and the generation date and time, 232 characters.
    ''' </summary>
    Function Cabecalho(ByVal razaoSocial As String, ByVal inicio As String, ByVal fim As String) As String
        Return "000000000" & "1" & "1" & "12345678000199" & "000000000000" & razaoSocial.PadRight(150) &
               "00004003650012345" & inicio & fim & "01032024" & "1030"
    End Function

    ''' <summary>
    ''' A punch: NSR, type 3, date (ddmmyyyy), time (hhmm) and the 12-digit PIS.
    ''' </summary>
    Function Marcacao(ByVal nsr As Integer, ByVal data As String, ByVal hora As String, ByVal pis As String) As String
        Return nsr.ToString("000000000") & "3" & data & hora & pis.PadLeft(12, "0"c)
    End Function

    Function Trailer(ByVal quantidade As Integer) As String
        Return "999999999" & "000000000" & quantidade.ToString("000000000") & "000000000" & "000000000" & "9"
    End Function

    ''' <summary>
    ''' A whole file: header, the punches given and the trailer, with CR LF line ends.
    ''' </summary>
    Function Arquivo(ByVal ParamArray marcacoes As String()) As String
        Dim linhas As New List(Of String) From {Cabecalho("CONSTRUCAO ALFA LTDA", "01022024", "29022024")}
        linhas.AddRange(marcacoes)
        linhas.Add(Trailer(marcacoes.Length))
        Return String.Join(vbCrLf, linhas) & vbCrLf
    End Function

End Module
