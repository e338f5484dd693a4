' Stand-in for GallaTor.Data and GallaTor.Data.SqlServer (outside framework, not available). SQL
' Server cannot run here: the worker runs each call on PostgreSQL through Npgsql. A stored
' procedure "schema.proc" with parameters @A, @B runs as SELECT * FROM schema.proc(A => @A, B => @B).
Imports Microsoft.Data.SqlClient
Imports Npgsql

Namespace GallaTor.Data

    Public Class DataProcessingEventArgs
        Inherits EventArgs
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public ReadOnly Property Message As String
    End Class

    Public Interface IDataProcessingBasicEvent
        Event DataProcessing As EventHandler(Of DataProcessingEventArgs)
    End Interface

    ''' <summary>
    ''' Outcome of a write: whether it ran, the first value the procedure returned, the rows it
    ''' touched, and the error when it failed.
    ''' </summary>
    Public Class QueryResult
        Public Property Success As Boolean
        Public Property ReturnValue As Object
        Public Property RowsAffected As Integer
        Public Property ErrorMessage As String
    End Class

    Public MustInherit Class DBWorker
        Implements IDataProcessingBasicEvent

        Public Event DataProcessing As EventHandler(Of DataProcessingEventArgs) Implements IDataProcessingBasicEvent.DataProcessing

        Protected Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property ConnectionString As String

        ''' <summary>
        ''' Tells the subscribers, and the call's own handler when it is not one of them.
        ''' </summary>
        Protected Sub OnDataProcessing(handler As EventHandler(Of DataProcessingEventArgs), message As String)
            Dim e As New DataProcessingEventArgs(message)
            Dim subscribers = DataProcessingEvent
            If subscribers IsNot Nothing Then subscribers(Me, e)
            If handler IsNot Nothing AndAlso (subscribers Is Nothing OrElse Not subscribers.GetInvocationList().Contains(handler)) Then handler(Me, e)
        End Sub

    End Class

End Namespace

Namespace GallaTor.Data.SqlServer

    Public MustInherit Class SqlServerWorker
        Inherits DBWorker

        Protected Sub New(connectionString As String)
            MyBase.New(connectionString)
        End Sub

        Private Function BuildCommand(connection As NpgsqlConnection, commandType As CommandType, commandText As String, parameters As SqlParameter()) As NpgsqlCommand
            Dim cmd = connection.CreateCommand()
            Dim names As New List(Of String)
            For Each p In If(parameters, Array.Empty(Of SqlParameter)())
                If p Is Nothing Then Continue For
                Dim name = p.ParameterName.TrimStart("@"c)
                names.Add(name & " => @" & name)
                ' As SqlClient does, an enum goes as its underlying integer.
                Dim value = If(TypeOf p.Value Is [Enum], Convert.ChangeType(p.Value, [Enum].GetUnderlyingType(p.Value.GetType())), p.Value)
                cmd.Parameters.Add(New NpgsqlParameter(name, If(value, DBNull.Value)))
            Next
            If commandType = CommandType.StoredProcedure Then
                cmd.CommandText = "SELECT * FROM " & commandText.Trim() & "(" & String.Join(", ", names) & ")"
            Else
                cmd.CommandText = commandText
            End If
            Return cmd
        End Function

        Private Function Open() As NpgsqlConnection
            Dim cnx As New NpgsqlConnection(ConnectionString)
            cnx.Open()
            Return cnx
        End Function

        ''' <summary>
        ''' The first row the call returns, or Nothing.
        ''' </summary>
        Public Function GetDataRow(commandType As CommandType, commandText As String, ParamArray parameters As SqlParameter()) As DataRow
            Dim dt = Fill(Nothing, commandType, commandText, parameters)
            Return If(dt.Rows.Count > 0, dt.Rows(0), Nothing)
        End Function

        ''' <summary>
        ''' The rows the call returns, or Nothing when the call fails.
        ''' </summary>
        Public Function GetDataTable(handler As EventHandler(Of DataProcessingEventArgs), commandType As CommandType, commandText As String, ParamArray parameters As SqlParameter()) As DataTable
            Try
                Return Fill(handler, commandType, commandText, parameters)
            Catch ex As NpgsqlException
                OnDataProcessing(handler, commandText & " : " & ex.Message)
                Return Nothing
            End Try
        End Function

        Private Function Fill(handler As EventHandler(Of DataProcessingEventArgs), commandType As CommandType, commandText As String, parameters As SqlParameter()) As DataTable
            OnDataProcessing(handler, commandText & " : lecture")
            Using cnx = Open(), cmd = BuildCommand(cnx, commandType, commandText, parameters), reader = cmd.ExecuteReader()
                Dim dt As New DataTable
                dt.Load(reader)
                OnDataProcessing(handler, commandText & " : " & dt.Rows.Count & " ligne(s)")
                Return dt
            End Using
        End Function

        ''' <summary>
        ''' The first column of the first row: Nothing when there is no row, DBNull for a null.
        ''' </summary>
        Public Function ExecuteScalar(commandType As CommandType, commandText As String, ParamArray parameters As SqlParameter()) As Object
            Using cnx = Open(), cmd = BuildCommand(cnx, commandType, commandText, parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery(commandType As CommandType, commandText As String, ParamArray parameters As SqlParameter()) As QueryResult
            Dim result As New QueryResult
            Try
                Using cnx = Open(), cmd = BuildCommand(cnx, commandType, commandText, parameters), reader = cmd.ExecuteReader()
                    If reader.Read() AndAlso reader.FieldCount > 0 Then result.ReturnValue = reader.GetValue(0)
                    reader.Close()
                    result.RowsAffected = reader.RecordsAffected
                    result.Success = True
                End Using
            Catch ex As NpgsqlException
                result.ErrorMessage = ex.Message
            End Try
            Return result
        End Function

    End Class

End Namespace
