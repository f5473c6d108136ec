' Replacement for the framework's registry writer (CRRegMgr80): writes a value under
' <hive>\<CR_PermanentKey>\<CR_SubKey>\<section> through Microsoft.Win32.Registry (which Mono
' keeps in files).

Imports System
Imports Microsoft.Win32

Namespace CRRegMgr80

    ''' <summary>
    ''' The registry hive. 1 is HKEY_CURRENT_USER: the program writes the last company selected
    ''' with hive 1 and reads its last selection back from HKEY_CURRENT_USER
    ''' (MDICustom.cbEmpresa_Click, CR77LibView.CR_f76CarregaEmpresasUsuario); 1 is also the low
    ''' part of the Windows handle of that hive (&amp;H80000001).
    ''' </summary>
    Public Enum crEnumTipoHKEY
        crHKEY_CURRENT_USER = 1
    End Enum

    ''' <summary>The program's global oRegistry.</summary>
    Public Class CRRegistry

        ' CR_GravaValor results.
        Private Const Gravado As Short = 0
        Private Const Falhou As Short = 1

        Private mHKEY As crEnumTipoHKEY = crEnumTipoHKEY.crHKEY_CURRENT_USER
        Private mPermanentKey As String = ""
        Private mSubKey As String = ""

        Public Sub New()
        End Sub

        ''' <summary>The hive written to.</summary>
        Public Property CR_HKEY() As crEnumTipoHKEY
            Get
                Return mHKEY
            End Get
            Set(ByVal value As crEnumTipoHKEY)
                mHKEY = value
            End Set
        End Property

        ''' <summary>The first part of the key path ("SOFTWARE").</summary>
        Public Property CR_PermanentKey() As String
            Get
                Return mPermanentKey
            End Get
            Set(ByVal value As String)
                mPermanentKey = If(value, "")
            End Set
        End Property

        ''' <summary>The rest of the key path, below CR_PermanentKey.</summary>
        Public Property CR_SubKey() As String
            Get
                Return mSubKey
            End Get
            Set(ByVal value As String)
                mSubKey = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' Writes the text value pValor named pChave in the key &lt;CR_PermanentKey&gt;\&lt;CR_SubKey&gt;\pSecao
        ''' of the hive (created when missing). 0 when written; 1 when it could not be written
        ''' (a hive other than 1, or the registry refused).
        ''' </summary>
        Public Function CR_GravaValor(ByVal pSecao As String, ByVal pChave As String, ByVal pValor As Object) As Short
            If mHKEY <> crEnumTipoHKEY.crHKEY_CURRENT_USER Then Return Falhou
            Dim partes As New System.Collections.Generic.List(Of String)
            For Each parte As String In New String() {mPermanentKey, mSubKey, pSecao}
                For Each nome As String In If(parte, "").Split(New Char() {"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
                    partes.Add(nome)
                Next
            Next
            Try
                Using chave As RegistryKey = Registry.CurrentUser.CreateSubKey(String.Join("\", partes.ToArray()))
                    chave.SetValue(If(pChave, ""), If(pValor Is Nothing, "", CStr(pValor)))
                End Using
                Return Gravado
            Catch ex As Exception When TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.SecurityException OrElse
                                       TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException
                Return Falhou
            End Try
        End Function

    End Class

End Namespace
