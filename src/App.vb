''' <summary>The program itself, as VB6's App object named it.</summary>
Public NotInheritable Class App
    ''' <summary>The program's folder, without a closing separator.</summary>
    Public Shared ReadOnly Property Path As String
        Get
            Return My.Application.Info.DirectoryPath
        End Get
    End Property
End Class
