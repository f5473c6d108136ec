''' <summary>
''' Report helpers shared by the modules.
''' </summary>
Module CR77LibRelats

    ''' <summary>
    ''' Places the report's preview window where the user left it (CR_sGetRPreviewDim reads the
    ''' position and size kept in the registry) and titles it.
    ''' </summary>
    Public Sub CR_s77SetRPreviewDim(ByRef pRelatorio As CRRelMgr80.CRGerenciadorRelatorios, ByVal pTitulo As String)
        CR_sGetRPreviewDim()
        With pRelatorio
            .WindowTitle = pTitulo
            .WindowTop = RP_iTop
            .WindowLeft = RP_iLeft
            .WindowWidth = RP_iWidth
            .WindowHeight = RP_iHeight
        End With
    End Sub

End Module
