' Holds one named group of settings as key/value pairs and turns it to and from a line-based text
' form. Read parses a single line into a key and a string value, and Write emits a header line
' followed by one line per pair in the same form that Read accepts. GetValue and SetValue give
' typed access to the shared dictionary, limited to primitive types and strings.
Imports System.IO
Imports System.Text

Friend Class SettCategory

    Friend Name As String
    ''' <summary>
    ''' Values added by Read are always strings, while SetValue stores the typed value; both
    ''' overwrite an existing key.
    ''' </summary>
    Private mData As New Dictionary(Of String, Object)

    Friend Sub New(ByVal n As String)
        Name = n
    End Sub

    '29.1.14
    'GetValue metóda len pre niektoré typy (prímitívne typy)
    Friend Function GetValue(Of T)(ByVal n As String, ByVal def As T) As T

        If mData.ContainsKey(n) Then
            Dim otv1 As Object = mData(n)
            If otv1 Is Nothing Then Return def
            ' A missing key, a Nothing value, or an unsupported stored or requested type returns
            ' def. Matching type codes return the object as is; otherwise ChangeType converts it,
            ' so a stored "120" read as Integer gives 120, and an unparsable string throws.
            Dim vt1 As TypeCode = GetTypeCode(otv1)
            Dim vt2 As TypeCode = GetTypeCode2(GetType(T))
            If vt1 = TypeCode.Empty OrElse vt2 = TypeCode.Empty Then Return def
            If vt1 = vt2 Then
                GetValue = otv1
            Else
                GetValue = Convert.ChangeType(mData(n), vt2)
            End If
        Else
            Return def
        End If
    End Function

    '2.3.14
    Friend Sub SetValue(Of T)(ByVal n As String, ByVal def As T)

        Dim vt2 As TypeCode = GetTypeCode2(GetType(T))
        ' Unsupported types are dropped silently.
        If vt2 = TypeCode.Empty Then Return
        If mData.ContainsKey(n) Then
            mData(n) = def
        Else
            mData.Add(n, def)
        End If
    End Sub

    '29.1.14
    Private Function GetTypeCode(ByVal v As Object) As TypeCode

        Dim cn As IConvertible = TryCast(v, IConvertible)
        If cn Is Nothing Then
            Return TypeCode.Empty
        Else
            Return cn.GetTypeCode
        End If
    End Function

    Private Function GetTypeCode2(ByVal v As Type) As TypeCode

        Dim vt2 As TypeCode = Type.GetTypeCode(v)
        Select Case vt2
            ' These codes are mapped to Empty, which both callers treat as unsupported.
            Case TypeCode.DBNull, TypeCode.Object, TypeCode.Empty, TypeCode.DateTime, TypeCode.Decimal
                Return TypeCode.Empty
            Case Else
                Return vt2
        End Select
    End Function

    Friend Sub Read(ByVal txt As String)

        Dim sb1 As New StringBuilder, sb2 As New StringBuilder
        Dim q As Boolean = False
        ' Characters before the first ChrW(8220) form the key with ChrW(65372) removed; everything
        ' after it forms the value.
        For i As Integer = 0 To txt.Length - 1
            If q Then
                If sb2.Length = 0 Then
                    ' ChrW(8222) is skipped only as the first character of the value.
                    If CStr(txt(i)) <> ChrW(8222) Then sb2.Append(txt(i))
                Else
                    sb2.Append(txt(i))
                End If
            Else
                If CStr(txt(i)) = ChrW(8220) Then
                    q = True
                Else
                    If CStr(txt(i)) <> ChrW(65372) Then sb1.Append(txt(i))
                End If
            End If
        Next

        'Key, Value
        If sb1.Length > 0 AndAlso sb2.Length > 0 Then
            Dim v1 As String = sb1.ToString
            Dim v2 As String = sb2.ToString
            ' A line like "｜Width“„120" stores key Width with value "120"; a header line from
            ' Write has no key text and is ignored.
            If mData.ContainsKey(v1) Then
                mData(v1) = v2
            Else
                mData.Add(v1, v2)
            End If
        End If
    End Sub

    Friend Sub Write(ByVal f As StreamWriter)

        If mData.Count = 0 Then Return
        f.WriteLine(String.Format(ChrW(8220) & "{0}" & ChrW(8221), Name))
        For Each kv As KeyValuePair(Of String, Object) In mData
            f.WriteLine(ChrW(65372) & "{0}" & ChrW(8220) & ChrW(8222) & "{1}", kv.Key, kv.Value)
        Next
    End Sub

End Class
