''' <summary>
''' Holds folder listings keyed by item type and path, so revisiting a folder can reuse them.
''' </summary>
Public Class cls_explorer_cache_manager
    Implements IDisposable

    Private h_cache As New Collections.Hashtable

    Public Const k_item_limit As Integer = 30

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#End Region

#Region " IDisposable Support "
    ' Ce code a été ajouté par Visual Basic pour permettre l'implémentation correcte du 
    ' modèle Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne pas changer ce code.  Placer le code de nettoyage dans la procédure Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Function contains_data(ByVal e_type As enum_explorer_item_type, ByVal e_path As String) As Boolean
        ' Key example: type folder and path "C:\Music\" give "folder_C:\Music\".
        Dim key As String = e_type.ToString + "_" + e_path
        Return h_cache.ContainsKey(key)
    End Function

    ''' <summary>
    ''' True when any of the file, folder or root listings is stored for this path.
    ''' </summary>
    Public Function contains_any_data_for_cache(ByVal e_path As String) As Boolean
        'On regarde si l'on a des infos pour les files'
        Dim key As String = enum_explorer_item_type.file.ToString + "_" + e_path
        If h_cache.ContainsKey(key) = True Then
            Return True
        End If
        'On regarde si l'on a des infos pour les folders'
        key = enum_explorer_item_type.folder.ToString + "_" + e_path
        If h_cache.ContainsKey(key) = True Then
            Return True
        End If
        'On regarde si l'on a des infos pour les roots'
        key = enum_explorer_item_type.root.ToString + "_" + e_path
        If h_cache.ContainsKey(key) = True Then
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' The first stored listing wins. A second add for the same key is ignored, so call remove
    ''' first to refresh. The collection object itself is stored, not a copy.
    ''' </summary>
    Public Sub add(ByVal e_type As enum_explorer_item_type, ByVal e_path As String, ByRef e_data As col_explorer_item)
        Dim key As String = e_type.ToString + "_" + e_path
        If Me.contains_data(e_type, e_path) = False Then
            h_cache.Add(key, e_data)
        End If
    End Sub

    Public Sub remove(ByVal e_type As enum_explorer_item_type, ByVal e_path As String)
        Dim key As String = e_type.ToString + "_" + e_path
        If Me.contains_data(e_type, e_path) = True Then
            h_cache.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the key is absent.
    ''' </summary>
    Public Function get_data(ByVal e_type As enum_explorer_item_type, ByVal e_path As String) As col_explorer_item
        Dim key As String = e_type.ToString + "_" + e_path
        If Me.contains_data(e_type, e_path) = True Then
            Return CType(h_cache(key), col_explorer_item)
        End If

        Return Nothing
    End Function

    Public Sub reset_cache()
        h_cache.Clear()
    End Sub

End Class
