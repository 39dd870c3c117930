' Adds two private value types to the form; both group fields for one table under a Long OID and
' table name.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Structure minfSQL

        Public cmdSQL As String
        Public lngOID As Long
        Public strTableName As String
        Public bolCreateOK As Boolean
        Public datCreate As Date

    End Structure

    Private Structure minfTablePart

        Public lngOID As Long
        Public strTableName As String
        Public strTablePart As String

    End Structure

End Class
