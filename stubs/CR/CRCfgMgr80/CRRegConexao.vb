' Replacement for the framework's connection registration (CRCfgMgr80): one registered data source
' and how to reach it, from a "[Registro n]" section of the settings file.

Imports System.Collections.Generic

Namespace CRCfgMgr80

    ''' <summary>
    ''' One registered connection. TipoBD is the database class (0 Access, 1 Oracle, 2 SQL Server,
    ''' 3 PostgreSQL, 4 SAP HANA); Metodo 1 reaches it through an ODBC data source named
    ''' FonteDados. A new one is empty; the program fills its own copies.
    ''' </summary>
    Public Class CRRegConexao

        Public Sub New()
        End Sub

        Friend Sub New(ByVal nomeSecao As String, ByVal secao As Dictionary(Of String, String))
            FonteDados = ArquivoConfiguracao.LeTexto(secao, "FonteDados")
            TipoBD = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "TipoBD"))
            Metodo = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "Metodo"))
            Servidor = ArquivoConfiguracao.LeTexto(secao, "Servidor")
            PathBD = ArquivoConfiguracao.LeTexto(secao, "PathBD")
            UserID = ArquivoConfiguracao.LeTexto(secao, "UserID")
            UserPWD = ArquivoConfiguracao.LeTexto(secao, "UserPWD")
            Trusted = ArquivoConfiguracao.LeLogico(secao, nomeSecao, "Trusted")
            ProtIntSec = ArquivoConfiguracao.LeTexto(secao, "ProtIntSec")
            PersistSecInfo = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "PersistSecInfo"))
            OleDBNET = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "OleDBNET"))
            UseSPAppRole = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "UseSPAppRole"))
            DSNDefault = CShort(ArquivoConfiguracao.LeInteiro(secao, nomeSecao, "DSNDefault"))
        End Sub

        ''' <summary>The data source name (ODBC) or catalogue.</summary>
        Public Property FonteDados() As String = ""
        ''' <summary>The database class.</summary>
        Public Property TipoBD() As Short
        ''' <summary>The connection method (1: ODBC data source).</summary>
        Public Property Metodo() As Short
        Public Property Servidor() As String = ""
        ''' <summary>The database file of an Access registration.</summary>
        Public Property PathBD() As String = ""
        Public Property UserID() As String = ""
        Public Property UserPWD() As String = ""
        ''' <summary>Integrated (Windows) security.</summary>
        Public Property Trusted() As Boolean
        ''' <summary>The value of "Integrated Security=" for a trusted SQL Server connection.</summary>
        Public Property ProtIntSec() As String = ""
        ''' <summary>Not 0: "Persist Security Info=True".</summary>
        Public Property PersistSecInfo() As Short
        ''' <summary>1: ";OLEDB.NET=True" in an OLE DB connection string.</summary>
        Public Property OleDBNET() As Short
        ''' <summary>1: a SQL Server application role is activated with UserID and UserPWD.</summary>
        Public Property UseSPAppRole() As Short
        ''' <summary>1: the default registration.</summary>
        Public Property DSNDefault() As Short

    End Class

End Namespace
