''' <summary>
''' A theatre identified by code and shown by name: ToString returns the name for choice dialogs.
''' Compare and CompareTo both order instances by name with String.Compare, so sorting through
''' either interface gives the same alphabetical order.
''' </summary>
Public Class cls_cinema
    Implements IComparer
    Implements IComparable

    Public name As String
    Public code As String

    Public Overrides Function ToString() As String
        Return Me.name
    End Function

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim c1 As cls_cinema
        Dim c2 As cls_cinema

        c1 = CType(x, cls_cinema)
        c2 = CType(y, cls_cinema)

        Return String.Compare(c1.name, c2.name)
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim temp As cls_cinema = CType(obj, cls_cinema)
        Return String.Compare(Me.name, temp.name)
    End Function

End Class
