Namespace BrilaDor
''' <summary>
''' The pictures of the photo library, with the date each one files under, saved as
''' picture_lib.xml.
''' </summary>
<Serializable()> _
Public Class xsd_photo
    Inherits DataSet

    Public ReadOnly tbl_photo As tbl_photoDataTable

    Public Sub New()
        DataSetName = "xsd_photo"
        tbl_photo = New tbl_photoDataTable
        Tables.Add(tbl_photo)
    End Sub

    Public Class tbl_photoDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_photo")
            PrimaryKey = New DataColumn() {Columns.Add("pict_path", GetType(String))}
            Columns.Add("pict_date", GetType(Date))
        End Sub

        Public Function FindBypict_path(ByVal e_pict_path As String) As tbl_photoRow
            Return CType(Rows.Find(e_pict_path), tbl_photoRow)
        End Function

        Public Function Newtbl_photoRow() As tbl_photoRow
            Return CType(NewRow(), tbl_photoRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_photoRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tbl_photoRow)
        End Function
    End Class

    Public Class tbl_photoRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property pict_path() As String
            Get
                Return CStr(Me("pict_path"))
            End Get
            Set(ByVal value As String)
                Me("pict_path") = value
            End Set
        End Property

        Public Property pict_date() As Date
            Get
                Return CDate(Me("pict_date"))
            End Get
            Set(ByVal value As Date)
                Me("pict_date") = value
            End Set
        End Property
    End Class

End Class
End Namespace
