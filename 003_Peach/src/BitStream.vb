Imports System.IO
Imports System.ComponentModel

''' <summary>A memory stream with 16-bit little-endian numbers.</summary>
Public Class BitStream
    Inherits MemoryStream
    Public Sub WUI16(ByVal v As Integer)
        Write(BitConverter.GetBytes(CUShort(v)), 0, 2)
    End Sub
    Public Function RUI16() As Integer
        Dim b(1) As Byte
        Read(b, 0, 2)
        Return BitConverter.ToUInt16(b, 0)
    End Function
End Class

''' <summary>An option set of slab bars, shown in a property grid; its data starts with the name.</summary>
Public MustInherit Class WallDataSet
    <CategoryAttribute("构造"), DisplayNameAttribute("名称")>
    Public Property Name As String = ""
    Public Overridable Sub Write(ByVal f As Stream)
        WriteString(f, Name)
    End Sub
    Public Overridable Sub Read(ByVal f As Stream)
        Name = ReadString(f)
    End Sub
    ''' <summary>The set as one line of text.</summary>
    Public MustOverride Function Text() As String
End Class
