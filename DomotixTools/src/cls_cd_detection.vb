Imports System.IO

''' <summary>
''' Watches the CD drive every two seconds and raises cd_inserted or cd_removed when a disc comes
''' or goes.
''' </summary>
Public Class cls_cd_detection
    Implements IDisposable

    Private Shared obj_instance As cls_cd_detection
    Private tim As Threading.Timer
    Private is_inserted As Boolean

    Public Event cd_inserted()
    Public Event cd_removed()

    Public Shared ReadOnly Property instance() As cls_cd_detection
        Get
            If IsNothing(obj_instance) Then obj_instance = New cls_cd_detection
            Return obj_instance
        End Get
    End Property

    Private Sub New()
        is_inserted = is_cd_ready()
        tim = New Threading.Timer(AddressOf tim_Tick, Nothing, 2000, 2000)
    End Sub

    Private Shared Function is_cd_ready() As Boolean
        Dim l_letter As String = cls_cd_drive.cd_drive_letter
        If l_letter = ":\" Then Return False
        Try
            ' A disc is in when the drive's root lists something; the stand-in drive is a folder.
            Return Directory.Exists(l_letter) AndAlso Directory.GetFileSystemEntries(l_letter).Length > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub tim_Tick(ByVal state As Object)
        Dim l_ready As Boolean = is_cd_ready()
        If l_ready = is_inserted Then Exit Sub
        is_inserted = l_ready
        If l_ready Then
            RaiseEvent cd_inserted()
        Else
            RaiseEvent cd_removed()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tim.Dispose()
        obj_instance = Nothing
    End Sub

End Class
