' Stand-in for the POSMySQL library, which cannot be had: only what DocumentDataModule calls.
Imports MySql.Data.MySqlClient

Namespace POSControl
    Public Class CDBUtil
        Public Function List(ByVal CmdTxt As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(CmdTxt, objCnn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function
    End Class
End Namespace

Namespace GlobalFunctions
    Public Class MyDateTime
    End Class

    Public Class FormatText
    End Class
End Namespace
