' Wraps a wall block reference, reads and writes its "name" attribute inside CAD_Transaction, and
' attaches wall extended data. Name opens each attribute reference read-only and upgrades only the
' one whose tag matches. SetAttribute replaces the block's XData with a fixed record built from a
' WallObj.Attribute.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class WallObj
    Private Bock As BlockReference = Nothing
    ''' <summary>
    ''' Holds the values that SetAttribute packs into the wall XData; Lagou adds only its Text.
    ''' </summary>
    Public Structure Attribute
        ''' <summary>
        ''' 厚度
        ''' 墙体线条宽度
        ''' </summary>
        Dim Thick As UShort
        ''' <summary>
        ''' 高度
        ''' 墙体高度，包含于墙体标签
        ''' </summary>
        Dim Height As UShort

        Dim Lagou As LAGOUBAO
    End Structure
    ''' <summary>
    ''' 得到墙体标签
    ''' </summary>
    Public Property Name() As String
        Get
            Dim st As String = ""
            Using tsT As Transaction = CAD_Transaction
                With Bock.AttributeCollection
                    For Each ids As ObjectId In Bock.AttributeCollection
                        With CType(tsT.GetObject(ids, OpenMode.ForRead), AttributeReference)
                            ' If several attributes carry the tag, the last one wins; with no
                            ' match the getter returns an empty string.
                            If .Tag = "name" Then
                                st = .TextString
                            End If
                        End With

                    Next
                End With

            End Using
            Return st

        End Get
        Set(ByVal value As String)
            Using tsT As Transaction = CAD_Transaction
                With Bock.AttributeCollection
                    For Each ids As ObjectId In Bock.AttributeCollection
                        With CType(tsT.GetObject(ids, OpenMode.ForRead), AttributeReference)
                            If .Tag = "name" Then
                                ' The attribute is opened for write only when the text really
                                ' changes, and the commit below then saves any edit.
                                If .TextString <> value Then
                                    .UpgradeOpen()
                                    .TextString = value
                                End If
                            End If
                        End With

                    Next
                End With

                tsT.Commit()
            End Using
        End Set
    End Property
    ''' <summary>
    ''' 设置墙体扩展
    ''' </summary>
    Public Sub SetAttribute(ByVal att As WallObj.Attribute)
        Dim rb As New ResultBuffer
        ' Group 1001 names the application that owns the data. Group 1070 holds 16-bit integers,
        ' 1071 a 32-bit integer and 1000 a string, in the order that readers of this record
        ' expect.
        rb.Add(New TypedValue(1001, "AI秦_墙体"))
        rb.Add(New TypedValue(1070, 2))                 '版本
        rb.Add(New TypedValue(1070, att.Thick))
        rb.Add(New TypedValue(1070, att.Height))
        rb.Add(New TypedValue(1071, 0))
        rb.Add(New TypedValue(1000, att.Lagou.Text))

        With Bock
            .UpgradeOpen()
            ' Assigning XData replaces any data this application already has on the block.
            .XData = rb
        End With
    End Sub

End Class
