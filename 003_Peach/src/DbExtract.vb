' Defines two value types that are edited in a property grid. Each is paired with a TypeConverter
' that turns it to and from a one-line string, expands it into editable sub-properties and
' describes it as a constructor call for designer code. E_TextHeight holds three text heights
' written with '->' between them. E_Joint holds a joint type and a length, written as a marker, a
' comma and the length. Each converter rebuilds a value from text through the string constructor,
' rebuilds it from edited sub-properties through CreateInstance, and writes it back through
' ToString, so the string constructor and ToString must agree on the format.
Imports System.ComponentModel

<System.ComponentModel.TypeConverter(GetType(E_TextHeightConverter))> _
Public Structure E_TextHeight
    ''' <summary>
    ''' Heights are stored unsigned, and the Integer constructor and the setters narrow into these
    ''' fields, so a value outside 0 to 65535 fails the conversion. A stored 0 means unset and reads
    ''' back as 200 through the properties.
    ''' </summary>
    Private _height1 As UInt16
    Private _height2 As UInt16
    Private _height3 As UInt16
    Sub New(ByVal h1 As Integer, ByVal h2 As Integer, ByVal h3 As Integer)
        Me._height1 = h1
        Me._height2 = h2
        Me._height3 = h3
    End Sub
    Sub New(ByVal v As String)
        ' E_Format.GetValue breaks the text into parts around '->'. Val keeps each part's leading
        ' number, so a non-numeric part stores 0. A missing part, or a Nothing result, leaves its
        ' field at 0.
        Dim cmps() As String = E_Format.GetValue(v, "->", 3)
        If cmps IsNot Nothing Then
            If cmps.Length > 0 Then
                Me._height1 = Val(cmps(0))
            End If
            If cmps.Length > 1 Then
                Me._height2 = Val(cmps(1))
            End If
            If cmps.Length > 2 Then
                Me._height3 = Val(cmps(2))
            End If
        End If
    End Sub
    <System.ComponentModel.DisplayName("编号字高")> _
    Property Height1 As Integer
        Get
            ' Any stored value below 50 reads as 200, so the getter never returns less than 50;
            ' for example, a stored 30 reads 200 and a stored 120 reads 120.
            Return If(Me._height1 >= 50, Me._height1, 200)
        End Get
        Set(ByVal value As Integer)
            Me._height1 = value
        End Set
    End Property
    <System.ComponentModel.DisplayName("规格字高")> _
    Property Height2 As Integer
        Get
            Return If(Me._height2 >= 50, Me._height2, 200)
        End Get
        Set(ByVal value As Integer)
            Me._height2 = value
        End Set
    End Property
    <System.ComponentModel.DisplayName("长度字高")> _
    Property Height3 As Integer
        Get
            Return If(Me._height3 >= 50, Me._height3, 200)
        End Get
        Set(ByVal value As Integer)
            Me._height3 = value
        End Set
    End Property
    ''' <summary>
    ''' ToString reads through the getters, so stored values under 50 are written out as 200: fields
    ''' parsed as 120, 30 and 0 are written back as '120-&gt;200-&gt;200'.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return CStr(Me.Height1) + "->" + CStr(Me.Height2) + "->" + CStr(Me.Height3)
    End Function
