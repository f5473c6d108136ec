''' <summary>
''' Record types shared by the modules. Like the VB6 user types they replace, they are Structures:
''' the code declares and copies them without New.
''' </summary>
Module CR77LibTipos

    ''' <summary>
    ''' The session: the open database, the signed-in user, the station, the selected company, the
    ''' licence figures and the folders and options of the installation (HSIS, and ZENTATRA, which
    ''' boot-up points at the same session).
    ''' </summary>
    Public Structure TD_HUMANUS
        Dim BDAberto As Boolean
        Dim BDClasse As Short
        Dim BDCnxString As String
        Dim BDCnxStrRelat As String
        Dim BDConexao As ADODB.Connection
        Dim BDDSN As String
        Dim BDMetodo As Short
        Dim BDModelo As String
        Dim CodEmpresa As String
        Dim ConfEncModulo As Short
        Dim Custom As Boolean
        Dim CustomID As String
        Dim DadosPrograma As String
        Dim DefaultUserName As String
        Dim DiretorioComponentes As String
        Dim DiretorioRoot As String
        Dim DiretorioTemp As String
        Dim GeraTrilha As Boolean
        Dim HelpFile As String
        Dim MostraTituloTBar As Boolean
        Dim NomeEmpresa As String
        Dim NomeEstacao As String
        Dim NroChaveEmpresa As Integer
        Dim NroChaveModKey As Integer
        Dim NroChaveModulo As Integer
        Dim NroEstacao As Short
        Dim NroModulo As Short
        Dim NroPessoasCadastradas As Integer
        Dim NroPessoasContratadas As Integer
        Dim PrimeiroLogin As Boolean
        Dim SysAdmin As Boolean
        Dim TipoLicenca As Short
        Dim TipoPessoaPadrao As String
        Dim UsrNivel As Short
        Dim UsrNome As String
        Dim UsrNomeNivel As String
        Dim UsrPrivilegioNivel As String
        Dim VERSAO As String
        Dim WithNolock As String
    End Structure

    ''' <summary>
    ''' Name and executable of a module of the installation (CR_vModulo, indexed by module number).
    ''' </summary>
    Public Structure TD_Modulo
        Dim Nome As String
        Dim Exec As String
    End Structure

    ''' <summary>
    ''' Privilege text of each resource of this module (A_Priv).
    ''' </summary>
    Public Structure TD_Privilegio
        Dim CadColab As String
        Dim CadGrupoHorario As String
        Dim CadHorario As String
        Dim CadJornada As String
        Dim CadCracha As String
        Dim CadLocais As String
        Dim CadFabricantes As String
        Dim CadDispositivos As String
        Dim CadOcorrPonto As String
        Dim CadMotivoAFDT As String
        Dim CadDiaPonte As String
        Dim Parametros As String
        Dim LSTMRCIMP As String
        Dim PROCESSAM As String
        Dim LISTAOCORR As String
        Dim LISTAAPURA As String
        Dim EXPFOLHA As String
        Dim BancoHoras As String
        Dim CPONTO As String
        Dim TurmaEscala As String
        Dim EscServTurma As String
        Dim EscServ As String
        Dim HISTHORAR As String
        Dim ABONOCOLET As String
        Dim Competencia As String
        Dim ALTCOLHOR As String
        Dim MARCPENDTE As String
        Dim GERACRACHA As String
        Dim ATRBCRACHA As String
        Dim IMPCRACHA As String
        Dim GERARQAFDT As String
        Dim GERAACJEF As String
        Dim GERAHISHOR As String
        Dim CONVNAOREP As String
    End Structure

    ''' <summary>
    ''' A resource code with the user's privilege on it (A_Rec).
    ''' </summary>
    Public Structure TD_Recurso
        Dim CodRecurso As String
        Dim Privilegio As String
    End Structure

    ''' <summary>
    ''' A payroll sheet of the company, as read from the sheet grid.
    ''' </summary>
    Public Structure TFolha
        Dim CodEmpresa As String
        Dim TipoFolhaSecund As String
        Dim DtInicVigencia As String
        Dim DtFimVigencia As String
        Dim TipoFolha As Short
        Dim CaracFolha As Short
    End Structure

    ''' <summary>
    ''' Address found for a postal code (CEP).
    ''' </summary>
    Public Structure TD_LogrCep
        Dim TpLogr As String
        Dim NoLogr As String
        Dim Bairro As String
        Dim Cidade As String
        Dim UnidFed As String
        Dim CodMun As String
    End Structure

    ''' <summary>
    ''' Job title data: name, CBO code and the salary band it sits in.
    ''' </summary>
    Public Structure TD_InfoCargo
        Dim Nome As String
        Dim CodCBO As String
        Dim Vigencia As String
        Dim Grupo As String
        Dim tabela As String
        Dim Classe As String
        Dim Nivel As String
    End Structure

    Public Structure TD_TipoAfast
        Dim Denom As String
    End Structure

    ''' <summary>
    ''' Transport voucher query: the kind (-1 for none), the line and the dates searched.
    ''' </summary>
    Public Structure TD_ValeTransp
        Dim TpVale As Short
        Dim dtInicio As String
        Dim dtFim As String
        Dim LinCompl As String
        Dim DtPesq As String
    End Structure

    ''' <summary>
    ''' External registration number of a person in a company.
    ''' </summary>
    Public Structure TD_MatrExterna
        Dim CodEmp As String
        Dim FilChave As Short
        Dim Filial As Short
        Dim Agrup As String
        Dim Cand As Short
        Dim NroMatr As Integer
        Dim CodPessoa As Integer
        Dim Nome As String
        Dim UltSituacao As String
    End Structure

    ''' <summary>
    ''' One day of the acquisition period being adjusted.
    ''' </summary>
    Public Structure TD_AjustPA
        Dim NrGeral As Integer
        Dim Ano As Short
        Dim Mes As Short
        Dim Dia As Short
        Dim Data As String
        Dim status As Short
    End Structure

End Module
