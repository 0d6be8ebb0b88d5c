' Stand-in for ODP.NET's Oracle.DataAccess.Types: the values the Oracle stand-in's reader hands to
' CDBOracle, holding what PostgreSQL gave.
Namespace Oracle.DataAccess.Types

    ''' <summary>
    ''' Empty in this stub, while ODP.NET's OracleString carries a Value and an IsNull flag.
    ''' </summary>
    Public Structure OracleString
    End Structure

    Public Structure OracleDate
    End Structure

    Public Structure OracleDecimal
        Public ReadOnly Value As Decimal
        Public Sub New(ByVal d As Decimal)
            Value = d
        End Sub
        Public Shared Narrowing Operator CType(ByVal o As OracleDecimal) As Double
            Return CDbl(o.Value)
        End Operator
    End Structure

    Public Class OracleBlob
        Public ReadOnly Property Value As Byte()
        Public Sub New(ByVal b As Byte())
            Value = b
        End Sub
    End Class

    Public Class OracleBFile
        Public ReadOnly Property Value As Byte()
        Public Sub New(ByVal b As Byte())
            Value = b
        End Sub
    End Class

    Public Class OracleClob
        Public ReadOnly Property Value As String
        Public Sub New(ByVal s As String)
            Value = s
        End Sub
    End Class
End Namespace
