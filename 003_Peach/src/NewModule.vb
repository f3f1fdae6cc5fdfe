Imports System.IO

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PeachTests")>

''' <summary>The plug-in's settings: one value a section and key, kept by sInstall.Install.</summary>
Public Module NewModule
    ''' <summary>The stored text, or def when the key has none; setting it stores the text.</summary>
    Public Property Settin(ByVal sec As String, ByVal key As String, Optional ByVal def As Object = "") As String
        Get
            Return sInstall.Install.Category(sec).GetValue(Of String)(key, CStr(def))
        End Get
        Set(ByVal value As String)
            sInstall.Install.Category(sec).SetValue(Of String)(key, value)
        End Set
    End Property
End Module

''' <summary>
''' The settings file beside the plug-in (Peach.ini): a “section” line, then one line a key and
''' value as SettCategory writes them. Read when first used, written by Save (on Terminate).
''' </summary>
Public Class sInstall
    Public Shared ReadOnly Install As New sInstall(Path.Combine(GetDLLPath(), "Peach.ini"))
    Private ReadOnly File As String
    Private ReadOnly Categories As New List(Of SettCategory)

    Public Sub New(ByVal file As String)
        Me.File = file
        If Not IO.File.Exists(file) Then Return
        Dim cur As SettCategory = Nothing
        For Each l In IO.File.ReadAllLines(file)
            If l.StartsWith(ChrW(8220)) AndAlso l.EndsWith(ChrW(8221)) Then
                cur = Category(l.Substring(1, l.Length - 2))
            ElseIf cur IsNot Nothing Then
                cur.Read(l)
            End If
        Next
    End Sub

    ''' <summary>The section of that name, added when missing.</summary>
    Friend Function Category(ByVal name As String) As SettCategory
        Dim c = Categories.Find(Function(x) x.Name = name)
        If c Is Nothing Then
            c = New SettCategory(name)
            Categories.Add(c)
        End If
        Return c
    End Function

    Public Sub Save()
        Using f As New StreamWriter(File, False, System.Text.Encoding.UTF8)
            For Each c In Categories
                c.Write(f)
            Next
        End Using
    End Sub
End Class
