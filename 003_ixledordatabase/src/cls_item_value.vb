''' <summary>
''' One condition of a filter list (item, operator, value), one column of an order list, or one
''' named parameter of an SQL text. With [Function] the item is an SQL expression used as written.
''' </summary>
Public Class cls_item_value
    Public Enum Operator_Type
        Equals = 0
        Different
        NotEqual
        not_equal
        unequal
        Ungleich
        GreaterEqual
        GreatherEquals
        GreaterOrEqualTo
        greaterthanorequalto
        Bigger_or_equal
        bigger_equal
        groeser_gleich
        math_G_E
        LesserEqual
        LesserEquals
        Less_or_equal
        smaller_equal
        smallerequal
        SmallerOrEqualTo
        kleiner_gleich
        smallerthan
    End Enum

    Public Property item As String
    Public Property value As Object
    Public Property [Operator] As Operator_Type
    Public Property [Function] As Boolean

    ''' <summary>
    ''' The SQL operator of the item's Operator_Type.
    ''' </summary>
    Public Function puf_sql_operator() As String
        Select Case [Operator]
            Case Operator_Type.Different, Operator_Type.NotEqual, Operator_Type.not_equal, Operator_Type.unequal, Operator_Type.Ungleich
                Return "<>"
            Case Operator_Type.GreaterEqual, Operator_Type.GreatherEquals, Operator_Type.GreaterOrEqualTo, Operator_Type.greaterthanorequalto,
                 Operator_Type.Bigger_or_equal, Operator_Type.bigger_equal, Operator_Type.groeser_gleich, Operator_Type.math_G_E
                Return ">="
            Case Operator_Type.LesserEqual, Operator_Type.LesserEquals, Operator_Type.Less_or_equal, Operator_Type.smaller_equal,
                 Operator_Type.smallerequal, Operator_Type.SmallerOrEqualTo, Operator_Type.kleiner_gleich
                Return "<="
            Case Operator_Type.smallerthan
                Return "<"
            Case Else
                Return "="
        End Select
    End Function
End Class
