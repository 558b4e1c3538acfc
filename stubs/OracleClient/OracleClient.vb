' Stand-in for System.Data.OracleClient: Oracle can't be had here, so these classes hand every
' call on to Npgsql and the PostgreSQL server. Only the members that the project calls are here.
Imports Npgsql

Public Class OracleConnection
    Friend mcnn As New NpgsqlConnection

    Public Property ConnectionString As String
        Get
            Return mcnn.ConnectionString
        End Get
        Set(value As String)
            mcnn.ConnectionString = value
        End Set
    End Property

    Public ReadOnly Property State As ConnectionState
        Get
            Return mcnn.State
        End Get
    End Property

    Public Sub Open()
        mcnn.Open()
    End Sub

    Public Sub Close()
        mcnn.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(mcnn.BeginTransaction())
    End Function
End Class

Public Class OracleTransaction
    Private mtrn As NpgsqlTransaction

    Friend Sub New(ByVal trn As NpgsqlTransaction)
        mtrn = trn
    End Sub

    Public Sub Commit()
        mtrn.Commit()
    End Sub

    Public Sub Rollback()
        mtrn.Rollback()
    End Sub
End Class

''' <summary>
''' Npgsql takes Oracle's :name parameters as they are. A command on a connection with an open
''' transaction runs inside it, so Transaction needs no handing on.
''' </summary>
Public Class OracleCommand
    Friend mcmd As NpgsqlCommand
    Public Transaction As OracleTransaction

    Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
        mcmd = New NpgsqlCommand(strSQL, cnn.mcnn)
    End Sub

    Public ReadOnly Property Parameters As NpgsqlParameterCollection
        Get
            Return mcmd.Parameters
        End Get
    End Property

    Public Function ExecuteNonQuery() As Integer
        Return mcmd.ExecuteNonQuery()
    End Function
End Class

Public Class OracleDataAdapter
    Private mcmd As OracleCommand

    Public Sub New(ByVal cmd As OracleCommand)
        mcmd = cmd
    End Sub

    Public Function Fill(ByVal dtb As DataTable) As Integer
        Using dap As New NpgsqlDataAdapter(mcmd.mcmd)
            Return dap.Fill(dtb)
        End Using
    End Function
End Class
