''' <summary>
''' Catalogue of the methods of the loaded modules, written as domotix_methods.xml.
''' </summary>
<Serializable()> _
Public Class ds_domotix_functions
    Inherits DataSet

    Public ReadOnly tbl_domotix_method As tbl_domotix_methodDataTable

    Public Sub New()
        DataSetName = "ds_domotix_functions"
        tbl_domotix_method = New tbl_domotix_methodDataTable
        Tables.Add(tbl_domotix_method)
    End Sub

    Public Class tbl_domotix_methodDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_domotix_method")
            For Each l_column As String In New String() {"f_module_name", "f_method_name", "f_method_description", "f_param_description", "f_param2_description"}
                Columns.Add(l_column, GetType(String))
            Next
        End Sub

        Public Function Newtbl_domotix_methodRow() As tbl_domotix_methodRow
            Return CType(NewRow(), tbl_domotix_methodRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_domotix_methodRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tbl_domotix_methodRow)
        End Function
    End Class

    Public Class tbl_domotix_methodRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public WriteOnly Property f_module_name() As String
            Set(ByVal value As String)
                Me("f_module_name") = value
            End Set
        End Property

        Public WriteOnly Property f_method_name() As String
            Set(ByVal value As String)
                Me("f_method_name") = value
            End Set
        End Property

        Public WriteOnly Property f_method_description() As String
            Set(ByVal value As String)
                Me("f_method_description") = value
            End Set
        End Property

        Public WriteOnly Property f_param_description() As String
            Set(ByVal value As String)
                Me("f_param_description") = value
            End Set
        End Property

        Public WriteOnly Property f_param2_description() As String
            Set(ByVal value As String)
                Me("f_param2_description") = value
            End Set
        End Property
    End Class

End Class

''' <summary>
''' Catalogue of the events of the loaded modules, written as domotix_events.xml.
''' </summary>
<Serializable()> _
Public Class ds_domotix_event
    Inherits DataSet

    Public ReadOnly tbl_domotix_event As tbl_domotix_eventDataTable

    Public Sub New()
        DataSetName = "ds_domotix_event"
        tbl_domotix_event = New tbl_domotix_eventDataTable
        Tables.Add(tbl_domotix_event)
    End Sub

    Public Class tbl_domotix_eventDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_domotix_event")
            For Each l_column As String In New String() {"ev_module_name", "ev_code", "ev_name"}
                Columns.Add(l_column, GetType(String))
            Next
        End Sub

        Public Function Newtbl_domotix_eventRow() As tbl_domotix_eventRow
            Return CType(NewRow(), tbl_domotix_eventRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New tbl_domotix_eventRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(tbl_domotix_eventRow)
        End Function
    End Class

    Public Class tbl_domotix_eventRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public WriteOnly Property ev_module_name() As String
            Set(ByVal value As String)
                Me("ev_module_name") = value
            End Set
        End Property

        Public WriteOnly Property ev_code() As String
            Set(ByVal value As String)
                Me("ev_code") = value
            End Set
        End Property

        Public WriteOnly Property ev_name() As String
            Set(ByVal value As String)
                Me("ev_name") = value
            End Set
        End Property
    End Class

End Class
