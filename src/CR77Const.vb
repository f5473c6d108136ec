''' <summary>
''' Constants and enumerations shared by the modules and classes. The database classes follow the
''' values that CR77Lib.CR_f77AbreConexao decodes from HSIS.BDClasse: 0 MS Access, 1 Oracle,
''' 2 SQL Server, 3 PostgreSQL and 4 SAP HANA.
''' </summary>
Module CR77Const

    ''' <summary>
    ''' Database classes and connection methods of a connection registration (TipoBD and Metodo).
    ''' </summary>
    Public Class HConst
        Public Const ConstBaseMSAccess As Short = 0
        Public Const ConstBaseOracle As Short = 1
        Public Const ConstBaseMSSQLSrv As Short = 2
        Public Const ConstBasePostgreSQL As Short = 3
        Public Const ConstBaseSAPHana As Short = 4
        ''' <summary>
        ''' Metodo of a registration that reaches the database through an ODBC data source; any
        ''' other method goes through the engine's OLE DB provider.
        ''' </summary>
        Public Const ConstMetodoODBC As Short = 1
    End Class

    ''' <summary>
    ''' Database class as the o77Cad* managers hold it; BancoNDefinido marks a manager whose class
    ''' was not set yet.
    ''' </summary>
    Public Enum EBancoSQL As Short
        BancoNDefinido = -1
        Access = 0
        Oracle = 1
        SQLServer = 2
        PostgreSQL = 3
        MySQL = 5
    End Enum

    Public Enum CR_BDClasse As Short
        Oracle = 1
        SqlServer = 2
        PostgreSQL = 3
        Sql2005 = 6
        Sql2012 = 7
    End Enum

    Public Enum ConsTipoBanco77 As Short
        conBCAccess = 0
        conBCOracle = 1
        conBCSQLServer = 2
        conBCMySQL = 5
        conBCSybase = 8
    End Enum

    ''' <summary>
    ''' Arguments of CRGerenciadorDeErros.CR_ExibeErros: the error icon (third), and the flag of
    ''' the fifth, 1 for a number of the message catalogue and 0 for an error with its description.
    ''' </summary>
    Public Const mdErro As Short = 16
    Public Const ctSim As Short = 1
    Public Const ctNao As Short = 0

    ''' <summary>
    ''' Mode of CRGerenciadorDeErros.CR_TrataErros that shows the error with its description.
    ''' </summary>
    Public Enum CR_Errors As Short
        RetornoDesc = 0
    End Enum

    ''' <summary>
    ''' Button chosen in the message of CR_TrataErros.
    ''' </summary>
    Public Enum CR_RetDesc As Short
        Repetir = 4
        Ignorar = 5
    End Enum

    ''' <summary>
    ''' Sign of the hour balance of an ACJEF day (CPA_ACJEF_TR3.SinalCompensacao).
    ''' </summary>
    Public Enum crEnumPtoCompensacao As Short
        crHorasAMaior = 1
    End Enum

End Module
