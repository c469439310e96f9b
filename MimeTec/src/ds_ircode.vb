''' <summary>
''' Learned infrared codes (tbl_ircode) and the receiver settings (tbl_parameter) of the USB-UIRT,
''' saved as pref\usbuirt.xml.
''' </summary>
<Serializable()> _
Public Class ds_ircode
    Inherits DataSet

    Public ReadOnly tbl_ircode As tbl_ircodeDataTable

    Public Sub New()
        DataSetName = "ds_ircode"
        tbl_ircode = New tbl_ircodeDataTable
        Tables.Add(tbl_ircode)
        Tables.Add("tbl_parameter").Columns.Add("par_repeat", GetType(Integer))
    End Sub

    Public Class tbl_ircodeDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_ircode")
            Columns.Add("ir_action", GetType(String))
            Columns.Add("ir_code_to_receive", GetType(String))
            Columns.Add("ir_code_to_send", GetType(String))
        End Sub

        Public Function Newtbl_ircodeRow() As tbl_ircodeRow
            Return CType(NewRow(), tbl_ircodeRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_ircodeRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tbl_ircodeRow)
        End Function
    End Class

    Public Class tbl_ircodeRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ir_action() As String
            Get
                Return CStr(Me("ir_action"))
            End Get
            Set(ByVal value As String)
                Me("ir_action") = value
            End Set
        End Property

        Public Property ir_code_to_receive() As String
            Get
                Return CStr(Me("ir_code_to_receive"))
            End Get
            Set(ByVal value As String)
                Me("ir_code_to_receive") = value
            End Set
        End Property

        Public Property ir_code_to_send() As String
            Get
                Return CStr(Me("ir_code_to_send"))
            End Get
            Set(ByVal value As String)
                Me("ir_code_to_send") = value
            End Set
        End Property
    End Class

End Class
