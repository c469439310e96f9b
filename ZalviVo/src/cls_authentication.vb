''' <summary>
''' Reports authentication as always granted, after resetting the shared mode to zero.
''' </summary>
Public Class cls_authentication

  Public Shared auth_mode As Integer
  Public Shared Function is_authenticated() As Boolean

    auth_mode = 0

    Return True

  End Function
End Class
