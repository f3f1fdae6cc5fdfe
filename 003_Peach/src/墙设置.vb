' Exposes wall reinforcement settings as properties that the DisplayName and Category attributes
' label and group for a property grid. Each property reads and writes one key in the 墙水平筋, 墙立筋 or
' 其它设置 section through Settin, so nothing is held in fields apart from the shared pattern. Getters
' put a default in place of an empty value and clamp numbers into range, and setters trim,
' normalize or drop input before storing. Composite values round-trip through their types' string
' form, and vertical bar text is rebuilt by GetLiJin, which stores the result itself.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class 墙设置  

    ''' <summary>
    ''' Shared pattern read from RegexString.Num1 when the class is initialized; GetLiJin relies on
    ''' its named groups JBzj, SPJ, TLC, BLC, JJ and YFLJ.
    ''' </summary>
    Private Shared NUM1 As String = RegexString.Num1
    <DisplayName("编号"), Category("水平筋")> Public Property BHao As String
        Get
            Return Settin("墙水平筋", "编号")
        End Get
        Set(value As String)
            Settin("墙水平筋", "编号") = value.Trim
        End Set
    End Property
    <Category("水平筋"), DisplayName("水平筋")> Public Property JJB As WallJBZJ
        Get
            Dim s As String = Settin("墙水平筋", "级别直径")
            If s = "" Then
                s = "HPB300?8"
            End If
            Dim t As New WallJBZJ(s)
            Return t
        End Get
        Set(value As WallJBZJ)
            ' An empty string from the bar object leaves the stored value unchanged instead of
            ' clearing it.
            Dim str As String = value.ToString
            If str <> "" Then
                Settin("墙水平筋", "级别直径") = str
            End If
        End Set
    End Property
    <DisplayName("拉钩"), Category("水平筋")> Public Property LAg As String
        Get '10@200(2)
            Return Settin("墙水平筋", "拉筋")
        End Get
        Set(value As String)
            ' The input is parsed by LAGOUBAO and only its normalized Text is kept; if that text
            ' is empty, the old value stays.
            Dim Lag_ As New LAGOUBAO(value, False)
            Dim str As String = Lag_.Text
            If str <> "" Then
                Settin("墙水平筋", "拉筋") = str
            End If
        End Set
    End Property
    <Category("水平筋"), DisplayName("排数")> Public Property PAI As Integer
        Get
            Dim tS As String = Settin("墙水平筋", "排数")
            If tS = "" Then
                tS = "3"
            End If
            ' Val gives 0 for text that is not a number, so that case clamps up to 2; for example,
            ' stored "7" reads as 5 and "1" reads as 2.
            Dim value As Integer = Val(tS)
            If value < 2 Then
                value = 2
            End If
            If value > 5 Then
                value = 5
            End If
            Return value
        End Get
        Set(value As Integer)
            Settin("墙水平筋", "排数") = value
        End Set
    End Property
    <DisplayName("墙厚"), Category("水平筋")> Public Property QW As Integer
        Get
            Dim tS As String = Settin("墙水平筋", "墙厚")
            If tS = "" Then
                tS = "350"
            End If
            Dim value As Integer = Val(tS)
            ' Any stored value below 100, including unparsable text, reads as 100; an empty value
            ' reads as 350.
            Return IIf(value < 100, 100, value)
        End Get
        Set(value As Integer)
            Settin("墙水平筋", "墙厚") = value
        End Set
    End Property
    <DisplayName("层高"), Category("水平筋")> Public Property QH As Integer
        Get
            Dim tS As String = Settin("墙水平筋", "层高")
            If tS = "" Then
                tS = "5040"
            End If
            Dim value As Integer = Val(tS)
            Return IIf(value < 100, 100, value)
        End Get
        Set(value As Integer)
            Settin("墙水平筋", "层高") = value
        End Set
    End Property
    <DisplayName("端保护层"), Category("水平筋")> Public Property BF As Integer
        Get
            Dim tS = Settin("墙水平筋", "端保护层", 50)
            If tS = "" Then
                tS = "15"
            End If
            Return Val(tS)
        End Get
        Set(value As Integer)
            Settin("墙水平筋", "端保护层") = value
        End Set
    End Property
    Public Enum 弯钩方式
        全部对向 = 0
        自动识别方向 = 1
    End Enum
    <DisplayName("弯钩方式"), Category("水平筋")> Public Property ZD As 弯钩方式
        Get
            ' Only a stored 1 selects automatic direction detection; 0, 2 or unparsable text all
            ' read as 全部对向.
            Dim data As Double = Val(Settin("墙水平筋", "弯钩方式", 0))
            Return IIf(data = 1, 弯钩方式.自动识别方向, 弯钩方式.全部对向)
        End Get
        Set(value As 弯钩方式)
            If value = 弯钩方式.自动识别方向 Then
                Settin("墙水平筋", "弯钩方式") = 1
            Else
                Settin("墙水平筋", "弯钩方式") = 0
            End If
        End Set
    End Property
    <DisplayName("接头"), Category("水平筋")> Public Property Joint As E_Joint
        Get
            ' The joint object is built from the stored string and saved back through ToString, so
            ' the key holds whatever form E_Joint prints.
            Dim data As New E_Joint(Settin("墙水平筋", "接头", ""))
            Return data
        End Get
        Set(value As E_Joint)
            Settin("墙水平筋", "接头") = value.ToString
        End Set
    End Property
    <Category("水平筋"),RefreshProperties(RefreshProperties.None),TypeConverter(GetType(Converter_YuanCai)), DisplayName("原材长")> Public Property YuanCai As Integer
        Get
            Dim l As Integer = Val(Settin("墙水平筋", "原材长", 9000))
            ' A stored 0 reads as 9000, while any other value below 3000 reads as 6000; for
            ' example, 2500 gives 6000, 20000 gives 18000, and 12000 is returned as is.
            If l = 0 Then l = 9000

            If l < 3000 Then l = 6000
            If l > 18000 Then l = 18000
            Return l
        End Get
        Set(value As Integer)
            Settin("墙水平筋", "原材长") = value.ToString
        End Set
    End Property
    ''' <summary>The wall bars to keep when an entry gives no inner layer: the current ones.</summary>
    Public Function GetDefault() As WallJBZJ
        Return JJB
    End Function
    Public Shared Function GetLiJin(ByVal value As String) As String
        ' When the text does not match, nothing is stored and the existing vertical bar setting
        ' stays as it was.
        If Regex.IsMatch(value, NUM1) Then
            Dim m1 As Match = Regex.Match(value, NUM1)
            Dim sb As New System.Text.StringBuilder(value.Length)
            sb.Append(m1.Groups("JBzj").Value.ToUpper)
            sb.Append(m1.Groups("SPJ").Value)
            If m1.Groups("TLC").Value <> "" Then
                sb.Append("/")
                If m1.Groups("BLC").Value <> "" Then
                    ' The top part is written only when both parts are present and differ without
                    ' regard to case: "a" with "A" gives "/A", and "A" with "B" gives "/AB". When
                    ' only the top part is present, the text gets a bare "/".
                    If m1.Groups("TLC").Value.ToUpper <> m1.Groups("BLC").Value.ToUpper Then
                        sb.Append(m1.Groups("TLC").Value.ToUpper)
                    End If
                End If
                sb.Append(m1.Groups("BLC").Value)
            End If
            sb.Append("@")
            sb.Append(m1.Groups("JJ").Value)
            If m1.Groups("YFLJ").Value <> "" Then
                sb.Append(" ")
                sb.Append(m1.Groups("YFLJ").Value)
            End If
            ' The rebuilt text is saved here, inside the shared function, and not by the caller.
            Settin("墙立筋", "立筋") = sb.ToString
        End If
        ' This function returns an empty string on every path, so the caller's own write never
        ' runs and the value is stored only by the write above.
        Return ""
    End Function
    <Category("立筋"), DisplayName("立筋")> Public Property VJi As String
        Get
            Return Settin("墙立筋", "立筋")
        End Get
        Set(value As String)
            Dim str = GetLiJin(value)
            If str <> "" Then
                Settin("墙立筋", "立筋") = str
            End If

        End Set
    End Property
    <Category("立筋"), DisplayName("起步距")> Public Property QB As Integer
        Get
            Dim tS As String = Settin("墙立筋", "起步距")
            If tS = "" Then
                tS = "40"
            End If
            ' Val reads non-numeric text as 0, and an empty value becomes 40.
            Return Val(tS)
        End Get
        Set(value As Integer)
            Settin("墙立筋", "起步距") = value
        End Set
    End Property
    <DisplayName("上接"), Category("立筋")> Public Property Tdata As String
        Get
            Return Settin("墙立筋", "上接")
        End Get
        Set(data As String)
            Settin("墙立筋", "上接") = data.Trim
        End Set
    End Property
    <DisplayName("下插"), Category("立筋")> Public Property Bdata As String
        Get
            Return Settin("墙立筋", "下插", "")
        End Get
        Set(data As String)
            Settin("墙立筋", "下插") = data.Trim
        End Set
    End Property
    <DisplayName("字高"), Category("其它设置")>
    Public Property TextHeight As E_TextHeight
        Get
            Dim data As New E_TextHeight(Settin("其它设置", "字高", "3.5"))
            Return data
        End Get
        Set(value As E_TextHeight)
            Settin("其它设置", "字高") = value.ToString
        End Set
    End Property
    <DisplayName("水平筋偏移"), Category("其它设置")>
    Public Property LineOff As UInt32
        Get
            Dim va As Integer = Val(Settin("其它设置", "水平筋偏移", "200"))
            ' A value below 10, negatives included, reads as 200, which also keeps the
            ' Integer-to-UInt32 conversion from ever seeing a negative number.
            Return If(va < 10, 200, va)
        End Get
        Set(value As UInt32)
            ' The UInt32 is widened with CLng so that Math.Max takes the Long overload, and
            ' anything below 100 is saved as 100; for example, 50 is stored as "100".
            Settin("其它设置", "水平筋偏移") = Math.Max(CLng(value), 100).ToString
        End Set
    End Property
End Class
