'Typed DataSet of a control's formulas file: table Formulas, one row per calculated field.
Public Class DsFormulas
    Inherits DataSet

    ''' <summary>
    ''' The table is created along with the DataSet and added to Tables in the constructor, so
    ''' Formulas and Tables("Formulas") are the same object that ReadXml and WriteXml fill and
    ''' write.
    ''' </summary>
    Public ReadOnly Property Formulas As New FormulasDataTable

    Public Sub New()
        ' DataSetName becomes the root element name of the XML that WriteXml produces.
        DataSetName = "DsFormulas"
        Tables.Add(Formulas)
    End Sub

    ''' <summary>
    ''' One row per calculated field. The two overrides at the end make every row this table creates
    ''' a FormulasRow.
    ''' </summary>
    Public Class FormulasDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Formulas")
            Columns.Add("FormulaName", GetType(String))
            Columns.Add("FormulaExpression", GetType(String))
            Columns.Add("Description", GetType(String))
            ' Rows added without these values get "Decimal", 2 decimal places and position 0.
            Columns.Add("DataType", GetType(String)).DefaultValue = "Decimal"
            Columns.Add("DecimalPlaces", GetType(Integer)).DefaultValue = 2
            Columns.Add("PositionInGrid", GetType(Integer)).DefaultValue = 0
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The cast always succeeds because NewRowFromBuilder only creates FormulasRow objects. An
        ''' index outside 0 to Count - 1 throws.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As FormulasRow
            Get
                Return CType(Rows(index), FormulasRow)
            End Get
        End Property

        Protected Overrides Function GetRowType() As Type
            Return GetType(FormulasRow)
        End Function

        ''' <summary>
        ''' Makes NewRow and Rows.Add produce FormulasRow. The formula builder's For Each over
        ''' Select() relies on this cast.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New FormulasRow(builder)
        End Function
    End Class

    Public Class FormulasRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' The getters need a non-null field, since CStr and CInt throw on DBNull. Description has
        ''' no default, so it must be given a value before it is read through its property.
        ''' </summary>
        Public Property FormulaName As String
            Get
                Return CStr(Me("FormulaName"))
            End Get
            Set(value As String)
                Me("FormulaName") = value
            End Set
        End Property

        Public Property FormulaExpression As String
            Get
                Return CStr(Me("FormulaExpression"))
            End Get
            Set(value As String)
                Me("FormulaExpression") = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return CStr(Me("Description"))
            End Get
            Set(value As String)
                Me("Description") = value
            End Set
        End Property

        Public Property DataType As String
            Get
                Return CStr(Me("DataType"))
            End Get
            Set(value As String)
                Me("DataType") = value
            End Set
        End Property

        ''' <summary>
        ''' The default of 2 means rows added without a value still read back as an Integer here.
        ''' </summary>
        Public Property DecimalPlaces As Integer
            Get
                Return CInt(Me("DecimalPlaces"))
            End Get
            Set(value As Integer)
                Me("DecimalPlaces") = value
            End Set
        End Property

        Public Property PositionInGrid As Integer
            Get
                Return CInt(Me("PositionInGrid"))
            End Get
            Set(value As Integer)
                Me("PositionInGrid") = value
            End Set
        End Property
    End Class
End Class
