' Stand-in for the maker's Galnelia.Comum library, which can't be had: the database engines, under
' the names that the forms use.
Namespace Galnelia.Comum

    Public Enum TiposBancoDeDados
        SqlServer
        Oracle
        OracleNuget
        OracleODP
        Firebird
        SqlServerCE
        ADO_Net
        ' The same engine as SqlServerCE under the name that frmEXEC_SCRIPT reads.
        SQLServerCompact = SqlServerCE
    End Enum

End Namespace
