' Stands in for the Access (ACE) expression functions that SQLite lacks: Val, IsNull, Format, Left, Str, CInt, CStr, Int and the Last aggregate.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Friend NotInheritable Class AccessFunctions
        Private Shared registered As Boolean

        Public Shared Sub Register()
            If registered Then Return
            For Each f In {GetType(AccVal), GetType(AccIsNull), GetType(AccFormat), GetType(AccLeft), GetType(AccStr), GetType(AccCInt), GetType(AccCStr), GetType(AccInt), GetType(AccLast)}
                SqliteFunction.RegisterFunction(f)
            Next
            registered = True
        End Sub

        ''' <summary>A stored 'yyyy-MM-dd HH:mm:ss' text as a Date, else Nothing.</summary>
        Friend Shared Function AsDate(v As Object) As Date?
            Dim d As Date
            If TypeOf v Is String AndAlso Date.TryParseExact(CStr(v), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Nothing
        End Function

        Friend Shared Function AsNumber(v As Object) As Double
            Return If(TypeOf v Is String, Double.Parse(CStr(v), CultureInfo.InvariantCulture), Convert.ToDouble(v))
        End Function
    End Class

    <SqliteFunction(Name:="acc_val", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccVal
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return If(TypeOf args(0) Is String, Conversion.Val(CStr(args(0))), Convert.ToDouble(args(0)))
        End Function
    End Class

    <SqliteFunction(Name:="acc_isnull", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccIsNull
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            ' Gives 1 for null, where Access's IsNull gives True, which is -1; the SQL rewriting
            ' turns True into 1 to match.
            Return If(IsDBNull(args(0)), 1L, 0L)
        End Function
    End Class

    <SqliteFunction(Name:="acc_format", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class AccFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Dim d = AccessFunctions.AsDate(args(0))
            If d.HasValue Then
                ' Only m (as month, when not after h or h:) and n (as minutes) are mapped, so
                ' 'dd/mm/yyyy hh:nn' becomes 'dd/MM/yyyy hh:mm'. Access named formats such as
                ' Short Date reach .NET unchanged.
                Dim mask = Text.RegularExpressions.Regex.Replace(CStr(args(1)), "(?<![hH]:?)m", "M").Replace("n", "m")
                Return d.Value.ToString(mask, CultureInfo.CurrentCulture)
            End If
            Dim n As Double
            If TypeOf args(0) Is String AndAlso Not Double.TryParse(CStr(args(0)), NumberStyles.Float, CultureInfo.InvariantCulture, n) Then Return args(0)
            Return AccessFunctions.AsNumber(args(0)).ToString(CStr(args(1)), CultureInfo.CurrentCulture)
        End Function
    End Class

    <SqliteFunction(Name:="acc_left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class AccLeft
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Strings.Left(Convert.ToString(args(0), CultureInfo.InvariantCulture), CInt(args(1)))
        End Function
    End Class

    <SqliteFunction(Name:="acc_str", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccStr
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Conversion.Str(AccessFunctions.AsNumber(args(0)))
        End Function
    End Class

    <SqliteFunction(Name:="acc_cint", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccCInt
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            ' CInt here is 32-bit, so 40000 passes, where Access's 16-bit CInt overflows above
            ' 32767.
            Return CLng(CInt(AccessFunctions.AsNumber(args(0))))
        End Function
    End Class

    <SqliteFunction(Name:="acc_cstr", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccCStr
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Dim d = AccessFunctions.AsDate(args(0))
            If d.HasValue Then Return CStr(d.Value)
            Return If(TypeOf args(0) Is String, args(0), CStr(AccessFunctions.AsNumber(args(0))))
        End Function
    End Class

    <SqliteFunction(Name:="acc_int", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class AccInt
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Math.Floor(AccessFunctions.AsNumber(args(0)))
        End Function
    End Class

    <SqliteFunction(Name:="acc_last", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Friend Class AccLast
        Inherits SqliteFunction
        Public Overrides Sub [Step](args() As Object, stepNumber As Integer, ByRef contextData As Object)
            contextData = args(0)
        End Sub
        Public Overrides Function Final(contextData As Object) As Object
            Return If(contextData, DBNull.Value)
        End Function
    End Class
End Namespace
