Imports System.Configuration
Imports System.Data.SqlClient

Namespace MyDBTools

    Public Class DBBaseTool

        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class

    End Class

    Public Class DBSQLTool

        Private Shared strConnectionString As String

        ''' <summary>
        ''' The connection string named ActPayeeDB in the configuration, unless one is set here.
        ''' </summary>
        Public Shared Property ConnectionString As String
            Get
                If strConnectionString Is Nothing Then
                    strConnectionString = ConfigurationManager.ConnectionStrings("ActPayeeDB").ConnectionString
                End If
                Return strConnectionString
            End Get
            Set(ByVal value As String)
                strConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Without a transaction, opens a connection, begins a transaction on it, makes a command in it, sets
        ''' all three and returns True: the caller then commits and closes. With one, joins it and returns False.
        ''' </summary>
        Public Shared Function CheckConnection(ByRef parCmd As SqlCommand, ByRef parTrans As SqlTransaction,
                                               ByRef parCn As SqlConnection) As Boolean
            Dim isNew As Boolean = parTrans Is Nothing
            If isNew Then
                parCn = New SqlConnection(ConnectionString)
                parCn.Open()
                parTrans = parCn.BeginTransaction()
            Else
                parCn = parTrans.Connection
            End If
            parCmd = New SqlCommand("", parCn, parTrans)
            Return isNew
        End Function

        Public Shared Sub CloseCn(ByRef parCn As SqlConnection, ByRef parCmd As SqlCommand, ByRef parTrans As SqlTransaction)
            If parTrans IsNot Nothing Then parTrans.Dispose()
            If parCmd IsNot Nothing Then parCmd.Dispose()
            If parCn IsNot Nothing Then parCn.Close()
            parTrans = Nothing
            parCmd = Nothing
            parCn = Nothing
        End Sub

        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Dim par As New SqlParameter(parName, parType)
            par.Value = If(parValue Is Nothing, DBNull.Value, parValue)
            Return par
        End Function

        ''' <summary>
        ''' The rows of a query, typed as the database gives them; in the transaction given, or on a connection of its own.
        ''' </summary>
        Public Shared Function GetDBTable(ByVal parSql As String, Optional ByVal parParams As DBBaseTool.ParameterCollection = Nothing,
                                          Optional ByVal parTrans As SqlTransaction = Nothing) As DataTable
            Dim dt As New DataTable
            Using cmd As SqlCommand = NewCommand(parSql, parParams, parTrans)
                Try
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                Finally
                    If parTrans Is Nothing Then cmd.Connection.Close()
                End Try
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Runs a statement and gives the count of rows it changed.
        ''' </summary>
        Public Shared Function ExecSql(ByVal parSql As String, ByVal parParams As DBBaseTool.ParameterCollection,
                                       Optional ByVal parTrans As SqlTransaction = Nothing) As Integer
            Using cmd As SqlCommand = NewCommand(parSql, parParams, parTrans)
                Try
                    Return cmd.ExecuteNonQuery()
                Finally
                    If parTrans Is Nothing Then cmd.Connection.Close()
                End Try
            End Using
        End Function

        Private Shared Function NewCommand(ByVal parSql As String, ByVal parParams As DBBaseTool.ParameterCollection,
                                          ByVal parTrans As SqlTransaction) As SqlCommand
            Dim cmd As New SqlCommand(parSql)
            If parTrans Is Nothing Then
                cmd.Connection = New SqlConnection(ConnectionString)
                cmd.Connection.Open()
            Else
                cmd.Connection = parTrans.Connection
                cmd.Transaction = parTrans
            End If
            If parParams IsNot Nothing Then cmd.Parameters.AddRange(parParams.ToArray)
            Return cmd
        End Function

    End Class

End Namespace
