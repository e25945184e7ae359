' Part of the ADODB stand-in: the Jet SQL functions that the program's SQL calls and that
' SQLite lacks, registered on each connection the stand-in opens.
Imports Mono.Data.Sqlite

Namespace ADODB

    Friend Module JetValue
        Function AsDate(ByVal v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If TypeOf v Is DateTime Then Return v
            Dim d As DateTime
            Dim s As String = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
            Dim iso As String = JetSql.IsoDate(s)
            If iso IsNot Nothing Then s = iso
            If DateTime.TryParse(s, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
            Return Nothing
        End Function
        Function IsNull(ByVal v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function
        Function Text(ByVal v As Object) As String
            If IsNull(v) Then Return Nothing
            If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss")
            Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
        End Function
        Function Truth(ByVal v As Object) As Boolean
            If IsNull(v) Then Return False
            If TypeOf v Is String Then
                Dim d As Double
                If Double.TryParse(CStr(v), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d <> 0
                Return CStr(v).Length > 0
            End If
            Return Convert.ToDouble(v) <> 0
        End Function
        ''' <summary>Jet's Val: the number at the start of a text, else 0.</summary>
        Function Val(ByVal v As Object) As Double
            ' Null gives 0 here, so Val, CDbl and CLng of Null all return 0, where Jet's CDbl and
            ' CLng raise an invalid use of Null error.
            If IsNull(v) Then Return 0
            If TypeOf v Is Double OrElse TypeOf v Is Long OrElse TypeOf v Is Integer Then Return Convert.ToDouble(v)
            Return Microsoft.VisualBasic.Conversion.Val(Text(v))
        End Function
    End Module

    <SqliteFunction(Name:="IIF", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class JetIif : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return If(JetValue.Truth(args(0)), args(1), args(2))
        End Function
    End Class

    ' IsNull(x), and the form IsNull(x, y) (x, or y where x is Null) that some statements use.
    <SqliteFunction(Name:="IsNull", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class JetIsNull : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args.Length > 1 Then Return If(JetValue.IsNull(args(0)), args(1), args(0))
            Return If(JetValue.IsNull(args(0)), -1, 0)
        End Function
    End Class

    ' Jet's First aggregate: the group's first value.
    <SqliteFunction(Name:="First", Arguments:=1, FuncType:=FunctionType.Aggregate)>
    Public Class JetFirst : Inherits SqliteFunction
        Public Overrides Sub [Step](ByVal args() As Object, ByVal stepNumber As Integer, ByRef contextData As Object)
            If stepNumber = 1 Then contextData = args(0)
        End Sub
        Public Overrides Function Final(ByVal contextData As Object) As Object
            Return contextData
        End Function
    End Class

    <SqliteFunction(Name:="Nz", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class JetNz : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If Not JetValue.IsNull(args(0)) Then Return args(0)
            Return If(args.Length > 1, args(1), CObj(0))
        End Function
    End Class

    <SqliteFunction(Name:="Val", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetVal : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return JetValue.Val(args(0))
        End Function
    End Class

    <SqliteFunction(Name:="CDbl", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetCDbl : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Because this goes through Val, text such as 12abc gives 12 and text with no number
            ' gives 0, where Jet's CDbl raises a type mismatch for both.
            Return JetValue.Val(args(0))
        End Function
    End Class

    <SqliteFunction(Name:="CLng", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetCLng : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return CLng(Math.Round(JetValue.Val(args(0)), MidpointRounding.ToEven))
        End Function
    End Class

    <SqliteFunction(Name:="Int", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetInt : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            Return Math.Floor(JetValue.Val(args(0)))
        End Function
    End Class

    <SqliteFunction(Name:="CStr", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetCStr : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Null gives Null here, where Jet's CStr raises an error, and a date comes out as
            ' yyyy-MM-dd HH:mm:ss text rather than in the system's date format.
            Return JetValue.Text(args(0))
        End Function
    End Class

    <SqliteFunction(Name:="Len", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetLen : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            Return JetValue.Text(args(0)).Length
        End Function
    End Class

    <SqliteFunction(Name:="UCase", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetUCase : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            Return JetValue.Text(args(0)).ToUpperInvariant()
        End Function
    End Class

    <SqliteFunction(Name:="LCase", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetLCase : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            Return JetValue.Text(args(0)).ToLowerInvariant()
        End Function
    End Class

    <SqliteFunction(Name:="Left", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetLeft : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            Return Microsoft.VisualBasic.Strings.Left(JetValue.Text(args(0)), CInt(JetValue.Val(args(1))))
        End Function
    End Class

    <SqliteFunction(Name:="Right", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetRight : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            Return Microsoft.VisualBasic.Strings.Right(JetValue.Text(args(0)), CInt(JetValue.Val(args(1))))
        End Function
    End Class

    <SqliteFunction(Name:="Mid", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class JetMid : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If JetValue.IsNull(args(0)) Then Return Nothing
            If args.Length > 2 Then Return Microsoft.VisualBasic.Strings.Mid(JetValue.Text(args(0)), CInt(JetValue.Val(args(1))), CInt(JetValue.Val(args(2))))
            Return Microsoft.VisualBasic.Strings.Mid(JetValue.Text(args(0)), CInt(JetValue.Val(args(1))))
        End Function
    End Class

    <SqliteFunction(Name:="Year", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetYear : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Text that reads as no date gives Null here, in Year, Month, Day, DateValue and
            ' DatePart alike, where Jet raises a type mismatch.
            Dim d As Object = JetValue.AsDate(args(0))
            Return If(d Is Nothing, Nothing, CObj(DirectCast(d, DateTime).Year))
        End Function
    End Class

    <SqliteFunction(Name:="Month", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetMonth : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Object = JetValue.AsDate(args(0))
            Return If(d Is Nothing, Nothing, CObj(DirectCast(d, DateTime).Month))
        End Function
    End Class

    <SqliteFunction(Name:="Day", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetDay : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Object = JetValue.AsDate(args(0))
            Return If(d Is Nothing, Nothing, CObj(DirectCast(d, DateTime).Day))
        End Function
    End Class

    <SqliteFunction(Name:="DateValue", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Public Class JetDateValue : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d As Object = JetValue.AsDate(args(0))
            ' The result is midnight as ISO text, where Jet's DateValue returns a date value.
            Return If(d Is Nothing, Nothing, CObj(DirectCast(d, DateTime).Date.ToString("yyyy-MM-dd HH:mm:ss")))
        End Function
    End Class

    <SqliteFunction(Name:="DatePart", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetDatePart : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim o As Object = JetValue.AsDate(args(1))
            If o Is Nothing Then Return Nothing
            Dim d As DateTime = DirectCast(o, DateTime)
            ' Only two arguments are taken here. An interval outside this list, such as ww, gives
            ' Null, where Jet accepts ww, takes optional first-day arguments and raises an error
            ' for an unknown interval.
            Select Case LCase(JetValue.Text(args(0)))
                Case "yyyy" : Return d.Year
                Case "q" : Return (d.Month - 1) \ 3 + 1
                Case "m" : Return d.Month
                Case "d" : Return d.Day
                Case "y" : Return d.DayOfYear
                Case "w" : Return CInt(d.DayOfWeek) + 1
                Case "h" : Return d.Hour
                Case "n" : Return d.Minute
                Case "s" : Return d.Second
            End Select
            Return Nothing
        End Function
    End Class

    <SqliteFunction(Name:="Now", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class JetNow : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' The result is text in ISO form, where Jet's Now returns a date value.
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Function
    End Class

    <SqliteFunction(Name:="Date", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class JetDate : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' The result is today's midnight as ISO text, where Jet's Date returns a date value.
            Return DateTime.Today.ToString("yyyy-MM-dd HH:mm:ss")
        End Function
    End Class

    <SqliteFunction(Name:="DateDiff", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class JetDateDiff : Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim d1 As Object = JetValue.AsDate(args(1)), d2 As Object = JetValue.AsDate(args(2))
            If d1 Is Nothing OrElse d2 Is Nothing Then Return Nothing
            Return Microsoft.VisualBasic.DateAndTime.DateDiff(JetValue.Text(args(0)), DirectCast(d1, DateTime), DirectCast(d2, DateTime))
        End Function
    End Class

End Namespace