End Structure
Public Class E_TextHeightConverter
    Inherits System.ComponentModel.TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If

        Return MyBase.CanConvertFrom(context, sourceType)
    End Function
    ''' <summary>
    ''' Only the designer descriptor is added here; string output is left to the base converter's
    ''' answer, and ConvertTo handles strings before descriptors.
    ''' </summary>
    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
            Return True
        End If

        Return MyBase.CanConvertTo(context, destinationType)
    End Function
    ''' <summary>
    ''' Non-string input becomes Nothing before it reaches the string constructor.
    ''' </summary>
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Dim s As String = TryCast(value, String)
        Dim nf As New E_TextHeight(s)
        If nf.Height1 < 50 Then
            nf.Height1 = 50
        End If
        Return nf
    End Function
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is Nothing Then
            Throw New ArgumentNullException("destinationType")
        End If

        If TypeOf value Is E_TextHeight Then
            If destinationType Is GetType(String) Then
                Return DirectCast(value, E_TextHeight).ToString
            End If

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Dim nf As E_TextHeight = DirectCast(value, E_TextHeight)
                ' Picks the three-Integer constructor, so designer code recreates the value from
                ' the current getter values; this means unset heights are emitted as 200.
                Dim ci As System.Reflection.ConstructorInfo = GetType(E_TextHeight).GetConstructor(New System.Type() {GetType(Integer), GetType(Integer), GetType(Integer)})
                Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, New Object() {nf.Height1, nf.Height2, nf.Height3})
            End If
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
    ''' <summary>
    ''' The property grid calls this after a sub-property edit, passing the current values keyed by
    ''' property name. Each value goes through Val and the setters, so it is stored as given, not
    ''' raised to 200.
    ''' </summary>
    Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal propertyValues As System.Collections.IDictionary) As Object
        If propertyValues Is Nothing Then
            Throw New ArgumentNullException("propertyValues")
        End If
        Return New E_TextHeight() With _
            {.Height1 = Val(propertyValues("Height1")), _
             .Height2 = Val(propertyValues("Height2")), _
             .Height3 = Val(propertyValues("Height3"))}
    End Function
    Public Overrides Function GetCreateInstanceSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning the structure's own properties lets the grid expand the value into the three
    ''' display-named heights.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        Return TypeDescriptor.GetProperties(GetType(E_TextHeight), attributes)
    End Function
    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class

''' <summary>
''' 接头信息
''' </summary>
<System.ComponentModel.TypeConverter(GetType(E_JointConverter))> _
Public Structure E_Joint
    Private _type As E_JointType
    Private _length As String
    ''' <summary>
    ''' Keeps the length as given except that every lowercase 'l' is deleted. It skips the Length
    ''' setter, so no lap check runs. len must not be Nothing because Replace is called on it.
    ''' </summary>
    Sub New(ByVal t As E_JointType, ByVal len As String)
        _type = t
        _length = len.Replace("l", "")
    End Sub
    Sub New(ByVal v As String)
        ' Splits on commas. A first part containing 'Φ' makes a sleeve joint with an empty length;
        ' anything else makes a lap joint whose length is the second part. _type is set before
        ' Length because the setter's lap check reads it. For example, 'l,LAP%' gives a lap joint
        ' of 'LAP%', while 'Φ,35' drops the 35.
        Dim cmps() As String = v.Split(",")
        If cmps.Length > 0 Then
            If cmps(0).Contains("Φ") Then
                Me._type = E_JointType.套筒
                Me._length = ""
            Else
                Me._type = E_JointType.搭接
                Me.Length = If(cmps.Length > 1, cmps(1), "")
            End If
        End If
    End Sub
    <System.ComponentModel.DisplayName("接头类型")> _
    Public Property JType() As E_JointType
        Get
            Return _type
        End Get
        Set(ByVal value As E_JointType)
            _type = value
        End Set
    End Property
    <System.ComponentModel.DisplayName("接头长度")> _
    Public Property Length() As String
        Get
            Return _length
        End Get
        Set(ByVal value As String)
            _length = value
            ' NumEval.Deformation receives the newly stored length before the lap check below
            ' reads it.
            NumEval.Deformation(_length)
            If _type = E_JointType.搭接 Then
                ' For lap joints only, the length is passed to NumEval.Eval with 'LAP%' and 10,
                ' and the result is read by Val. A result under 10 resets the length to 'LAP%';
                ' this includes text with no leading number, which Val reads as 0.
                If Val(NumEval.Eval(_length, "LAP%", 10)) < 10 Then
                    _length = "LAP%"
                End If
            End If
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' Writes 'Φ,' or 'l,' before the length, which are the markers the string constructor
        ' looks for.
        Return If(_type = E_JointType.套筒, "Φ", "l") + "," + _length
    End Function
End Structure
Public Class E_JointConverter
    Inherits System.ComponentModel.TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If

        Return MyBase.CanConvertFrom(context, sourceType)
    End Function
    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
            Return True
        End If

        Return MyBase.CanConvertTo(context, destinationType)
    End Function
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        Dim s As String = TryCast(value, String)
        Dim nf As New E_Joint(s)
        Return nf
    End Function
    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is Nothing Then
            Throw New ArgumentNullException("destinationType")
        End If

        If TypeOf value Is E_Joint Then
            If destinationType Is GetType(String) Then
                Return DirectCast(value, E_Joint).ToString
            End If

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Dim nf As E_Joint = DirectCast(value, E_Joint)
                Dim ci As System.Reflection.ConstructorInfo = GetType(E_Joint).GetConstructor(New System.Type() {GetType(E_JointType), GetType(String)})
                ' A Nothing length, as in a default E_Joint, is passed as empty text so that the
                ' emitted constructor call's Replace has a string to work on.
                Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ci, New Object() {nf.JType, If(nf.Length, "")})
            End If
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
    Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal propertyValues As System.Collections.IDictionary) As Object
        If propertyValues Is Nothing Then
            Throw New ArgumentNullException("propertyValues")
        End If
        ' JType is assigned before Length, so the Length setter sees the new type when it decides
        ' whether the lap check applies.
        Return New E_Joint() With _
            {.JType = Val(propertyValues("JType")), _
             .Length = TryCast(propertyValues("Length"), String)}
    End Function
    Public Overrides Function GetCreateInstanceSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Lets the grid expand a joint into its type and length sub-properties; edits to these come
    ''' back through CreateInstance.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        Return TypeDescriptor.GetProperties(GetType(E_Joint), attributes)
    End Function
    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class
