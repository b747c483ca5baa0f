' Stand-in for ADO's Command, Parameters and Parameter (ADODB is COM and can't be had here). A
' Command runs its CommandText with ? parameters on its connection. SQLite has no stored
' procedures, so a stored procedure fails as on a database that has none.
Imports System.Runtime.InteropServices

Public Enum CommandTypeEnum
    adCmdStoredProc = 4
End Enum

Public Enum ParameterDirectionEnum
    adParamInput = 1
End Enum

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""
    Public Property CommandType As CommandTypeEnum
    Public Property CommandTimeout As Integer
    Public ReadOnly Property Parameters As Parameters

    Public Sub New()
        Parameters = New Parameters(Me)
    End Sub

    Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = 0, Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
        Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
    End Function

    Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional ByVal Options As Integer = -1) As Recordset
        CheckNotStoredProc()
        Return ActiveConnection.Run(CommandText, Me.Parameters.Select(Function(p) p.Value), RecordsAffected)
    End Function

    Friend Sub CheckNotStoredProc()
        If CommandType = CommandTypeEnum.adCmdStoredProc Then
            Throw New COMException("Could not find stored procedure '" & CommandText & "': the database has no stored procedures.")
        End If
    End Sub
End Class

Public Class Parameters
    Inherits System.Collections.ObjectModel.Collection(Of Parameter)
    Private ReadOnly mCommand As Command

    Friend Sub New(ByVal cmd As Command)
        mCommand = cmd
    End Sub

    Public Sub Append(ByVal pParameter As Parameter)
        Add(pParameter)
    End Sub

    ''' <summary>Asks the database for a stored procedure's parameters; a text command has none to ask for.</summary>
    Public Sub Refresh()
        mCommand.CheckNotStoredProc()
    End Sub
End Class

Public Class Parameter
    Public Property Name As String
    Public Property Type As DataTypeEnum
    Public Property Direction As ParameterDirectionEnum
    Public Property Size As Integer
    Public Property Value As Object
End Class
