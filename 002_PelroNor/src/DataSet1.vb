''' <summary>
''' Typed DataSet for the export: markers with a numeric NR and markers with a text NR, each with
''' X, Y and Z. Column 0 is an auto-increment ID, so NR, X, Y and Z are items 1 to 4.
''' </summary>
Public Class DataSet1
    Inherits DataSet

    ''' <summary>
    ''' Base class for both tables, so they share one schema and differ only in the .NET type of the
    ''' NR column.
    ''' </summary>
    Public MustInherit Class CP_DataTable
        Inherits DataTable

        ''' <summary>
        ''' With the default seed 0 and step 1, the first row created gets ID 0, the second ID 1,
        ''' and so on.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal nrType As Type)
            MyBase.New(name)
            Columns.Add("ID", GetType(Integer)).AutoIncrement = True
            Columns.Add("NR", nrType)
            Columns.Add("X", GetType(Double))
            Columns.Add("Y", GetType(Double))
            Columns.Add("Z", GetType(Double))
        End Sub
    End Class

    Public Class CP_NumericDataTable
        Inherits CP_DataTable

        Public Sub New()
            MyBase.New("CP_Numeric", GetType(Integer))
        End Sub

        ''' <summary>
        ''' NewRow goes through NewRowFromBuilder below, so the cast succeeds. The row stays
        ''' detached, with NR, X, Y and Z DBNull, until AddCP_NumericRow adds it.
        ''' </summary>
        Public Function NewCP_NumericRow() As CP_NumericRow
            Return CType(NewRow(), CP_NumericRow)
        End Function

        Public Sub AddCP_NumericRow(ByVal row As CP_NumericRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Without this override, NewRow would build a plain DataRow and the CType in
        ''' NewCP_NumericRow would throw InvalidCastException.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New CP_NumericRow(builder)
        End Function
    End Class

    Public Class CP_StringDataTable
        Inherits CP_DataTable

        Public Sub New()
            MyBase.New("CP_String", GetType(String))
        End Sub

        Public Function NewCP_StringRow() As CP_StringRow
            Return CType(NewRow(), CP_StringRow)
        End Function

        Public Sub AddCP_StringRow(ByVal row As CP_StringRow)
            Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New CP_StringRow(builder)
        End Function
    End Class

    ''' <summary>
    ''' Holds the accessors common to both row types; they reach columns by name, so they work
    ''' whatever type NR has.
    ''' </summary>
    Public MustInherit Class CP_Row
        Inherits DataRow

        Protected Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property X() As Double
            Get
                ' CDbl throws InvalidCastException while the column is still DBNull, so X must be
                ' set before it is read.
                Return CDbl(Me("X"))
            End Get
            Set(ByVal value As Double)
                Me("X") = value
            End Set
        End Property

        Public Property Y() As Double
            Get
                Return CDbl(Me("Y"))
            End Get
            Set(ByVal value As Double)
                Me("Y") = value
            End Set
        End Property

        Public Property Z() As Double
            Get
                Return CDbl(Me("Z"))
            End Get
            Set(ByVal value As Double)
                Me("Z") = value
            End Set
        End Property
    End Class

    Public Class CP_NumericRow
        Inherits CP_Row

        ''' <summary>
        ''' Friend, so rows come only from the table's builder, not from code outside the assembly.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property NR() As Integer
            Get
                ' Reading NR before it is set throws, since CInt cannot convert DBNull.
                Return CInt(Me("NR"))
            End Get
            Set(ByVal value As Integer)
                Me("NR") = value
            End Set
        End Property
    End Class

    Public Class CP_StringRow
        Inherits CP_Row

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property NR() As String
            Get
                ' CStr also throws on DBNull, so an unset text NR does not read as an empty
                ' string.
                Return CStr(Me("NR"))
            End Get
            Set(ByVal value As String)
                Me("NR") = value
            End Set
        End Property
    End Class
End Class
