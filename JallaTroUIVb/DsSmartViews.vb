'Typed DataSet of the smart-views dialog: table SMART_VEWS (SMARTVIEW_NAME, FILE_PATH).
Public Class DsSmartViews
    Inherits DataSet

    ''' <summary>
    ''' Created along with the DataSet and registered in the constructor, so this property and
    ''' Tables("SMART_VEWS") are the same table.
    ''' </summary>
    Public ReadOnly Property SMART_VEWS As New SMART_VEWSDataTable

    Public Sub New()
        DataSetName = "DsSmartViews"
        Tables.Add(SMART_VEWS)
    End Sub

    ''' <summary>
    ''' Holds one row per layout file: the display name, and the full path that loading and deleting
    ''' act on.
    ''' </summary>
    Public Class SMART_VEWSDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("SMART_VEWS")
            Columns.Add("SMARTVIEW_NAME", GetType(String))
            Columns.Add("FILE_PATH", GetType(String))
        End Sub

        Protected Overrides Function GetRowType() As Type
            Return GetType(SMART_VEWSRow)
        End Function

        ''' <summary>
        ''' Makes NewRow return a SMART_VEWSRow, which the smart-views dialog casts its new rows to.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New SMART_VEWSRow(builder)
        End Function
    End Class

    Public Class SMART_VEWSRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Reading a DBNull field throws from CStr, so a row needs both fields set before these
        ''' getters are used.
        ''' </summary>
        Public Property SMARTVIEW_NAME As String
            Get
                Return CStr(Me("SMARTVIEW_NAME"))
            End Get
            Set(value As String)
                Me("SMARTVIEW_NAME") = value
            End Set
        End Property

        Public Property FILE_PATH As String
            Get
                Return CStr(Me("FILE_PATH"))
            End Get
            Set(value As String)
                Me("FILE_PATH") = value
            End Set
        End Property
    End Class
End Class
