Imports System.IO

Public Class cls_cd_drive

    ''' <summary>
    ''' Root of the first CD drive, such as "D:\". A computer with none has the CD stand-in
    ''' (stubs/cd): the folder cdrom beside the program, into which a disc is inserted.
    ''' </summary>
    Public Shared ReadOnly Property cd_drive_letter() As String
        Get
            For Each l_drive As DriveInfo In DriveInfo.GetDrives
                If l_drive.DriveType = DriveType.CDRom Then Return l_drive.Name
            Next
            Return Application.StartupPath & "\cdrom\"
        End Get
    End Property

End Class
