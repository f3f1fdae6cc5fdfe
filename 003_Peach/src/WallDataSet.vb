' Defines two wall data-set kinds, "D" and "E", that add reinforcement text fields to WallDataSet,
' check values on assignment, and show them in a summary line. Write and Read first hand off to
' the base class, then handle a one-byte separator and this type's own strings, so the two must
' follow the same order. The setters parse input through SL2_JB2_ZJ2_JJ.Format or GetUIntArray.
' When parsing gives Nothing, the Jin setters keep the old value and Len clears it.
Imports System.IO
Imports System.ComponentModel

Public Class WallDataSetD
    Inherits WallDataSet
    Private _Jin As String = "1000"
    Private _Len As String = ""

    Public Sub New()

        MyBase.New()

        MyBase.Name = "D"
    End Sub

    Public Overrides Sub Write(ByVal f As System.IO.Stream)
        MyBase.Write(f)
        ' A separator byte sits between the base data and this type's fields. Read skips exactly
        ' one byte at the same point, so the two must change together.
        f.WriteByte(0)
        WriteString(f, _Jin)
        WriteString(f, _Len)
    End Sub

    Public Overrides Sub Read(ByVal f As System.IO.Stream)
        MyBase.Read(f)
        f.ReadByte()
        _Jin = ReadString(f)
        _Len = ReadString(f)
    End Sub

    Public Overrides Function Text() As String
        Dim st As String = "D-" + Me.Name + "：" + _Jin
        ' Length is added only when it is set: a _Len of "1500" appends "，+1500" after the
        ' reinforcement text.
        If _Len <> "" Then st = st + "，+" + _Len

        Return st
    End Function
    <CategoryAttribute("平板盖筋"), DisplayNameAttribute("直径间距")> _
    Public Property Jin() As String
        Get
            Return _Jin
        End Get
        Set(ByVal value As String)
            Dim v As SL2_JB2_ZJ2_JJ?
            Dim b As SL2_JB2_ZJ2_JJ

            v = SL2_JB2_ZJ2_JJ.Format(value, True)
            If v Is Nothing Then Exit Property

            b = v.Value
            With b
                ' The count fields are set to zero before formatting, so only the other parts
                ' appear in the stored text.
                .SL1 = 0
                .SL2 = 0
                _Jin = .ToString

            End With

            v = SL2_JB2_ZJ2_JJ.Format(value, True)
            If v IsNot Nothing Then
                b = v.Value
                With b
                    .SL1 = 0
                    .SL2 = 0
                    _Jin += "，" + .ToString
                End With
            End If

        End Set
    End Property


    <CategoryAttribute("平板盖筋"), DisplayNameAttribute("长度")> _
    Public Property Len() As String
        Get
            Return _Len
        End Get
        Set(ByVal value As String)
            ' The lambda is true for values under 100 or over 9000.
            Dim v As Integer() = GetUIntArray(value, Function(v1 As Integer) v1 < 100 Or v1 > 9000)

            If v Is Nothing Then
                _Len = ""

            Else
                ' Only the first two values are kept, joined by "/", so {1500, 2000, 3000} gives
                ' "1500/2000".
                _Len = CStr(v(0))

                If v.Length > 1 Then
                    _Len += "/" & CStr(v(1))
                End If
            End If
        End Set
    End Property

End Class

Public Class WallDataSetE
    Inherits WallDataSet
    Private _Jin As String = ""


    Public Sub New()

        MyBase.New()

        MyBase.Name = "E"
    End Sub

    Public Overrides Sub Write(ByVal f As System.IO.Stream)
        MyBase.Write(f)

        f.WriteByte(0)

        WriteString(f, _Jin)
    End Sub

    Public Overrides Sub Read(ByVal f As System.IO.Stream)
        MyBase.Read(f)

        f.ReadByte()

        _Jin = ReadString(f)
    End Sub

    Public Overrides Function Text() As String
        Dim st As String = "E-" + Me.Name + "：" + _Jin

        Return st
    End Function
    <DisplayNameAttribute("直径间距"), CategoryAttribute("分布筋")> _
    Public Property Jin() As String
        Get
            Return _Jin
        End Get
        Set(ByVal value As String)
            Dim v As SL2_JB2_ZJ2_JJ?
            Dim b As SL2_JB2_ZJ2_JJ

            v = SL2_JB2_ZJ2_JJ.Format(value, True)
            If v IsNot Nothing Then
                b = v.Value
                With b
                    .SL1 = 0
                    .SL2 = 0
                    ' Unlike D, the second diameter is also set to zero. A failed parse leaves the
                    ' previous _Jin in place.
                    .ZJ2 = 0

                    _Jin = b.ToString
                End With
            End If
        End Set
    End Property

End Class
