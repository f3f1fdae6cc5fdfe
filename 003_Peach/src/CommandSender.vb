''' <summary>Commands sent from the palette and the dialogs.</summary>
Public Module CommandSender
    ''' <summary>Sends the command line to the active drawing, as if typed, followed by Enter.</summary>
    Public Sub Command(ByVal s As String)
        CAD_Document.SendStringToExecute(s & vbCr, True, False, False)
    End Sub
End Module

Public Enum E_JointType
    搭接 = 0
    套筒 = 1
End Enum
Public Enum 接头类型
    绑扎 = 0
    机械连接 = 1
    焊接 = 2
End Enum
Public Enum 边部规则类型
    按支座 = 0
    按板边 = 1
End Enum
Public Enum 中部规则类型
    通长 = 0
    按跨 = 1
End Enum
Public Enum 保留标注
    不保留 = 0
    保留 = 1
End Enum
