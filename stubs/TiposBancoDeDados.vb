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
    End Enum

End Namespace
