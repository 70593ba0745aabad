' Replacement of the Lordaren.Core.Data and Lordaren.Data libraries of the larger program (other
' assemblies). The stored procedures of SQL Server are PostgreSQL functions of the same name here:
' each call runs "SELECT * FROM name(param => value, ...)" through Npgsql. The connection string
' is the setting LORDAREN_ELEVAGE_DB, with a default on this machine.
Imports System.Runtime.Serialization
Imports Microsoft.Data.SqlClient
Imports Npgsql

Namespace Lordaren.Core.Data

    Public Class NewLordarenDataWorker

        <ThreadStatic()> Private Shared _Connected As List(Of EventHandler(Of GallaTor.Data.DataProcessingEventArgs))

        Friend Shared Sub Connect(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs))
            If handler Is Nothing Then Return
            If _Connected Is Nothing Then _Connected = New List(Of EventHandler(Of GallaTor.Data.DataProcessingEventArgs))
            _Connected.Add(handler)
        End Sub

        Friend Shared Sub Disconnect(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs))
            If _Connected IsNot Nothing Then _Connected.Remove(handler)
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property ConnectionString As String

        Public Function GetDataTable(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs), commandType As CommandType,
                                     commandText As String, ParamArray parameters() As SqlParameter) As DataTable
            ' The handler passed here and the connected ones each hear the read once.
            Dim handlers = If(_Connected, Enumerable.Empty(Of EventHandler(Of GallaTor.Data.DataProcessingEventArgs))).Append(handler).Where(Function(h) h IsNot Nothing).Distinct().ToList()
            Dim e As New GallaTor.Data.DataProcessingEventArgs("Lecture : " & commandText)
            For Each h In handlers
                h(Me, e)
            Next
            Dim table As New DataTable()
            Using conn As New NpgsqlConnection(ConnectionString), cmd = CreateCommand(conn, commandType, commandText, parameters)
                conn.Open()
                Using reader = cmd.ExecuteReader()
                    table.Load(reader)
                End Using
            End Using
            Return table
        End Function

        ''' <summary>The first row, or Nothing when none comes back.</summary>
        Public Function GetDataRow(commandType As CommandType, commandText As String, ParamArray parameters() As SqlParameter) As DataRow
            Dim table = GetDataTable(Nothing, commandType, commandText, parameters)
            Return If(table.Rows.Count = 0, Nothing, table.Rows(0))
        End Function

        ''' <summary>The first column of the first row, or Nothing for no row or NULL.</summary>
        Public Function ExecuteScalar(commandType As CommandType, commandText As String, ParamArray parameters() As SqlParameter) As Object
            Dim row = GetDataRow(commandType, commandText, parameters)
            If row Is Nothing OrElse row.IsNull(0) Then Return Nothing
            Return row(0)
        End Function

        Private Shared Function CreateCommand(conn As NpgsqlConnection, commandType As CommandType, commandText As String,
                                              parameters() As SqlParameter) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand() With {.Connection = conn}
            If commandType <> CommandType.StoredProcedure Then
                cmd.CommandText = commandText
            Else
                Dim args As New List(Of String)
                For Each p In parameters
                    Dim name = p.ParameterName.TrimStart("@"c).ToLowerInvariant()
                    args.Add(name & " => @" & name)
                Next
                cmd.CommandText = "SELECT * FROM " & commandText & "(" & String.Join(", ", args) & ")"
            End If
            For Each p In parameters
                cmd.Parameters.AddWithValue(p.ParameterName.TrimStart("@"c).ToLowerInvariant(), If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

    End Class

End Namespace

Namespace Lordaren.Data

    Public NotInheritable Class NewEdeDataWorker
        Private Sub New()
        End Sub

        Public Shared Function NewInstance() As Lordaren.Core.Data.NewLordarenDataWorker
            Return New Lordaren.Core.Data.NewLordarenDataWorker(
                If(Environment.GetEnvironmentVariable("LORDAREN_ELEVAGE_DB"),
                   "Host=localhost;Username=elevage;Password=elevage;Database=elevage"))
        End Function
    End Class

    Public NotInheritable Class CurrentUser
        Private Sub New()
        End Sub

        ''' <summary>The name of the user running the program.</summary>
        Public Shared ReadOnly Property Nom As String
            Get
                Return Environment.UserName
            End Get
        End Property
    End Class

    <Serializable()>
    Public MustInherit Class NewEdeUpdatableDataEntity
        Inherits GallaTor.Objets.Core.UpdatableDataEntity

        Protected Sub New()
        End Sub

        Protected Sub New(dRow As DataRow, rowPosition As Integer)
            MyBase.New(dRow, rowPosition)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

    <Serializable()>
    Public MustInherit Class NewBaseEdeUpdatableDataEntityCollection(Of T As NewEdeUpdatableDataEntity)
        Inherits GallaTor.Objets.Core.BaseUpdatableDataEntityCollection(Of T)

        Protected Sub New()
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

End Namespace
