' Validates strings as integers or singles within inclusive bounds and converts them, as extension
' methods on String. Each is_ function parses inside a Try and returns False when parsing throws
' (null, empty, malformed or overflowing text) or when the value falls outside the bounds. Each
' as_ function calls the matching is_ function and then parses again, returning Integer.MinValue
' or Single.NaN when the text is rejected. The overloads taking name follow the same path, and the
' name only goes into a local message string.
Namespace FsaStringExtension
<System.Serializable()> _
Public Module MelnedorStringExtension

    <System.Runtime.CompilerServices.Extension()> _
    Public Function is_integer(ByVal m_string As String, Optional ByVal min_extent As Integer = Integer.MinValue, Optional ByVal max_extent As Integer = Integer.MaxValue) As Boolean
        Try
            ' Text containing a literal period is rejected before parsing, so "3.0" returns False
            ' even though it names a whole number. A null string throws here, lands in the Catch
            ' and returns False.
            If m_string.IndexOf(".") >= 0 Then Return False
            Dim my_int As Integer = Integer.Parse(m_string)
            ' Bounds are inclusive: "10" with max_extent 10 passes, while "11" fails. Text beyond
            ' the Int32 range never reaches this test, because Integer.Parse throws
            ' OverflowException, which the Catch turns into False.
            If my_int < min_extent Or my_int > max_extent Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function is_integer(ByVal m_string As String, ByVal name As String, Optional ByVal min_extent As Integer = Integer.MinValue, Optional ByVal max_extent As Integer = Integer.MaxValue) As Boolean
        Try
            If m_string.IndexOf(".") >= 0 Then Return False

            Dim my_int As Integer = Integer.Parse(m_string)
            ' For example, "-5" with min_extent 0 fails here and returns False, just as in the
            ' unnamed overload.
            If my_int < min_extent Or my_int > max_extent Then
                Dim msg As String = name & " must be less than " & max_extent & " and greater than " & min_extent

                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function as_integer(ByVal m_string As String, Optional ByVal min_extent As Integer = Integer.MinValue, Optional ByVal max_extent As Integer = Integer.MaxValue) As Integer
        ' The text is parsed twice, once to validate it and once to produce the return value.
        If is_integer(m_string, min_extent, max_extent) Then
            Return System.Int32.Parse(m_string)
        End If
        ' Integer.MinValue marks rejection. With the default bounds, the text "-2147483648" also
        ' returns this value, so only is_integer tells the two cases apart.
        Return Integer.MinValue
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function as_integer(ByVal m_string As String, ByVal name As String, Optional ByVal min_extent As Integer = Integer.MinValue, Optional ByVal max_extent As Integer = Integer.MaxValue) As Integer
        If is_integer(m_string, name, min_extent, max_extent) Then
            Return System.Int32.Parse(m_string)
        End If
        Dim msg As String = name + " must be greater than " + min_extent.ToString + " and less than " + max_extent.ToString

        Return Integer.MinValue
    End Function
    'single

    <System.Runtime.CompilerServices.Extension()> _
    Public Function is_single(ByVal m_string As String, Optional ByVal min_extent As Single = Single.MinValue, Optional ByVal max_extent As Single = Single.MaxValue) As Boolean
        Try
            ' Unlike is_integer, a period is allowed here, and parsing follows the current
            ' culture's number format.
            Dim my_single As Single = Single.Parse(m_string)
            ' NaN must be rejected explicitly because every comparison with NaN is False, so the
            ' range test below would let it through. Infinities are also rejected here, even when
            ' the bounds are themselves infinite.
            If Double.IsNaN(CDbl(my_single)) Or Double.IsNegativeInfinity(CDbl(my_single)) Or Double.IsPositiveInfinity(CDbl(my_single)) Then Return False


            If my_single < min_extent Or my_single > max_extent Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function is_single(ByVal m_string As String, ByVal name As String, Optional ByVal min_extent As Single = Single.MinValue, Optional ByVal max_extent As Single = Single.MaxValue) As Boolean
        Try
            Dim my_single As Single = Single.Parse(m_string)
            ' Only NaN is screened here. An infinite result is rejected only by the range test, so
            ' "Infinity" passes when max_extent is Single.PositiveInfinity.
            If Single.IsNaN(my_single) Then Return False

            If my_single < min_extent Or my_single > max_extent Then
                Dim msg As String = name & " must be less than " & max_extent & " and greater than " & min_extent

                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    <System.Runtime.CompilerServices.Extension()> _
    Public Function as_single(ByVal m_string As String, Optional ByVal min_extent As Single = Single.MinValue, Optional ByVal max_extent As Single = Single.MaxValue) As Single
        If is_single(m_string, min_extent, max_extent) Then
            Return System.Single.Parse(m_string)
        End If
        ' Single.NaN marks rejection. Callers must test for it with Single.IsNaN, because NaN =
        ' NaN is False.
        Return Single.NaN
    End Function

    <System.Runtime.CompilerServices.Extension()> _
    Public Function as_single(ByVal m_string As String, ByVal name As String, Optional ByVal min_extent As Single = Single.MinValue, Optional ByVal max_extent As Single = Single.MaxValue) As Single
        If is_single(m_string, name, min_extent, max_extent) Then
            Return System.Single.Parse(m_string)
        End If
        Dim msg As String = name + " must be greater than " + min_extent.ToString + " and less than " + max_extent.ToString

        Return Single.NaN
    End Function

End Module
End Namespace
