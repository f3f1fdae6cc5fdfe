' Holds a wall's three reinforcement specifications (inner, middle, outer) as parsed values, and
' lets a property grid edit them as one text or as expandable sub-properties. The structure parses
' text into its fields, and ToString writes them back in the same order. The converter uses both:
' ConvertFrom builds through the string constructor, and designer serialization emits that
' constructor with the ToString text. The two hook properties do not live in the structure; they
' read and write NewModule.Settin entries.
Imports System.ComponentModel.Design.Serialization
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection

<TypeConverter(GetType(WallJBZJConverter))> _
Public Structure WallJBZJ
    Public _JB1 As SL2_JB2_ZJ2_JJ
    Public _JB2 As SL2_JB2_ZJ2_JJ
    Public _JB3 As SL2_JB2_ZJ2_JJ

    ''' <summary>
    ''' The first non-Nothing Format result goes to _JB1, and also to _JB2 so a single value counts
    ''' for both sides. A second result replaces _JB2. A third moves the second into _JB3 and takes
    ''' _JB2, giving the order first*middle*outer that ToString writes. If the first parse fails,
    ''' RR_丝口 is used.
    ''' </summary>
    Public Sub New(ByVal s As String)
        Dim ssz = SL2_JB2_ZJ2_JJ.Format(s, True)
        If ssz Is Nothing Then
            _JB1 = RR_丝口
        Else
            _JB1 = ssz
            _JB2 = ssz
            ssz = SL2_JB2_ZJ2_JJ.Format(s, True)
            If Not ssz Is Nothing Then
                _JB2 = ssz
                ssz = SL2_JB2_ZJ2_JJ.Format(s, True)
                If Not ssz Is Nothing Then
                    _JB3 = _JB2
                    _JB2 = ssz
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Index 0 gives the inner ZJ1. Index 1 gives the outer ZJ2, falling back to the inner ZJ1 when
    ''' ZJ2 is below 1; for example ZJ2 = 0 returns _JB1.ZJ1. Any other index, such as 5 or -1, is
    ''' treated as 1.
    ''' </summary>
    Public Function GetZJ(i As Integer) As Integer
        If i = 0 Then
            Return _JB1.ZJ1
        ElseIf i = 1 Then
            If _JB2.ZJ2 < 1 Then
                Return _JB1.ZJ1
            Else
                Return _JB2.ZJ2
            End If
        End If
        Return GetZJ(1)
    End Function
    <DisplayName("内侧")>
    Public Property JB1() As String
        Get
            Return _JB1.ToString
        End Get
        Set(ByVal value As String)
            ' Unlike the constructor, this parses with False and turns both Nothing and an isErr
            ' result into RR_ErrorJB, so a bad entry is stored as an error value rather than
            ' rejected.
            Dim ssz = SL2_JB2_ZJ2_JJ.Format(value, False)
            If ssz Is Nothing OrElse ssz.Value.isErr Then
                _JB1 = RR_ErrorJB
            Else
                _JB1 = ssz
            End If
        End Set
    End Property

    <DisplayName("中间")>
    Public Property JB3() As String
        Get
            Return _JB3.ToString
        End Get
        Set(ByVal value As String)
            ' The string is converted by the field type's own conversion, without the
            ' Nothing/isErr check that JB1 applies.
            _JB3 = value
        End Set
    End Property
    <DisplayName("外侧")>
    Public Property JB2() As String
        Get
            Return _JB2.ToString
        End Get
        Set(ByVal value As String)
            _JB2 = value
        End Set
    End Property
    <DisplayName("正弯钩")>
    Public Property WG1() As String
        Get
            ' Stored in shared settings under WG1Key rather than in a field, so copying or
            ' reconverting the structure does not copy or reset it.
            Return NewModule.Settin(BZTK, WG1Key, "")
        End Get
        Set(ByVal value As String)
            ' Its result is discarded; if it throws, the assignment fails before the setting is
            ' overwritten.
            NumEval.Deformation(value)
            NewModule.Settin(BZTK, WG1Key) = value.Trim
        End Set
    End Property
    <DisplayName("反弯钩")>
    Public Property WG2() As String
        Get

            Return NewModule.Settin(BZTK, WG2Key, "")
        End Get
        Set(ByVal value As String)
            NumEval.Deformation(value)
            NewModule.Settin(BZTK, WG2Key) = value.Trim
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' An error outer value prints only the inner one. With no middle value, equal sides
        ' collapse to one text (e.g. "a,a" becomes "a"). Otherwise all three are joined with "*".
        If _JB2.isErr Then
            Return _JB1.ToString
        End If
        If _JB3.isErr Then
            If _JB1.ToString = _JB2.ToString Then Return _JB1.ToString
            Return _JB1.ToString + "," + _JB2.ToString
        Else
            Return _JB1.ToString + "*" + _JB3.ToString + "*" + _JB2.ToString
        End If
    End Function


End Structure

Public Class WallJBZJConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(context As ITypeDescriptorContext, sourceType As Type) As Boolean
        If (sourceType IsNot GetType(String)) Then
            Return (MyBase.CanConvertFrom(context, sourceType))
        End If
        Return (True)
    End Function 'CanConvertFrom

    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext, destinationType As Type) As Boolean
        If (destinationType IsNot GetType(InstanceDescriptor)) Then
            Return (MyBase.CanConvertTo(context, destinationType))
        End If
        Return (True)
    End Function 'CanConvertTo

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        Dim v = TryCast(value, String)


        Dim _WallJBZJ As New WallJBZJ(v)
        ' An empty inner text falls back to the late-bound GetDefault of the object being edited
        ' instead of returning the empty structure.
        If _WallJBZJ.JB1 = "" Then
            Return context.Instance.GetDefault
        End If
        Return _WallJBZJ

    End Function 'ConvertFrom

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        If (destinationType Is Nothing) Then
            Throw New ArgumentNullException("destinationType")
        End If
        If (TypeOf value Is WallJBZJ) Then


            ' String output and the InstanceDescriptor argument are the same ToString text, so a
            ' round trip depends on the constructor parsing what ToString produces; WG1 and WG2
            ' are not part of that text.
            If (destinationType Is GetType(String)) Then
                Return (DirectCast(value, WallJBZJ).ToString())
            End If
            If (destinationType Is GetType(InstanceDescriptor)) Then
                Dim ctor As ConstructorInfo
                Dim _WallJBZJ As WallJBZJ = DirectCast(value, WallJBZJ)
                Dim types() As Type = New Type(0) {}
                types(0) = GetType(String)
                ctor = GetType(WallJBZJ).GetConstructor(types)
                If ctor IsNot Nothing Then
                    Return (New InstanceDescriptor(CType(ctor,
                                                        MemberInfo), New Object() {
                                                  _WallJBZJ.ToString()}))
                End If

            End If
        End If
        Return (MyBase.ConvertTo(context, culture, value, destinationType))
    End Function 'ConvertTo

    Public Overrides Function CreateInstance(context As ITypeDescriptorContext, propertyValues As IDictionary) As Object
        If (propertyValues Is Nothing) Then
            Throw New ArgumentNullException("propertyValues")
        End If

        ' The initializers run in the listed order, and the WG1/WG2 assignments write shared
        ' settings as a side effect of building the value.
        Return New WallJBZJ() With {.JB1 = TryCast(propertyValues("JB1"), String),
                                   .JB2 = TryCast(propertyValues("JB2"), String),
                                   .JB3 = TryCast(propertyValues("JB3"), String),
                                   .WG1 = TryCast(propertyValues("WG1"), String),
                                   .WG2 = TryCast(propertyValues("WG2"), String)}
    End Function 'CreateInstance


    Public Overrides Function GetCreateInstanceSupported(context As ITypeDescriptorContext) As Boolean
        Return (True)
    End Function 'GetCreateInstanceSupported

    Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes() As Attribute) As PropertyDescriptorCollection
        ' Exposing the structure's own properties, filtered by the requested attributes, lets the
        ' grid expand the value into its labeled sub-properties.
        Dim props = TypeDescriptor.GetProperties(GetType(WallJBZJ), attributes)
        Return (props)
    End Function 'GetProperties

    Public Overrides Function GetPropertiesSupported(context As ITypeDescriptorContext) As Boolean
        Return (True)
    End Function

End Class
